''' <summary>
''' Turns pending forced injuries and per-play injury rolls into actual injuries, then hands the
''' injured player's remaining rushing and receiving workload to healthy teammates. CheckMustAll
''' drives the per-play check. It tests the tackler and both assisting defenders, then calls
''' CheckMustOff and CheckMustDef, and each of those passes at most one due player to MustInjure,
''' which marks the player, logs the injury and calls ReAllocateInj. CheckMust is a separate random
''' roll for a QB, ball carrier or receiver, and ReallocateRPGCPG applies one-time boosts to a
''' team's rushing and reception targets. All routines read and write the shared game object
''' glGame(glGlobal.RTSGame) and its stats in glGA, and every path that reallocates marks the player
''' injured first, so that player is left out of the share-out.
''' </summary>
Module Engine_Injury_CheckMust
    ''' <summary>
    ''' Injures player sP of team sTM when a forced injury is pending (MustBeInjured nonzero). With
    ''' iRN1 left at 0 the injury happens unless fCanIBeInjured refuses it. Any positive iRN1 adds a
    ''' random draw that must come up 1. sW selects the commentary entry under Injury\MustInjury.
    ''' </summary>
    Public Sub MustInjure(sW As String, sP As Integer, sTM As Integer, Optional iRN1 As Integer = 0)

        Dim g As c_Game = glGame(glGlobal.RTSGame)
        ' An index past the end of the roster returns quietly instead of throwing.
        If sP > g.Players(sTM).Players.Count - 1 Then
            sP = sP
            Return
        End If

        ' Zero means nothing is pending, so the call does nothing.
        If g.Players(sTM).Players(sP).MustBeInjured = 0 Then Return


        Dim bInj As Boolean = (iRN1 = 0)
        If iRN1 > 0 Then
            IRN("Must Injure")
            If fRand(0, 1) = 1 Then bInj = True
        End If

        If bInj Then
            If fCanIBeInjured(sP, sTM) Then

                ShowComm("Injury\MustInjury", sW, fGetNameP(g.Players(sTM).Players(sP).UID), False, False)
                ' Builds a fixed-width record for the game's injury log: a four-digit UID, a
                ' two-digit InjNew_Out, then "1". Right$ keeps only the last digits, so UID 37
                ' with InjNew_Out 5 gives "0037051", and a UID of 12345 would be cut to "2345".
                Dim sUID As String = Right$("0000" & Format$(g.Players(sTM).Players(sP).UID), 4)
                Dim sInj As String = Right$("00" & Format$(g.Players(sTM).Players(sP).InjNew_Out), 2)
                glGA(glGlobal.RTSGame).Inj_Game(sTM) += sUID & sInj & "1"

                g.Players(sTM).Players(sP).InjNew_Inj = True
                g.Players(sTM).Players(sP).InjNew_During = True
                ' Clearing MustBeInjured stops the check routines from picking this player again.
                ' InjTemp -5 is the injury countdown that InjuryReturn moves toward zero.
                g.Players(sTM).Players(sP).MustBeInjured = 0
                g.Players(sTM).Players(sP).InjTemp = -5
                ' SetInjury receives type 5 for every forced injury, whatever role sW names.
                SetInjury(5, sP, g.Players(sTM).Players(sP).UID, -5, sTM)
                g.InjuryTeam = sTM

                ' Runs after InjNew_Inj is set, so the reallocation loops, which skip injured
                ' players, never hand work back to this player.
                ReAllocateInj(sTM, sP)
            End If

        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' Dispatches reallocation by the injured player's roles, and a player with several roles gets
    ''' each step that applies. The RB step runs before the receiver step. Any defensive or
    ''' offensive-line position triggers SetDefAdj for the whole team.
    ''' </summary>
    Public Sub ReAllocateInj(sTM As Integer, sP As Integer)
        Dim g As c_Game = glGame(glGlobal.RTSGame)

        If g.Players(sTM).Players(sP).RB.Pos > 0 Then ReAllocateRB(sP, sTM)
        If g.Players(sTM).Players(sP).Rec.Pos > 0 Then ReAllocateWR(sP, sTM)
        If g.Players(sTM).Players(sP).Def.DefPos > 0 Or g.Players(sTM).Players(sP).Def.OffPos > 0 Then SetDefAdj(sTM, True)
        g = Nothing
    End Sub

    ''' <summary>
    ''' Spreads the injured receiver's unused receptions across healthy receivers in RecNos, in
    ''' proportion to their current Rec.CPG. Only receivers whose database CPG exceeds 1 take part.
    ''' The amount is Rec.CPG minus the count in game stat slot 78, minus one, and nothing moves
    ''' when one or fewer remain.
    ''' </summary>
    Public Sub ReAllocateWR(sP As Integer, sT As Integer, Optional sDoubled As Boolean = False)

        Dim g As c_Game = glGame(glGlobal.RTSGame)

        Dim CarriesNeeded As Integer
        Dim CarriesMade As Integer
        Dim TotalCarries As Integer
        Dim CarriedArray(9) As Boolean
        Dim ThisNo As Integer
        Dim iStatC As Integer
        Dim Called As Integer, iStat As Integer

        Dim iCL As Integer, iC As Integer

        ThisNo = g.Players(sT).Players(sP).StatID
        ' StatID 0 means no stat row, so the recorded count stays 0.
        If ThisNo > 0 Then iStatC = glGA(glGlobal.RTSGame).GAStats(ThisNo).Data(78)

        ' For example, a target of 6 with 2 recorded leaves 6 - 2 - 1 = 3 to reassign.
        CarriesNeeded = (g.Players(sT).Players(sP).Rec.CPG - iStatC - 1)
        If CarriesNeeded <= 1 Then Exit Sub

        'Get Total Carries
        For iCL = 1 To g.Teams(sT).RecNos.Count - 1
            iC = g.Teams(sT).RecNos(iCL)
            With g.Players(sT).Players(iC)
                iStat = 0
                ' Eligibility depends on the database CPG, but the in-game Rec.CPG is what gets
                ' summed and raised.
                If .id > 0 Then iStat = glPlayersDB(.id).Rec.CPG
                If iStat > 1 Then
                    If .UID > 0 And Not .InjNew_Inj Then TotalCarries += .Rec.CPG
                End If
            End With
        Next

        If TotalCarries <= 0 Then Exit Sub

        For iCL = 1 To g.Teams(sT).RecNos.Count - 1
            iC = g.Teams(sT).RecNos(iCL)
            With g.Players(sT).Players(iC)
                iStat = 0
                If .id > 0 Then iStat = glPlayersDB(.id).Rec.CPG
                If iStat > 1 Then
                    If .UID > 0 And .Rec.CPG > 0 And Not .InjNew_Inj Then
                        ' The Double quotient is rounded into the Integer Called, and the cap
                        ' stops the running total from overshooting. With 4 needed and three
                        ' receivers at 3 each (total 9), each share of 4*3/9 = 1.33 rounds to 1,
                        ' which leaves one for the top-up loop.
                        Called = CarriesNeeded * .Rec.CPG / TotalCarries
                        If CarriesMade + Called > CarriesNeeded Then Called = CarriesNeeded - CarriesMade
                        .Rec.CPG += Called
                        CarriesMade += Called
                    End If
                End If
            End With
        Next

        ' Rounding can leave a shortfall. This adds one reception per eligible receiver in list
        ' order, pass after pass, until the total matches.
        If CarriesNeeded <> CarriesMade Then
            Do
                For iCL = 1 To g.Teams(sT).RecNos.Count - 1
                    iC = g.Teams(sT).RecNos(iCL)
                    With g.Players(sT).Players(iC)
                        iStat = 0
                        If .id > 0 Then iStat = glPlayersDB(.id).Rec.CPG
                        If iStat > 1 Then
                            If .UID > 0 And .Rec.CPG > 0 And Not .InjNew_Inj Then
                                If CarriesMade < CarriesNeeded Then
                                    .Rec.CPG += 1
                                    CarriesMade += 1
                                End If
                            End If
                        End If
                    End With
                Next
            Loop Until CarriesMade = CarriesNeeded
        End If



        g = Nothing
    End Sub

    ''' <summary>
    ''' Makes two passes over the RBNos backs with RB.Pos above 1. The first hands out the injured
    ''' back's remaining rushes (RB.RPG minus the recorded count, minus one). The second, at TryTE,
    ''' hands out his remaining receptions. The rushing pass is skipped when two or fewer remain or
    ''' no eligible carries exist, but the reception pass always runs.
    ''' </summary>
    Public Sub ReAllocateRB(sP As Integer, sT As Integer, Optional sDoubled As Boolean = False)

        Dim g As c_Game = glGame(glGlobal.RTSGame)

        Dim CarriesNeeded As Integer
        Dim CarriesMade As Integer
        Dim TotalCarries As Integer
        Dim CarriedArray(9) As Boolean

        Dim ThisNo As Integer
        Dim iStatC As Integer
        Dim iCL As Integer, iC As Integer
        Dim CalledPB As Integer, iStat As Integer
        Dim Called As Integer

        ThisNo = g.Players(sT).Players(sP).StatID
        ' Stat slot 10 gives the recorded rush count. A value from fGetQBCalled replaces it
        ' whenever that value is not -1.
        If ThisNo > 0 Then iStatC = glGA(glGlobal.RTSGame).GAStats(ThisNo).Data(10)


        CalledPB = fGetQBCalled(g.Players(sT).Players(sP).UID, sT)
        If CalledPB > -1 Then iStatC = CalledPB

        ' Example: RPG 15 with 5 recorded gives 9. A result of 2 or less jumps straight to the
        ' reception pass.
        CarriesNeeded = (g.Players(sT).Players(sP).RB.RPG - iStatC - 1)
        If CarriesNeeded <= 2 Then GoTo TryTE

        'Get Total Carries
        For iCL = 1 To g.Teams(sT).RBNos.Count - 1
            iC = g.Teams(sT).RBNos(iCL)
            With g.Players(sT).Players(iC)

                If .RB.Pos > 1 Then
                    If Not .InjNew_Inj And .UID <> 0 Then TotalCarries += .RB.RPG
                End If
            End With
        Next

        If TotalCarries <= 0 Then GoTo TryTE

        For iCL = 1 To g.Teams(sT).RBNos.Count - 1
            iC = g.Teams(sT).RBNos(iCL)
            With g.Players(sT).Players(iC)
                If .RB.Pos > 1 Then
                    If .UID > 0 And .RB.RPG > 0 And Not .InjNew_Inj Then
                        If TotalCarries = 0 Then
                            Called = 1
                        Else
                            ' Uses the same rounded, capped proportional share as ReAllocateWR.
                            ' For example, 9 needed over backs at 10 and 5 (total 15) gives them 6
                            ' and 3.
                            Called = CarriesNeeded * .RB.RPG / TotalCarries
                        End If
                        If CarriesMade + Called > CarriesNeeded Then Called = CarriesNeeded - CarriesMade
                        .RB.RPG += Called
                        CarriesMade += Called
                    End If
                End If
            End With
        Next

        ' Tops up one rush at a time until the shortfall from rounding is gone.
        If CarriesNeeded <> CarriesMade Then
            Do
                For iCL = 1 To g.Teams(sT).RBNos.Count - 1
                    iC = g.Teams(sT).RBNos(iCL)
                    With g.Players(sT).Players(iC)
                        If .RB.Pos > 1 Then
                            If .UID > 0 And .RB.RPG > 0 And Not .InjNew_Inj Then
                                If CarriesMade < CarriesNeeded Then
                                    .RB.RPG += 1
                                    CarriesMade += 1
                                End If
                            End If
                        End If
                    End With
                Next
            Loop Until CarriesMade = CarriesNeeded
        End If
TryTE:
        ' The counters are reset because the rushing pass may have used them, so arriving here by
        ' fall-through or by GoTo gives the same starting state.
        TotalCarries = 0
        CarriesMade = 0
        Called = 0
        ' Replaces the rush count with the recorded reception count (slot 78). Unlike
        ' ReAllocateWR, no extra one is subtracted below.
        If ThisNo > 0 Then iStatC = glGA(glGlobal.RTSGame).GAStats(ThisNo).Data(78)


        CarriesNeeded = (g.Players(sT).Players(sP).Rec.CPG - iStatC)
        If CarriesNeeded <= 1 Then Exit Sub

        'Get Total Carries
        For iCL = 1 To g.Teams(sT).RBNos.Count - 1
            iC = g.Teams(sT).RBNos(iCL)
            With g.Players(sT).Players(iC)
                If .RB.Pos > 1 Then
                    iStat = 0
                    If .UID > 0 Then iStat = glPlayersDB(.id).Rec.CPG
                    If iStat > 1 Then
                        If .UID > 0 And Not .InjNew_Inj Then TotalCarries += .Rec.CPG
                    End If
                End If
            End With
        Next

        If TotalCarries <= 0 Then Exit Sub

        For iCL = 1 To g.Teams(sT).RBNos.Count - 1
            iC = g.Teams(sT).RBNos(iCL)
            With g.Players(sT).Players(iC)
                If .RB.Pos > 1 Then
                    iStat = 0
                    If .id > 0 Then iStat = glPlayersDB(.id).Rec.CPG
                    If iStat > 1 Then
                        If .UID > 0 And .Rec.CPG > 0 And Not .InjNew_Inj Then
                            Called = CarriesNeeded * .Rec.CPG / TotalCarries
                            If CarriesMade + Called > CarriesNeeded Then Called = CarriesNeeded - CarriesMade
                            .Rec.CPG += Called
                            CarriesMade += Called
                        End If
                    End If
                End If
            End With
        Next

        If CarriesNeeded <> CarriesMade Then
            Do
                For iCL = 1 To g.Teams(sT).RBNos.Count - 1
                    iC = g.Teams(sT).RBNos(iCL)
                    With g.Players(sT).Players(iC)
                        If .RB.Pos > 1 Then
                            iStat = 0
                            If .id > 0 Then iStat = glPlayersDB(.id).Rec.CPG
                            If iStat > 1 Then
                                If .UID > 0 And .Rec.CPG > 0 And Not .InjNew_Inj Then
                                    If CarriesMade < CarriesNeeded Then
                                        .Rec.CPG += 1
                                        CarriesMade += 1
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
            Loop Until CarriesMade = CarriesNeeded
        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' Applies at most one rushing boost and one reception boost per team, guarded by RBBoost(iT)
    ''' and RecBoost(iT). Eligible players have a target and a position and carry no injury or
    ''' pre-game injury flag. A QB counts only if he is the team's current QB.
    ''' </summary>
    Public Sub ReallocateRPGCPG(iT As Integer)
        Dim ok As Boolean = True

        If Not glGame(glGlobal.RTSGame).RBBoost(iT) Then

            With glGame(glGlobal.RTSGame)
                For i = 1 To .Players(iT).Players.Count - 1
                    With .Players(iT).Players(i)
                        If Not .InjNew_During And Not .InjNew_Pre And .RB.RPG > 0 And Not .InjNew_Inj And .RB.Pos <> eFB.tNone Then
                            If Not .QB.IsQB = True Or i = glGame(glGlobal.RTSGame).QB(iT) Then
                                Dim Wh1 As Integer = .RB.WH
                                Dim Wh2 As Integer = fAdjWH(i, iT, False)
                                Dim q As Integer = Wh2 - Wh1
                                ' The rushing boost is refused if any eligible player's fAdjWH
                                ' result equals his RB.WH while RB.WH is below 5.
                                If q = 0 And Wh1 < 5 Then
                                    ok = False
                                    Exit For
                                End If
                            End If

                        End If
                    End With
                Next
                ' The flag is set and the boost applied only when no player failed the check, so a
                ' failed check leaves the team free to try again on a later call.
                If ok Then
                    glGame(glGlobal.RTSGame).RBBoost(iT) = True
                    For i = 1 To .Players(iT).Players.Count - 1
                        With .Players(iT).Players(i)
                            If Not .QB.IsQB = True Or i = glGame(glGlobal.RTSGame).QB(iT) Then
                                If Not .InjNew_During And Not .InjNew_Pre And .RB.RPG > 0 And Not .InjNew_Inj And .RB.Pos <> eFB.tNone Then
                                    ' The Integer multiply rounds to even. For example, 10 becomes
                                    ' 12 (from 12.5) and 6 becomes 8 (from 7.5).
                                    .RB.RPG *= 1.25
                                End If
                            End If

                        End With
                    Next
                End If
            End With
        End If

        ' The reception boost is checked on its own, whether the rushing boost was refused or
        ' already done.
        If Not glGame(glGlobal.RTSGame).RecBoost(iT) Then

            With glGame(glGlobal.RTSGame)
                ok = True
                For i = 1 To .Players(iT).Players.Count - 1
                    With .Players(iT).Players(i)
                        If Not .InjNew_During And Not .InjNew_Pre And .Rec.CPG > 0 And Not .InjNew_Inj And (.Rec.Pos <> eFB.tNone Or .RB.Pos <> eFB.tNone) Then
                            Dim iStatC As Integer = .StatID
                            Dim SC As Integer = 0
                            If iStatC > 0 Then SC = glGA(glGlobal.RTSGame).GAStats(iStatC).Data(78)

                            ' Any eligible player still short of his reception target (CPG above
                            ' recorded slot 78) cancels the boost, so it fires only once every
                            ' target has been met.
                            Dim RN As Integer = .Rec.CPG - SC
                            If RN > 0 Then
                                ok = False
                                Exit For
                            End If
                        End If

                    End With
                Next
                If ok Then
                    glGame(glGlobal.RTSGame).RecBoost(iT) = True
                    For i = 1 To .Players(iT).Players.Count - 1
                        With .Players(iT).Players(i)
                            If Not .InjNew_During And Not .InjNew_Pre And .Rec.CPG > 0 And Not .InjNew_Inj And (.Rec.Pos <> eFB.tNone Or .RB.Pos <> eFB.tNone) Then
                                ' Each eligible player gets exactly one more reception.
                                .Rec.CPG += 1
                            End If

                        End With
                    Next
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Checks pending forced injuries in a fixed order: tackler, assist, second assist, then
    ''' offence and defence. Each step re-reads InjuryType of the current play-by-play entry instead
    ''' of caching it, so a nonzero value set by an earlier step stops the later ones. Defenders
    ''' here need only a pending MustBeInjured and face no time test. sNotType and sNotP go to
    ''' CheckMustOff so it can skip one player.
    ''' </summary>
    Public Sub CheckMustAll(sNotType As Integer, sNotP As Integer)

        With glGame(glGlobal.RTSGame)

            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                If .Play.Player_Tackle > 0 Then
                    ' 1 - OldPoss picks the other of teams 0 and 1, which is the defence on this
                    ' play.
                    If .Players(1 - .OldPoss).Players(.Play.Player_Tackle).MustBeInjured > 0 Then MustInjure("DefTackle", .Play.Player_Tackle, 1 - .OldPoss)
                End If
            End If
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                If .Play.Player_Assist > 0 Then
                    If .Players(1 - .OldPoss).Players(.Play.Player_Assist).MustBeInjured > 0 Then MustInjure("DefTackle", .Play.Player_Assist, 1 - .OldPoss)
                End If
            End If
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                If .Play.Player_Assist1 > 0 Then
                    If .Players(1 - .OldPoss).Players(.Play.Player_Assist1).MustBeInjured > 0 Then MustInjure("DefTackle", .Play.Player_Assist1, 1 - .OldPoss)
                End If
            End If

            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then CheckMustOff(sNotType, sNotP)
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then CheckMustDef()
        End With

    End Sub

    ''' <summary>
    ''' Injures at most one offensive player whose forced-injury time has arrived, scanning the
    ''' OldPoss roster in order and stopping at the first hit. A player qualifies by being picked as
    ''' ball carrier, picked as receiver, or holding an offensive-line position.
    ''' </summary>
    Public Sub CheckMustOff(sNotType As Integer, sNotP As Integer)

        Dim g As c_Game = glGame(glGlobal.RTSGame)

        Dim iP As Integer
        Dim lRST As Integer
        ' Puts the clock on the same scale as MustBeInjured: 900 seconds per earlier quarter plus
        ' g.Seconds, so quarter 3 with Seconds 120 gives 1920. A player is due when MustBeInjured
        ' is at or below this value.
        lRST = (glGA(glGlobal.RTSGame).Quarter - 1) * 900 + g.Seconds

        For iP = 1 To g.Players(g.OldPoss).Players.Count - 1

            With g.Players(g.OldPoss).Players(iP)
                If .PickedRB Then
                    If .MustBeInjured > 0 Then
                        If .MustBeInjured <= lRST Then
                            If Not .InjNew_Inj Then
                                ' sNotType 2 and 3 match CheckMust's sWhich codes, so a caller can
                                ' exclude one ball carrier or receiver.
                                If Not (sNotType = 2 And sNotP = iP) Then
                                    MustInjure("RB", iP, glGame(glGlobal.RTSGame).OldPoss)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If

                If .PickedRec Then
                    If .MustBeInjured > 0 Then
                        If .MustBeInjured <= lRST Then
                            If Not .InjNew_Inj Then
                                If Not (sNotType = 3 And sNotP = iP) Then
                                    Dim sPos As String = "WR"
                                    If .Rec.Pos = eFB.tTE Then
                                        ' A tight end's commentary key depends on the play: play
                                        ' codes 1, 2, 9 and 11 use TERun, and all others use
                                        ' TEPass.
                                        Select Case glGame(glGlobal.RTSGame).Play.ThisPlay
                                            Case 1, 2, 9, 11
                                                sPos = "TERun"
                                            Case Else
                                                sPos = "TEPass"
                                        End Select
                                    End If

                                    MustInjure(sPos, iP, glGame(glGlobal.RTSGame).OldPoss)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If

                ' Offensive linemen are found through Def.OffPos and use the OL key. No exclusion
                ' applies to them.
                If .Def.OffPos > 0 Then
                    If .MustBeInjured > 0 Then
                        If .MustBeInjured <= lRST Then
                            If Not .InjNew_Inj Then
                                MustInjure("OL", iP, glGame(glGlobal.RTSGame).OldPoss)
                                Exit For
                            End If
                        End If
                    End If
                End If

            End With

        Next

        g = Nothing
    End Sub

    ''' <summary>
    ''' Works like CheckMustOff for the defence: the first due defender on the non-possession team
    ''' is injured, with the commentary key chosen from Def.DefPos.
    ''' </summary>
    Public Sub CheckMustDef()
        Dim iP As Integer
        Dim lRST As Integer
        Dim iPos As Integer

        Dim g As c_Game = glGame(glGlobal.RTSGame)
        lRST = (glGA(glGlobal.RTSGame).Quarter - 1) * 900 + g.Seconds

        For iP = 1 To g.Players(1 - g.OldPoss).Players.Count - 1
            With g.Players(1 - g.OldPoss).Players(iP)

                If .Def.DefPos > 0 Then
                    If .MustBeInjured > 0 Then
                        If .MustBeInjured <= lRST Then
                            If Not .InjNew_Inj Then
                                iPos = .Def.DefPos
                                ' Positions below 18 use DL, exactly 18 uses LB, and above 18 uses
                                ' DB. For example, DefPos 12 gives DL.
                                Select Case iPos
                                    Case Is < 18
                                        MustInjure("DL", iP, 1 - glGame(glGlobal.RTSGame).OldPoss)
                                    Case 18
                                        MustInjure("LB", iP, 1 - glGame(glGlobal.RTSGame).OldPoss)
                                    Case Else
                                        MustInjure("DB", iP, 1 - glGame(glGlobal.RTSGame).OldPoss)
                                End Select

                                Exit For
                            End If
                        End If
                    End If
                End If

            End With
        Next
        g = Nothing
    End Sub

    ''' <summary>
    ''' Makes a random injury roll for one player of the possession team, chosen by sWhich: 1 for
    ''' the QB, 2 for a ball carrier, 3 for a receiver. A roll that succeeds and passes
    ''' fCanIBeInjured marks the player injured with InjTemp -5 and records it through SetInjury.
    ''' Cases 2 and 3 then reallocate his workload.
    ''' </summary>
    Public Sub CheckMust(sP As Integer, sWhich As Integer)
        Dim CarriedCount As Integer
        Dim T As Boolean
        Dim g As c_Game = glGame(glGlobal.RTSGame)

        Select Case sWhich
            Case 1
                IRN("CheckMust1")
                ' The draw divided by the quarter must equal exactly 1, so the roll succeeds only
                ' when the draw equals the quarter number. Here sP is used as the index into g.QB.
                If fRand(20, 1) / glGA(glGlobal.RTSGame).Quarter = 1 Then T = True
                If T Then

                    If fCanIBeInjured(g.QB(sP), g.OldPoss) Then
                        ShowComm("UP\Injury", "InjQB", "", False, False)
                        ShowComm("UP\Injury", "InjFullGame", "", False, False)

                        g.Players(g.OldPoss).Players(g.QB(sP)).InjNew_Inj = True
                        g.Players(g.OldPoss).Players(g.QB(sP)).InjNew_During = True
                        g.Players(g.OldPoss).Players(g.QB(sP)).MustBeInjured = 0
                        g.Players(g.OldPoss).Players(g.QB(sP)).InjTemp = -5
                        ' No reallocation follows a QB injury.
                        SetInjury(sWhich, sP, g.Players(g.OldPoss).Players(g.QB(sP)).UID, -5, g.OldPoss)
                        g.InjuryTeam = g.OldPoss
                    End If
                End If
            Case 2
                If glGA(glGlobal.RTSGame).Quarter > 0 Then
                    ' Gives rushes per quarter so far, rounded, so 20 rushes in quarter 2 give 10.
                    ' With Quarter 0 the count stays 0.
                    CarriedCount = g.Players(g.OldPoss).Players(sP).RB.RPG / glGA(glGlobal.RTSGame).Quarter
                End If
                IRN("CheckMust2")
                ' Under 2 the injury is certain. Otherwise a draw over CarriedCount must come up
                ' 1.
                If CarriedCount < 2 Then
                    T = True
                Else
                    If fRand(CarriedCount, 1) = 1 Then T = True
                End If
                ' The TestInjury user option forces the injury regardless of the roll.
                If T Or glUserOpt.TestInjury Then

                    If fCanIBeInjured(sP, g.OldPoss) Then
                        ShowComm("UP\Injury", "InjRB", "", False, False)
                        ShowComm("UP\Injury", "InjFullGame", "", False, False)
                        g.Players(g.OldPoss).Players(sP).MustBeInjured = 0
                        g.Players(g.OldPoss).Players(sP).InjNew_Inj = True
                        g.Players(g.OldPoss).Players(sP).InjNew_During = True
                        g.Players(g.OldPoss).Players(sP).MustBeInjured = 0
                        g.Players(g.OldPoss).Players(sP).InjTemp = -5
                        SetInjury(sWhich, sP, g.Players(g.OldPoss).Players(sP).UID, -5, g.OldPoss)
                        g.InjuryTeam = g.OldPoss

                        ReAllocateRB(sP, g.OldPoss)
                    End If
                End If


            Case 3

                ' Play codes 3 and 9 take the receiver path, with WR commentary and ReAllocateWR.
                ' Any other play rolls on the same Rec.CPG count but uses RB commentary and
                ' ReAllocateRB, and ignores TestInjury.
                If g.Play.ThisPlay = 3 Or g.Play.ThisPlay = 9 Then
                    CarriedCount = g.Players(g.OldPoss).Players(sP).Rec.CPG
                    IRN("CheckMustWR")
                    If CarriedCount < 2 Then
                        T = True
                    Else
                        If fRand(CarriedCount, 1) = 1 Then T = True
                    End If
                    If T Or glUserOpt.TestInjury Then

                        If fCanIBeInjured(sP, g.OldPoss) Then
                            ShowComm("UP\Injury", "InjWR", "", False, False)
                            ShowComm("UP\Injury", "InjFullGame", "", False, False)
                            g.Players(g.OldPoss).Players(sP).MustBeInjured = 0
                            g.Players(g.OldPoss).Players(sP).InjNew_Inj = True
                            g.Players(g.OldPoss).Players(sP).InjNew_During = True
                            g.Players(g.OldPoss).Players(sP).MustBeInjured = 0
                            g.Players(g.OldPoss).Players(sP).InjTemp = -5
                            SetInjury(sWhich, sP, g.Players(g.OldPoss).Players(sP).UID, -5, g.OldPoss)
                            g.InjuryTeam = g.OldPoss

                            ReAllocateWR(sP, g.OldPoss)
                        End If
                    End If
                Else
                    CarriedCount = g.Players(g.OldPoss).Players(sP).Rec.CPG
                    IRN("Check Must")
                    If CarriedCount < 2 Then
                        T = True
                    Else
                        If fRand(CarriedCount, 1) = 1 Then T = True
                    End If
                    If T Then
                        If fCanIBeInjured(sP, g.OldPoss) Then
                            ShowComm("UP\Injury", "InjRB", "", False, False)
                            ShowComm("UP\Injury", "InjFullGame", "", False, False)
                            g.Players(g.OldPoss).Players(sP).MustBeInjured = 0
                            g.Players(g.OldPoss).Players(sP).InjNew_Inj = True
                            g.Players(g.OldPoss).Players(sP).InjNew_During = True
                            g.Players(g.OldPoss).Players(sP).InjTemp = -5
                            SetInjury(sWhich, sP, g.Players(g.OldPoss).Players(sP).UID, -5, g.OldPoss)
                            g.InjuryTeam = g.OldPoss

                            ReAllocateRB(sP, g.OldPoss)
                        End If
                    End If
                End If
        End Select
        g = Nothing
    End Sub
End Module
