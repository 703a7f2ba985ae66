''' <summary>
''' Decides whether a player may be hurt and applies the result during a simulated football game,
''' working on the shared glGame and glGA entries picked by glGlobal.RTSGame. fCanIBeInjured counts
''' healthy players per role and vetoes any injury that would leave a team too thin. QBInjury,
''' WRInjury and RBInjury call it first and, when it allows, set the player's InjTemp and InjNew_Inj
''' and call SetInjury. InjurePlayer refills the kicking and punting slots when their holder goes
''' down, and CheckQBByQtr/SetQBQtr pick each quarter's planned QB, falling back to the first
''' healthy one. Setting InjNew_Inj matters for later checks, since every selection loop here skips
''' flagged players.
''' </summary>
Module Engine_Injury
#Region "Your Injured?"

    ''' <summary>
    ''' Returns True only when player sID of team sT is not already flagged injured and losing him
    ''' keeps every role he fills at or above its minimum healthy depth. Counts include sID himself,
    ''' so a test such as sPos(1) = 1 means he is the only healthy QB.
    ''' </summary>
    Function fCanIBeInjured(ByVal sID As Integer, ByVal sT As Integer) As Boolean
        ' Slots 1 to 13 hold healthy counts per role: 1 QB, 2 RB, 3 WR, 4 TE, 5 field-goal kicker,
        ' 6 punter, 7 KR, 8 PR, 9 offensive line, 10 DL, 11 LB, 12 DB and 13 XP kicker; slot 0 is
        ' unused.
        Dim sPos(13) As Integer


        With glGame(glGlobal.RTSGame)
        ' A player already flagged out cannot be injured again, and this exit happens before any
        ' counting.
        If .Players(sT).Players(sID).InjNew_Inj Then fCanIBeInjured = False : Exit Function

            'Check each position
            fCanIBeInjured = True

            'Positions
            'QB
            'RB
            'Rec Def Pos
            '5 - TE
            '6 - WR
            'K
            'P
            'KR
            'PR
            '15 - 17 - DL
            '18 - 20 - LB
            '21 - 27 - DB
            'XP
            For x = 1 To .Players(sT).Players.Count - 1
            ' The loop starts at 1, so player 0 is never counted. A player counts only when
            ' InjNew_Inj is off and InjTemp is 0, so a nonzero InjTemp alone also leaves him out.
            With .Players(sT).Players(x)
                If .InjNew_Inj = False And .InjTemp = 0 Then
                    If .QB.IsQB = True Then sPos(1) += 1 'QB
                    If .RB.Pos > 0 Then sPos(2) += 1 'RB
                    ' TEs go to slot 4 and WRs to slot 3, the reverse of the line order; every
                    ' check below relies on that mapping.
                    If .Rec.Pos = 5 Then sPos(4) += 1 'TE
                    If .Rec.Pos = 6 Then sPos(3) += 1 'WR
                    If .K.FG_Att > 0 Then sPos(5) += 1 'K
                    If .K.XP_Att > 0 Then sPos(13) += 1 'XP
                    If .P.P_Att > 0 Then sPos(6) += 1 'P
                    If .KR.KR_Att > 0 Then sPos(7) += 1 'KR
                    If .PR.PR_Att > 0 Then sPos(8) += 1 'PR
                    If .Def.OffPos > 0 Then sPos(9) += 1 'OL
                    ' One player can add to several slots; for example, a WR who also returns
                    ' kicks counts in both 3 and 7.
                    Select Case .Def.DefPos
                        Case 15 To 17
                            sPos(10) += 1
                        Case 18 To 20
                            sPos(11) += 1
                        Case 21 To 27
                            sPos(12) += 1
                    End Select
                End If
            End With
            Next x

            With .Players(sT).Players(sID)
                ' Worked example: 2 RBs, 3 WRs and 1 TE healthy make 6 skill players, so this
                ' passes, and RB plus WR is 5, so the next line passes too. An RB candidate still
                ' fails one line later because sPos(2) = 2 < 3. Rec.Pos > 0 covers both TEs and
                ' WRs.
                If sPos(2) + sPos(3) + sPos(4) < 6 And (.RB.Pos > 0 Or .Rec.Pos > 0) Then fCanIBeInjured = False : Exit Function
                If sPos(2) + sPos(3) < 4 And (.RB.Pos > 0 Or .Rec.Pos > 0) Then fCanIBeInjured = False : Exit Function
                If sPos(2) < 3 And .RB.Pos > 0 Then fCanIBeInjured = False : Exit Function
                If sPos(3) < 3 And .Rec.Pos = 6 Then fCanIBeInjured = False : Exit Function
                If sPos(4) < 3 And .Rec.Pos = 5 Then fCanIBeInjured = False : Exit Function

                'Always one backup that can play these
                If sPos(1) = 1 And .QB.IsQB Then fCanIBeInjured = False : Exit Function

                If .QB.IsQB Then
                    '-----May cuase QB injuries for 2 games at a unhealthy point--------------------------
                End If

                ' A kicker, punter or returner who is the only healthy one in his role is
                ' protected; with two or more, these checks pass.
                If sPos(5) = 1 And .K.FG_Att > 0 Then fCanIBeInjured = False : Exit Function
                If sPos(6) = 1 And .P.P_Att > 0 Then fCanIBeInjured = False : Exit Function
                If sPos(7) = 1 And .KR.KR_Att > 0 Then fCanIBeInjured = False : Exit Function
                If sPos(8) = 1 And .PR.PR_Att > 0 Then fCanIBeInjured = False : Exit Function
                If sPos(13) = 1 And .K.XP_Att > 0 Then fCanIBeInjured = False : Exit Function

                ' With no healthy TE, RB plus WR must reach 6 before any RB or receiver can be
                ' hurt.
                If sPos(4) = 0 Then
                    If sPos(2) + sPos(3) < 6 And (.Rec.Pos > 0 Or .RB.Pos > 0) Then fCanIBeInjured = False : Exit Function
                End If

                ' Y50 teams need at least 4 healthy RBs and 3 healthy TEs before an RB or TE can
                ' be hurt.
                If glGame(glGlobal.RTSGame).Teams(sT).Y50 = True Then
                    If (sPos(2) < 4 Or sPos(4) < 3) And (.Rec.Pos = 5 Or .RB.Pos > 0) Then fCanIBeInjured = False : Exit Function
                End If


                ' The RB minimum is 4 under Y50 and 3 otherwise.
                If .RB.Pos > 0 Then
                    If glGame(glGlobal.RTSGame).Teams(sT).Y50 = True Then
                        If sPos(2) < 4 Then fCanIBeInjured = False : Exit Function
                    Else
                        If sPos(2) < 3 Then fCanIBeInjured = False : Exit Function
                    End If
                End If

                If .Rec.Pos = 6 Then
                    If Not glGame(glGlobal.RTSGame).Teams(sT).Y50 Then
                        If sPos(3) < 3 Then fCanIBeInjured = False : Exit Function
                    End If
                End If

                ' A TE needs at least 4 healthy TEs, which is stricter than the earlier bound of 3
                ' and so decides the case.
                If .Rec.Pos = 5 Then
                    If sPos(4) < 4 Then fCanIBeInjured = False : Exit Function
                End If

                ' Offensive linemen need 7 healthy.
                If .Def.OffPos > 0 Then
                    If sPos(9) < 7 Then fCanIBeInjured = False : Exit Function
                End If

                ' DefPos 15-17, 18-20 and anything above 20 are each checked against their own
                ' group count, needing 5. Any other DefPos has no minimum.
                Select Case .Def.DefPos
                    Case 15 To 17
                        If sPos(10) < 5 Then fCanIBeInjured = False : Exit Function
                    Case 18 To 20
                        If sPos(11) < 5 Then fCanIBeInjured = False : Exit Function
                    Case Is > 20
                        If sPos(12) < 5 Then fCanIBeInjured = False : Exit Function
                End Select
            End With
        End With

        ' Reached only when no rule vetoed the injury.
        fCanIBeInjured = True

    End Function


#End Region

#Region "Place on Hold injured positions"

    ''' <summary>
    ''' If player sP of team sT holds the kickoff, field-goal, PAT or punting slot, that slot is
    ''' cleared. It is then refilled with the first KickNos or PuntNos entry who has attempts in
    ''' that role and is not flagged injured. A slot left at 0 means nobody was found.
    ''' </summary>
    Sub InjurePlayer(ByVal sP As Integer, ByVal sT As Integer)
        With glGame(glGlobal.RTSGame)
            'if no one on the list can play that position, we have to remove that person form the injuries util healthy
        If sP = .KOKick(sT) Then
            ' The list loop starts at 1, so entry 0 of KickNos is never considered.
            .KOKick(sT) = 0 : For x = 1 To .Teams(sT).KickNos.Count - 1
                With .Players(sT).Players(.Teams(sT).KickNos(x))
                ' Inside this With the dot refers to the player, so the game slot must be written
                ' out in full through glGame.
                If .K.KO_Att > 0 And .InjNew_Inj = False Then glGame(glGlobal.RTSGame).KOKick(sT) = glGame(glGlobal.RTSGame).Teams(sT).KickNos(x) : Exit For
                End With
            Next x
        End If
        If sP = .Kick(sT) Then
            .Kick(sT) = 0 : For x = 1 To .Teams(sT).KickNos.Count - 1
                With .Players(sT).Players(.Teams(sT).KickNos(x))
                If .K.FG_Att > 0 And .InjNew_Inj = False Then glGame(glGlobal.RTSGame).Kick(sT) = glGame(glGlobal.RTSGame).Teams(sT).KickNos(x) : Exit For
                End With
            Next x
        End If
        If sP = .PATKick(sT) Then
            .PATKick(sT) = 0 : For x = 1 To .Teams(sT).KickNos.Count - 1
                With .Players(sT).Players(.Teams(sT).KickNos(x))
                If .K.XP_Att > 0 And .InjNew_Inj = False Then glGame(glGlobal.RTSGame).PATKick(sT) = glGame(glGlobal.RTSGame).Teams(sT).KickNos(x) : Exit For
                End With
            Next x
        End If
        ' This fallback runs after the Kick refill above, so an empty PAT slot takes the new
        ' field-goal kicker, or 0 if there is none.
        If .PATKick(sT) = 0 Then .PATKick(sT) = .Kick(sT)
        If sP = .Punt(sT) Then
            .Punt(sT) = 0 : For x = 1 To .Teams(sT).PuntNos.Count - 1
                With .Players(sT).Players(.Teams(sT).PuntNos(x))
                If .P.P_Att > 0 And .InjNew_Inj = False Then glGame(glGlobal.RTSGame).Punt(sT) = glGame(glGlobal.RTSGame).Teams(sT).PuntNos(x) : Exit For
                End With
            Next x
        End If

        ' Kickoffs likewise fall back to the field-goal kicker chosen above.
        If .KOKick(sT) = 0 Then .KOKick(sT) = .Kick(sT)
        If .Kick(sT) = 0 Then .Kick(sT) = 0
        If .Punt(sT) = 0 Then .Punt(sT) = 0
        If .PATKick(sT) = 0 Then .PATKick(sT) = .Kick(sT)
        If .KOKick(sT) = 0 Then .KOKick(sT) = 0
        End With
    End Sub

#End Region

#Region "QB By Quarter"

    ''' <summary>
    ''' Runs SetQBQtr for side 0 and side 1 only when that team's database entry has QBByQtr on and
    ''' its AIOff flag is set.
    ''' </summary>
    Sub CheckQBByQtr()
        With glGame(glGlobal.RTSGame)
        If glTeamDB(.Teams(0).ID).QBByQtr And .Teams(0).AIOff Then SetQBQtr(0)
        If glTeamDB(.Teams(1).ID).QBByQtr And .Teams(1).AIOff Then SetQBQtr(1)
        End With
    End Sub
    ''' <summary>
    ''' Takes the QB planned for the current quarter in QBByQtr, and quarters past 4 use the
    ''' fourth-quarter choice. If that QB is flagged injured, the first healthy QBNos entry from
    ''' index 1 is used; if none is healthy, .QB(sT) keeps its old value. SetQBNumbers is called on
    ''' either path.
    ''' </summary>
    Sub SetQBQtr(ByVal sT As Integer)
        Dim sQtr As Integer
        With glGame(glGlobal.RTSGame)
        sQtr = glGA(glGlobal.RTSGame).Quarter
        If sQtr > 4 Then sQtr = 4
        If .Players(sT).Players(.QBByQtr(sQtr, sT)).InjNew_Inj = False Then
            .QB(sT) = .QBByQtr(sQtr, sT)
        Else
            For x = 1 To .Teams(sT).QBNos.Count - 1
                If .Players(sT).Players(.Teams(sT).QBNos(x)).InjNew_Inj = False Then .QB(sT) = .Teams(sT).QBNos(x) : Exit For
            Next x
        End If
        SetQBNumbers(sT, False)
        End With
    End Sub

#End Region

#Region "QB/WR/RB Injuries"

    ''' <summary>
    ''' Handles a hit on the current QB of the OldPoss team. When fCanIBeInjured allows it, sUp
    ''' forces the out commentary with a negative length. Otherwise a first hit gives a minor injury
    ''' of 4 + fRand(5, 1), and a QB already marked AlreadyInjured gets -5. When the check vetoes
    ''' it, he stays in.
    ''' </summary>
    Sub QBInjury(ByVal sDumped As Boolean, Optional ByVal sUp As Boolean = False)
        Dim q As Integer
        Dim sTime As Integer
        With glGame(glGlobal.RTSGame)
        q = .QB(.OldPoss)
        If fCanIBeInjured(q, .OldPoss) = True Then
            If sUp = True Then
                'Internet What was going on??-----------
                IRN("QBInj-Must")
                ShowComm("Injury\Injury", "QBInjury", "", False, False)
                ShowComm("Injury\Injury", "QBOut", "", False, False)
                sTime = -fRand(2, 1)
            Else
                If .Players(.OldPoss).Players(q).AlreadyInjured = False Then
                    ShowComm("Injury\Injury", "QBInjury", "", False, False)
                    ' sDumped selects the QBMinorNoRun commentary instead of QBMinor.
                    If sDumped = True Then ShowComm("Injury\Injury", "QBMinorNoRun", "", False, False) Else ShowComm("Injury\Injury", "QBMinor", "", False, False)
                    .Players(.OldPoss).Players(q).AlreadyInjured = True
                    IRN("QB Injury")
                    sTime = 4 + fRand(5, 1)
                Else
                    ShowComm("Injury\Injury", "QBInjury", "", False, False)
                    ShowComm("Injury\Injury", "QBOut", "", False, False)
                    sTime = -5
                End If
            End If
            ' InjTemp holds the length, positive on the minor path and negative on the out paths.
            ' InjNew_Inj removes him from later depth counts and selection loops. SetInjury gets
            ' type code 1 here, 2 for RBs and 3 for WRs.
            .Players(.OldPoss).Players(q).InjTemp = sTime
            .Players(.OldPoss).Players(q).InjNew_Inj = True
            SetInjury(1, q, .Players(.OldPoss).Players(q).UID, sTime, .OldPoss)
            .InjuryTeam = .OldPoss


        Else
            ' A vetoed hit on a QB already marked hurt makes him play on with reduced ratings; a
            ' first vetoed hit only shows the QBOK commentary.
            If .Players(.OldPoss).Players(q).AlreadyInjured = True Then
                PlayInjuredQB()
            Else
                ShowComm("Injury\Injury", "QBInjury", "", False, False)
                ShowComm("Injury\Injury", "QBOK", "", False, False)
            End If


            ' He is marked AlreadyInjured on both vetoed paths. The next vetoed hit therefore
            ' costs him ratings, and the next allowed one without sUp puts him out at -5.
            .Players(.OldPoss).Players(q).AlreadyInjured = True
            ' The play-by-play entry and Play.QBInj are cleared so this play records no injury.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryNumber = 0
            .Play.QBInj = 0
        End If
        End With
    End Sub

    ''' <summary>
    ''' Lowers the stored ratings of the current OldPoss QB, so repeated calls stack. Each PC slot,
    ''' Sack and RB.Rat drop by 10, and Intercept and RB.LGR drop by 2. Rat is kept at 1 or more and
    ''' LGR at 0 or more.
    ''' </summary>
    Sub PlayInjuredQB()
        ShowComm("Injury\Injury", "QBInjury", "", False, False)
        ShowComm("UP\Injury", "QBPlayInjured", "", False, False)
        With glGame(glGlobal.RTSGame).Players(glGame(glGlobal.RTSGame).OldPoss).Players(glGame(glGlobal.RTSGame).QB(glGame(glGlobal.RTSGame).OldPoss))
            .QB.PC(1) -= 10
            .QB.PC(2) -= 10
            .QB.PC(3) -= 10
            .QB.PC(4) -= 10
            .QB.PC(5) -= 10
            'is this fair-----------?
            .QB.Intercept -= 2

            .QB.Sack -= 10
            .RB.Rat -= 10
            If .RB.Rat < 1 Then .RB.Rat = 1
            .RB.LGR -= 2
            If .RB.LGR < 0 Then .RB.LGR = 0

        End With

    End Sub

    ''' <summary>
    ''' Injures .Play.Player of the OldPoss team if fCanIBeInjured allows it. Unless sUp is set, any
    ''' play after the second quarter takes the shaken path with 4 + fRand(5, 1); earlier, the path
    ''' depends on fRand(3, 1) = 1. With sUp set, the negative part-game path is always taken.
    ''' </summary>
    Sub WRInjury(Optional ByVal sUp As Boolean = False)
        Dim sTime As Integer
        With glGame(glGlobal.RTSGame)
        If fCanIBeInjured(.Play.Player, .OldPoss) = True Then
            'Internet--------------------------
            IRN("WRInj")

            'Shaken UP
            If ((fRand(3, 1) = 1 Or glGA(glGlobal.RTSGame).Quarter > 2) And sUp = False) Then

                ShowComm("Injury\Injury", "WRShaken", "", False, False)
                'Internet Was going on-----------
                IRN("WRInjLength")
                sTime = 4 + fRand(5, 1)
            Else
                ShowComm("UP\Injury", "InjWR", "", False, False)
                ShowComm("UP\Injury", "InjPartGame", "", False, False)
                'Internet Was going on-----------
                IRN("WRInjLength")
                sTime = -fRand(2, 1)
            End If

            .Players(.OldPoss).Players(.Play.Player).InjNew_Inj = True
            .Players(.OldPoss).Players(.Play.Player).InjTemp = sTime
            SetInjury(3, .Play.Player, .Players(.OldPoss).Players(.Play.Player).UID, sTime, .OldPoss)
            .InjuryTeam = .OldPoss
        End If
        End With
    End Sub

    ''' <summary>
    ''' Same flow as WRInjury, with RB commentary and SetInjury type 2.
    ''' </summary>
    Sub RBInjury(Optional ByVal sUp As Boolean = False)
        Dim sTime As Integer
        With glGame(glGlobal.RTSGame)
        If fCanIBeInjured(.Play.Player, .OldPoss) = True Then
            IRN("RBShaken")
            If ((fRand(3, 1) = 1 Or glGA(glGlobal.RTSGame).Quarter > 2) And sUp = False) Then
                ShowComm("Injury\Injury", "RBShaken", "", False, False)
                'Internet Was going on-----------
                IRN("RBShaken Length")
                sTime = 4 + fRand(5, 1)
            Else
                'Internet Was going on-----------
                IRN("RBInj Length")
                ShowComm("UP\Injury", "InjRB", "", False, False)
                ShowComm("UP\Injury", "InjPartGame", "", False, False)
                sTime = -fRand(2, 1)
            End If
            .Players(.OldPoss).Players(.Play.Player).InjNew_Inj = True
            .Players(.OldPoss).Players(.Play.Player).InjTemp = sTime
            SetInjury(2, .Play.Player, .Players(.OldPoss).Players(.Play.Player).UID, sTime, .OldPoss)
            .InjuryTeam = .OldPoss
        End If
        End With
    End Sub

#End Region

End Module
