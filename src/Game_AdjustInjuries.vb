' Rebalances a team's per-game player figures after injuries and recomputes its defensive
' adjustments, working on the player and team records of glGame(glGlobal.RTSGame) for the team
' index passed in. SetWH and SetPRR scale each eligible player's RB.RPG or Rec.CPG by Games/(Games
' - InjRat). They then redistribute the team total so it stays near a target and derive bucketed
' values (RB.WH, Rec.PRR) from the results. SetAtts scales attempt counts by the same ratio, with
' no target total. SetDefAdj picks a player for Teams().Center, rebuilds DefAdj from the
' Def.KeyPos flags and applies the adjustments to team ratings; when sInGame is True it first
' subtracts the adjustments left by the previous call. Every roster loop starts at index 1, so
' index 0 of each roster is never touched.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Module Game_AdjustInjuries
    ''' <summary>
    ''' Two passes over the roster. The first scales each eligible player's RB.RPG up for games
    ''' missed, then by the team factor, and sums the results into WHN. The second spreads the gap
    ''' between Teams(sT).WHTotal and WHN evenly across the players counted in l, then sets RB.WH
    ''' from the result. Eligible means UID &gt; 0, RB.Pos &gt; 1, RB.RPGS = 0 and InjNew_Inj False.
    ''' </summary>
    Public Sub SetWH(ByVal sT As Integer)
        Dim P As Integer
        Dim y As Integer
        Dim l As Integer
        Dim WHTot As Single
        Dim WHOld As Integer
        Dim WHN As Single
        Dim yg As Integer
        Dim v1 As Single
        Dim v2 As Single
        Dim iRush As Integer
        Dim B As Integer

        WHTot = 0
        l = 0
        WHOld = 0
        WHN = 0

        For P = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1

            With glGame(glGlobal.RTSGame).Players(sT).Players(P)
                If .sName = "Anderson" Then
                    If .cName = "C.J." Then
                        .sName = .sName
                    End If
                End If

                If .sName = "Winston" Then
                    .sName = .sName
                End If
                If .UID > 0 And .RB.Pos > 0 Then
                    If .RB.RPGS = 0 And .RB.Pos > 1 Then
                        If .InjNew_Inj = False Then
                            If .RB.RPG > 0 Then
                                ' l counts only players whose RB.RPG is nonzero before scaling; it
                                ' becomes the divisor for the leftover share in the second pass.
                                l = l + 1
                            End If

                            yg = .Games
                            ' A Games value of 0 falls back to the season's GamesPT, so the ratio
                            ' below never uses zero games.
                            If yg = 0 Then yg = glSeasonOpt.GamesPT
                            iRush = .InjRat
                            If iRush < 0 Then iRush = 0
                            ' OldRPG keeps the pre-scaling value, because the WHFactor formula
                            ' below needs both the old and the new RB.RPG.
                            .OldRPG = .RB.RPG
                            Dim rpgAdd As Single
                            rpgAdd = 0.0F
                            ' When RB.RPG still equals OriginalRPG and RB.RPGAdd is 1, half a
                            ' point is removed before scaling.
                            If .OriginalRPG = .RB.RPG And .RB.RPGAdd = 1 Then
                                rpgAdd = 0.5F
                            End If
                            If .RB.RPGS = 0 And iRush > 0 And yg <> iRush And .RB.RPG > 0 Then
                                ' Example: RB.RPG 10, 16 games and InjRat 4 give 10*16/12 = 13.33,
                                ' rounded to 13. If InjRat exceeds the games count, the divisor is
                                ' negative and the next line clamps the result to 1.
                                .RB.RPG = Math.Round(((.RB.RPG - rpgAdd) * yg) / (yg - iRush), 0)
                                If .RB.RPG < 1 Then .RB.RPG = 1
                            End If

                            ' Within this block RB.RPGS is already 0, so this branch is taken only
                            ' when RB.RPG is 0; such a player adds a flat 1 to WHN.
                            If .RB.RPGS = 1 Or .RB.RPG = 0 Then
                                .WHFactor = 1
                                WHN += 1
                            Else
                                ' Example: WHTotal 30, OldRPG 10 and new RB.RPG 13 give
                                ' (30-10+13)/30 = 1.1, so RB.RPG becomes 14.3 before it is stored.
                                .WHFactor = (glGame(glGlobal.RTSGame).Teams(sT).WHTotal - .OldRPG + .RB.RPG) / glGame(glGlobal.RTSGame).Teams(sT).WHTotal
                                .RB.RPG = (.RB.RPG * .WHFactor)
                                WHN += .RB.RPG
                            End If

                        End If
                    End If
                End If
            End With

        Next P
        ' v1 is how far the scaled total misses WHTotal; a negative value means the first pass
        ' overshot, and v2 will then lower every counted player.
        v1 = glGame(glGlobal.RTSGame).Teams(sT).WHTotal - WHN

        v2 = 0
        ' With no counted players the whole gap becomes v2, but the second pass then finds no
        ' eligible player with RB.RPG > 0 to apply it to.
        If l = 0 Then
            v2 = v1
        Else
            v2 = v1 / l
        End If

        For P = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(P)
                If .UID > 0 And .RB.Pos > 0 Then
                    If .sName = "Winston" Then
                        .sName = .sName
                    End If

                    If .RB.RPGS = 0 And .RB.Pos > 1 Then
                        If .RB.RPG > 0 Then
                            If .InjNew_Inj = False Then
                                ' Each eligible player receives the same share v2, rounded to a
                                ' whole number; for example, RB.RPG 14.3 with v2 of -1.2 becomes
                                ' 13. Anything below 1 is raised to 1 and sets SeasonRB.
                                .RB.RPG = Math.Round(.RB.RPG + v2, 0)
                                If .RB.RPG < 1 Then
                                    .RB.RPG = 1
                                    .SeasonRB = True
                                End If

                                ' RB.WH is reassigned only when OriginalRPG is not below
                                ' RB.BaseRPG; otherwise the existing RB.WH stays.
                                If Not .OriginalRPG < .RB.BaseRPG Then
                                    ' Higher RB.RPG maps to a lower RB.WH: 0-2 gives 4, 3-8 gives
                                    ' 3, 9-14 gives 2, and anything else gives 1. QB.MrHill then
                                    ' overrides the result to 1.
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

                                    If .QB.MrHill Then .RB.WH = 1
                                End If
                            End If
                        End If
                    End If

                End If
            End With
        Next P

    End Sub

    ''' <summary>
    ''' Scales P.P_Att, KR.KR_Att, PR.PR_Att and the three K attempt counts by Games/(Games -
    ''' InjRat) for each player with InjRat &gt; 0 who is not InjNew_Inj. Unlike SetWH, there is no
    ''' UID or position filter and no team total to rebalance.
    ''' </summary>
    Public Sub SetAtts(ByVal sT As Integer)
        Dim P As Integer
        Dim yg As Integer
        Dim inj As Integer
        Dim i As Integer

        For P = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1

            With glGame(glGlobal.RTSGame).Players(sT).Players(P)
                yg = .Games
                If yg = 0 Then yg = glSeasonOpt.GamesPT
                inj = .InjRat
                ' The (yg - inj) > 0 test keeps the divisor positive for every scaling below; a
                ' player whose InjRat is at least the games count is left unchanged.
                If inj > 0 And (yg - inj) > 0 And .InjNew_Inj = False Then
                    If .P.P_Att > 0 Then
                        If (yg - inj) > 0 Then
                            ' Math.Round uses banker's rounding by default: 20 attempts with 16
                            ' games and InjRat 4 give 26.67, stored as 27, while an exact .5 goes
                            ' to the even neighbour.
                            .P.P_Att = Math.Round((.P.P_Att * yg) / (yg - inj), 0)
                        End If
                    End If
                    If .KR.KR_Att > 0 Then .KR.KR_Att = Math.Round((.KR.KR_Att * yg) / (yg - inj), 0)
                    If .PR.PR_Att > 0 Then .PR.PR_Att = Math.Round((.PR.PR_Att * yg) / (yg - inj), 0)
                    ' The three kicking counts are scaled together whenever any one of them is
                    ' nonzero; a zero count stays zero because 0 times the ratio is 0.
                    If (.K.FG_Att + .K.KO_Att + .K.XP_Att) > 0 Then

                        .K.FG_Att = Math.Round((.K.FG_Att * yg) / (yg - inj), 0)
                        .K.XP_Att = Math.Round((.K.XP_Att * yg) / (yg - inj), 0)
                        .K.KO_Att = Math.Round((.K.KO_Att * yg) / (yg - inj), 0)

                    End If
                End If
            End With
        Next P

    End Sub
    ''' <summary>
    ''' Rebalances Rec.CPG across the roster so that the total for players with Rec.CPGS = 0 stays
    ''' near OldPG, and derives Rec.PRR from each player's share of the team's QB attempts. The
    ''' steps run in order: injury scaling, proportional rescale with PRR, a plus-or-minus-one
    ''' correction loop, then a minimum of 1 for the top six ranked players.
    ''' </summary>
    Public Sub SetPRR(ByVal sT As Integer)
        Dim P As Integer
        Dim yg As Integer
        Dim i As Integer
        Dim pA As Integer
        Dim CPG As Integer
        Dim OldPG As Single
        Dim cpgTot As Integer
        Dim v1 As Single
        Dim v2 As Integer
        Dim fC As Integer
        Dim rG As Single
        Dim l As Integer
        Dim k As Integer
        Dim a As Boolean
        Dim tPos As Integer
        Dim b As Boolean
        Dim nextCPG As Integer
        Dim i2() As Integer

        pA = 0
        CPG = 0
        OldPG = 0

        For P = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(P)
                If .QB.IsQB = True Then
                    pA = pA + .QB.ATTS
                End If
            End With
        Next P

        ' Without QB attempts the PRR step would divide by zero, so the routine stops before
        ' changing any player.
        If pA = 0 Then
            Exit Sub
        End If

        For P = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(P)
                If .OriginalCPG > 0 Then
                    If .sName = "Moss" Then
                        pA = pA
                    End If
                    CPG = .OriginalCPG
                    If .Rec.CPGS = 0 Then
                        ' OldPG is the target total, built from OriginalCPG; each BaseCPGAdd of 1
                        ' takes half a point off, so the target can end in .5.
                        OldPG = OldPG + CPG
                        If .Rec.BaseCPGAdd = 1 Then OldPG = OldPG - 0.5
                    End If
                    yg = .Games
                    If yg = 0 Then yg = glSeasonOpt.GamesPT

                    Dim rpgAdd As Single
                    rpgAdd = 0.0F
                    If .OriginalCPG = .Rec.CPG And .Rec.CPGAdd = 1 Then
                        rpgAdd = 0.5F
                    End If
                    If .InjRat > 0 And .Rec.CPGS = 0 And yg <> .InjRat And .Rec.CPG > 0 Then
                        ' This uses the same ratio as SetWH: Rec.CPG 6, 16 games and InjRat 4 give
                        ' 6*16/12 = 8.
                        .Rec.CPG = Math.Round(((.Rec.CPG - rpgAdd) * yg) / (yg - .InjRat), 0)
                        If .Rec.CPG < 1 Then .Rec.CPG = 1
                    End If

                    If .InjNew_Inj = False Then
                        ' cpgTot includes players with Rec.CPGS = 1, who are left out of OldPG; it
                        ' starts at 0 as a VB local.
                        cpgTot = cpgTot + .Rec.CPG
                    End If

                End If
            End With
        Next P

        v1 = 0
        For P = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(P)
                If .sName = "Moss" Then
                    P = P
                End If
                If .Rec.CPG > 0 Then
                    CPG = .Rec.CPG
                    ' And binds tighter than Or, so this reads CPG > 1 Or (CPG = 1 And Rec.CPGAdd
                    ' = 0).
                    If CPG > 1 Or CPG = 1 And .Rec.CPGAdd = 0 Then
                        If .InjNew_Inj = False Then

                            ' Only players at or above Rec.BaseCPG with InjRat 0, Rec.CPGS = 0 and
                            ' SeasonWR False are rescaled. The rest keep their value but still
                            ' count toward v1 below.
                            If .Rec.CPG >= .Rec.BaseCPG And .Rec.CPGS = 0 And .SeasonWR = False And .InjRat = 0 Then
                                If cpgTot > 0 Then
                                    If fRand(2, 0) = 1 Then
                                        ' Example: Rec.CPG 4, OldPG 20 and cpgTot 25 give 3.2.
                                        ' When fRand(2, 0) returns 1 the value is rounded,
                                        ' otherwise it is truncated; both give 3 here, while 3.6
                                        ' would give 4 or 3.
                                        .Rec.CPG = Math.Round((.Rec.CPG * OldPG) / cpgTot, 0)
                                    Else
                                        .Rec.CPG = Int((.Rec.CPG * OldPG) / cpgTot)
                                    End If
                                End If
                                If .Rec.CPG < 1 Then .Rec.CPG = 1


                                If cpgTot > 0 Then
                                    ' l is the player's Rec.CPG as a whole percent of team QB
                                    ' attempts; Rec.CPG 3 with pA 40 is 7.5, rounded to 8, which
                                    ' gives PRR 2.
                                    l = Math.Round((.Rec.CPG / pA) * 100, 0)

                                    Select Case l
                                        Case Is >= 10
                                            .Rec.PRR = 1
                                        Case 6 To 9
                                            .Rec.PRR = 2
                                        Case 2 To 5
                                            .Rec.PRR = 3
                                        Case Else
                                            .Rec.PRR = 4
                                    End Select
                                    ' PRR never ends above OriginalPRR. Players with OriginalCPG 1
                                    ' and either BaseCPGAdd 1 or Rec.CPGS 1 get OriginalPRR back
                                    ' exactly.
                                    If .Rec.PRR > .OriginalPRR Then .Rec.PRR = .OriginalPRR
                                    If .OriginalCPG = 1 And (.Rec.BaseCPGAdd = 1 Or .Rec.CPGS = 1) Then
                                        .Rec.PRR = .OriginalPRR
                                    End If
                                End If
                            End If

                        End If

                    End If
                    If .Rec.CPGS = 0 Then
                        If .InjNew_Inj = False Then
                            ' v1 is the total that the correction loops compare against OldPG.
                            v1 = v1 + .Rec.CPG
                        End If
                    End If
                End If
            End With
        Next P


        v2 = 0
        ' Only whole parts are compared, so a target of 20.5 is met by any total from 20 up to
        ' 20.99.
        If Int(v1) = Int(OldPG) Then

        ElseIf Int(v1) > Int(OldPG) Then
            v2 = -1
        ElseIf Int(OldPG) > Int(v1) Then
            v2 = 1
        End If

        ' Up to five passes add 1 to each eligible player in roster order, stopping as soon as the
        ' whole parts match. In the first two passes players with InjRat > 0 are skipped, so
        ' players with no injury rating absorb the change first. If five passes do not close the
        ' gap, the totals stay unequal.
        If v2 = 1 Then
            i = 0
            a = False
            Do
                i = i + 1
                For k = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sT).Players(k)
                        b = False
                        If .Rec.CPG > 0 And .Rec.CPGS = 0 And .InjNew_Inj = False Then
                            b = True
                        End If
                        If i < 3 And .InjRat > 0 Then b = False
                        If b = True Then
                            If v2 = 1 Then
                                .Rec.CPG = .Rec.CPG + 1
                                v1 = v1 + 1
                            End If
                        End If
                        If Int(v1) = Int(OldPG) Then
                            a = True
                            Exit For
                        End If
                    End With
                Next k
            Loop Until a Or i = 5
        End If
        If v2 = -1 Then
            i = 0
            a = False
            Do
                i = i + 1
                ' The lowering pass walks the roster backwards, so later indices lose first. A
                ' player at 1 can drop to 0 here, and the top-six step below may raise that player
                ' back to 1.
                For k = glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1 To 1 Step -1
                    With glGame(glGlobal.RTSGame).Players(sT).Players(k)
                        b = False
                        If .Rec.CPG > 0 And .Rec.CPGS = 0 And .InjNew_Inj = False Then
                            b = True
                        End If
                        If i < 3 And .InjRat > 0 Then b = False
                        If b = True Then
                            .Rec.CPG = .Rec.CPG - 1
                            v1 = v1 - 1
                        End If
                        If Int(v1) = Int(OldPG) Then
                            a = True
                            Exit For
                        End If
                    End With
                Next k
            Loop Until a Or i = 5
        End If

        ' i2 lists the roster indices of non-injured players with OriginalCPG > 0; slot 0 is
        ' unused.
        ReDim i2(0)
        l = 0
        With glGame(glGlobal.RTSGame).Players(sT)
            For k = 1 To .Players.Count - 1
                If .Players(k).OriginalCPG > 0 And .Players(k).InjNew_Inj = False Then
                    l = l + 1
                    ReDim Preserve i2(l)
                    i2(l) = k
                End If
            Next
            If sT = 1 Then sT = 1
            b = False
            Do
                b = True
                For k = 1 To l - 1
                    ' The sort key ranks Rec.CPGS = 0 players far above those with 1, then orders
                    ' by OriginalCPG, with CPGAdd 1 placing a player one below an equal player who
                    ' has 0. For example, CPGS 0, OriginalCPG 4 and CPGAdd 1 score 107, while CPGS
                    ' 1 with OriginalCPG 6 scores 12.
                    CPG = ((1 - .Players(i2(k)).Rec.CPGS) * 100) + (.Players(i2(k)).OriginalCPG * 2) - .Players(i2(k)).Rec.CPGAdd
                    nextCPG = ((1 - .Players(i2(k + 1)).Rec.CPGS) * 100) + (.Players(i2(k + 1)).OriginalCPG * 2) - .Players(i2(k + 1)).Rec.CPGAdd
                    ' This is a descending bubble sort: the outer loop repeats until a full pass
                    ' makes no swap. With fewer than two entries the inner loop is empty and the
                    ' sort ends at once.
                    If nextCPG > CPG Then
                        tPos = i2(k)
                        i2(k) = i2(k + 1)
                        i2(k + 1) = tPos
                        b = False
                    End If
                Next
            Loop Until b = True


            ' The first six ranked players, or all of them if there are fewer, get a Rec.CPG of at
            ' least 1. This runs after the correction loops, so it can leave the total above the
            ' target.
            fC = 6
            If l < 6 Then fC = l

            For l = 1 To fC
                If .Players(i2(l)).Rec.CPG = 0 Then .Players(i2(l)).Rec.CPG = 1
            Next

        End With

        If glTeamDB(glGA(glGlobal.RTSGame).TeamID(sT)).AKA = "Baltimore" Then

            For P = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players(P)
                    If .Rec.BaseCPG > 0 And .InjNew_Inj = False Then

                    End If
                End With
            Next P

        End If

    End Sub
    ''' <summary>
    ''' Chooses the team's Center when needed, then rebuilds DefAdj(1..8, sWhich) in glGA from the
    ''' players flagged in Def.KeyPos. It stores the raw sums as Game_* fields, converts them to
    ''' scaled adjustments against the team's own values, and applies them to Ratings, QB.HUR and
    ''' the RB ratings.
    ''' </summary>
    Public Sub SetDefAdj(ByVal sWhich As Integer, Optional ByVal sInGame As Boolean = False)
        Dim can(,) As Integer
        Dim tM As Integer
        Dim p2 As Boolean
        Dim i As Integer
        Dim c As Integer
        Dim [cStr] As Integer
        Dim k As Integer
        Dim d As Integer

        ReDim can(4, 1)
        tM = 0
        c = 0
        [cStr] = 0

        ' When sInGame is False a Center is always chosen. When it is True, a choice is made only
        ' if the current Center is InjNew_Inj or InjNew_Pre; a Center of 0 leaves p2 False, so no
        ' choice is made.
        If sInGame = False Then
            p2 = True
        Else
            If glGame(glGlobal.RTSGame).Teams(sWhich).Center = 0 Then
                p2 = False
            Else
                If glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).Center).InjNew_Inj = True Then p2 = True
                If glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).Center).InjNew_Pre = True Then p2 = True
            End If
        End If

        If p2 = True Then
            k = 0
            For i = 1 To glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(i)
                    ' Candidates are the first four players with Def.OffPos 8 who are neither
                    ' InjNew_Inj nor InjNew_Pre; can is sized (4, 1) to hold an index and a weight
                    ' for each.
                    If .Def.OffPos = 8 Then
                        If .InjNew_Inj = False And .InjNew_Pre = False Then
                            If c < 4 Then
                                ' The weight is GamesPT minus InjRat, doubled for a starter, then
                                ' passed through fAdjustAttVNew; that function's result is what
                                ' gets stored.
                                [cStr] = glSeasonOpt.GamesPT - .InjRat
                                If .Def.Starter(0) = 1 Then [cStr] = [cStr] * 2
                                ' k holds the starter's index: the first starter sets it and a
                                ' second clears it, so k is nonzero with one starter, or with
                                ' three.
                                If .Def.Starter(0) = 1 Then
                                    If k = 0 Then
                                        k = i
                                    Else
                                        k = 0
                                    End If
                                End If
                                c = c + 1

                                [cStr] = fAdjustAttVNew([cStr], .GIn, .GOut, sWhich, .Games, False, .Team, .OnRoster, False)
                                can(c, 0) = i
                                can(c, 1) = [cStr]
                                tM = tM + [cStr]

                            End If
                        End If
                    End If
                End With
            Next i

            ' A single candidate is taken directly; otherwise a lone starter wins; otherwise a
            ' weighted draw decides. With no candidates c is 0, the draw loop is empty and Center
            ' stays as it was.
            If c = 1 Then
                glGame(glGlobal.RTSGame).Teams(sWhich).Center = can(1, 0)
            ElseIf k <> 0 Then
                glGame(glGlobal.RTSGame).Teams(sWhich).Center = k
            Else

                ' Weighted pick: weights 10, 20 and 5 give tM 35. A draw of 25 is above the first
                ' running total of 10 but within the second, 30, so the second candidate is
                ' selected.
                [cStr] = fRand(tM, 0)
                tM = 0
                For i = 1 To c
                    tM = tM + can(i, 1)
                    If [cStr] <= tM Then
                        glGame(glGlobal.RTSGame).Teams(sWhich).Center = can(i, 0)
                        Exit For
                    End If
                Next i

            End If
        End If

        If sInGame = True Then
            With glGame(glGlobal.RTSGame).Teams(sWhich)

                ' Subtracts the adjustments stored by the previous call, since the additions below
                ' use the same DefAdj slots. When sInGame is False nothing is subtracted, so two
                ' such calls add the adjustments twice.
                .Ratings.RunDef = .Ratings.RunDef - glGA(glGlobal.RTSGame).DefAdj(3, sWhich)
                .Ratings.PC = .Ratings.PC - glGA(glGlobal.RTSGame).DefAdj(4, sWhich)
                .Ratings.LPD = .Ratings.LPD - glGA(glGlobal.RTSGame).DefAdj(6, sWhich)
                .Ratings.Intercept = .Ratings.Intercept - glGA(glGlobal.RTSGame).DefAdj(7, sWhich)
                .Ratings.Sack = .Ratings.Sack - glGA(glGlobal.RTSGame).DefAdj(8, sWhich)

                ' Key flags are cleared on every player before GetKeyDef or GetKeyDefDraft runs,
                ' so only flags set by that call are summed below.
                For d = 1 To glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1
                    glGame(glGlobal.RTSGame).Players(sWhich).Players(d).Def.KeyDef = False
                    glGame(glGlobal.RTSGame).Players(sWhich).Players(d).Def.KeyOff = False
                    For k = 0 To 7
                        glGame(glGlobal.RTSGame).Players(sWhich).Players(d).Def.KeyPos(k) = 0
                    Next
                Next
            End With
        End If


        ' DefAdj slots 0-8 are zeroed and then reused, first as raw sums of player values and then
        ' as the final adjustments.
        For k = 0 To 8
            glGA(glGlobal.RTSGame).DefAdj(k, sWhich) = 0
        Next k
        If glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Draft = True Then
            Call GetKeyDefDraft(False, True, sWhich, False)
        Else
            Call GetKeyDef(True, sWhich)
        End If

        For i = 1 To glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(sWhich).Players(i)
                If .Def.KeyPos(1) = 1 Then
                    glGA(glGlobal.RTSGame).DefAdj(1, sWhich) = glGA(glGlobal.RTSGame).DefAdj(1, sWhich) + .Def.RunOff
                End If
                If .Def.KeyPos(2) = 1 Then
                    glGA(glGlobal.RTSGame).DefAdj(2, sWhich) = glGA(glGlobal.RTSGame).DefAdj(2, sWhich) + .Def.PROff
                End If
                If .Def.KeyPos(3) = 1 Then
                    glGA(glGlobal.RTSGame).DefAdj(3, sWhich) = glGA(glGlobal.RTSGame).DefAdj(3, sWhich) + .Def.RunDef
                End If
                If .Def.KeyPos(4) = 1 Then
                    glGA(glGlobal.RTSGame).DefAdj(4, sWhich) = glGA(glGlobal.RTSGame).DefAdj(4, sWhich) + .Def.PCDef
                End If
                ' KeyPos(5) feeds slot 8 with SackDef. No flag feeds slot 5, so its raw sum stays
                ' 0.
                If .Def.KeyPos(5) = 1 Then
                    glGA(glGlobal.RTSGame).DefAdj(8, sWhich) = glGA(glGlobal.RTSGame).DefAdj(8, sWhich) + .Def.SackDef
                End If
                If .Def.KeyPos(6) = 1 Then
                    glGA(glGlobal.RTSGame).DefAdj(6, sWhich) = glGA(glGlobal.RTSGame).DefAdj(6, sWhich) + .Def.LPCDef
                End If
                If .Def.KeyPos(7) = 1 Then
                    glGA(glGlobal.RTSGame).DefAdj(7, sWhich) = glGA(glGlobal.RTSGame).DefAdj(7, sWhich) + .Def.IntDef
                End If
            End With
        Next i

        With glGame(glGlobal.RTSGame).Teams(sWhich)
            .Game_OffRun = glGA(glGlobal.RTSGame).DefAdj(1, sWhich)
            .Game_OffPR = glGA(glGlobal.RTSGame).DefAdj(2, sWhich)
            .Game_DefRun = glGA(glGlobal.RTSGame).DefAdj(3, sWhich)
            .Game_DefPC = glGA(glGlobal.RTSGame).DefAdj(4, sWhich)
            .Game_DefMPC = glGA(glGlobal.RTSGame).DefAdj(5, sWhich)
            .Game_DefLPC = glGA(glGlobal.RTSGame).DefAdj(6, sWhich)
            .Game_DefInt = glGA(glGlobal.RTSGame).DefAdj(7, sWhich)
            .Game_DefSack = glGA(glGlobal.RTSGame).DefAdj(8, sWhich)

            ' Each adjustment is the team value minus the key players' sum, scaled and rounded to
            ' one decimal; slots 1, 2, 7 and 8 are negated. Example: DefRun 30 with a key sum of
            ' 20 gives (30-20)/5 = 2.0, and OffRun 26 with a sum of 13 gives -(13/6.5) = -2.0.
            glGA(glGlobal.RTSGame).DefAdj(1, sWhich) = -Math.Round((.OffRun - glGA(glGlobal.RTSGame).DefAdj(1, sWhich)) / 6.5, 1)
            glGA(glGlobal.RTSGame).DefAdj(2, sWhich) = -Math.Round(.OffPR - glGA(glGlobal.RTSGame).DefAdj(2, sWhich), 1)

            glGA(glGlobal.RTSGame).DefAdj(3, sWhich) = Math.Round((.DefRun - glGA(glGlobal.RTSGame).DefAdj(3, sWhich)) / 5, 1)
            glGA(glGlobal.RTSGame).DefAdj(4, sWhich) = Math.Round((.DefPC - glGA(glGlobal.RTSGame).DefAdj(4, sWhich)) / 3, 1)
            ' Slot 5 has no raw sum, so this is DefMPC/10.
            glGA(glGlobal.RTSGame).DefAdj(5, sWhich) = Math.Round((.DefMPC - glGA(glGlobal.RTSGame).DefAdj(5, sWhich)) / 10, 1)
            glGA(glGlobal.RTSGame).DefAdj(6, sWhich) = Math.Round((.DefLPC - glGA(glGlobal.RTSGame).DefAdj(6, sWhich)) / 3, 1)
            glGA(glGlobal.RTSGame).DefAdj(7, sWhich) = -Math.Round((.DefInt - glGA(glGlobal.RTSGame).DefAdj(7, sWhich)) / 10, 1)
            glGA(glGlobal.RTSGame).DefAdj(8, sWhich) = -Math.Round(.DefSack - glGA(glGlobal.RTSGame).DefAdj(8, sWhich), 1)

            For k = 1 To 8
                ' Team-level offsets from glTeamDB are added to all eight slots after scaling.
                glGA(glGlobal.RTSGame).DefAdj(k, sWhich) = glGA(glGlobal.RTSGame).DefAdj(k, sWhich) + glTeamDB(.ID).DefAdj(k)
            Next


            ' Only slots 3, 4, 6, 7 and 8 go into Ratings, matching what the sInGame branch
            ' subtracts. MLPD and Yds are then rederived from the new LPD.
            .Ratings.RunDef = .Ratings.RunDef + glGA(glGlobal.RTSGame).DefAdj(3, sWhich)
            .Ratings.PC = .Ratings.PC + glGA(glGlobal.RTSGame).DefAdj(4, sWhich)
            .Ratings.LPD = .Ratings.LPD + glGA(glGlobal.RTSGame).DefAdj(6, sWhich)

            .Ratings.MLPD = fGetMLPD(.Ratings.LPD)
            .Ratings.Yds = fGetYDS(.Ratings.LPD)
            .Ratings.Intercept = .Ratings.Intercept + glGA(glGlobal.RTSGame).DefAdj(7, sWhich)
            .Ratings.Sack = .Ratings.Sack + glGA(glGlobal.RTSGame).DefAdj(8, sWhich)

            For k = 1 To glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1
                If glGame(glGlobal.RTSGame).Players(sWhich).Players(k).QB.IsQB = True Then
                    ' HUR is rebuilt from BaseHUR on each call, using the raw Game_OffPR sum
                    ' rather than the scaled slot 2, so repeated calls do not accumulate.
                    glGame(glGlobal.RTSGame).Players(sWhich).Players(k).QB.HUR = Math.Round(glGame(glGlobal.RTSGame).Players(sWhich).Players(k).QB.BaseHUR + .Game_OffPR + .AllS_OffPR + glTeamDB(.ID).DefAdj(2), 0)
                End If
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(k).RB
                    If .Pos > 0 And glGame(glGlobal.RTSGame).Players(sWhich).Players(k).UID > 0 Then
                        ' The RB ratings are recomputed from their base values each time and
                        ' floored at 1.
                        .Rat = fGetRunGame(.BaseRat, sWhich)
                        .RatI = fGetRunGame(.BaseRatI, sWhich)
                        .RatO = fGetRunGame(.BaseRatO, sWhich)

                        If .Rat < 1 Then .Rat = 1
                        If .RatI < 1 Then .RatI = 1
                        If .RatO < 1 Then .RatO = 1
                    End If
                End With
            Next k

            ' For draft teams, slot 1 is cleared only after the steps above have run.
            If glTeamDB(.ID).Draft = True Then
                glGA(glGlobal.RTSGame).DefAdj(1, sWhich) = 0
            End If
        End With

    End Sub
End Module
