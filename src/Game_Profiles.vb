''' <summary>
''' Builds a fresh c_GameProfile for team sT in the current game and fills each field with a grade
''' from 1 to 7. Each grade comes from one raw number, built from player stats, team Ratings and the
''' difference between game and team Weather values, then bucketed against fixed thresholds. Where
''' several players share a role, the raw number is an average over uninjured players in that team's
''' role list, weighted by each player's share of a usage stat. Some scales are inverted, so a low
''' raw value earns 7. The scratch variables SR, SR1, sD, fc and WRTotalC are reused from section to
''' section, so each section depends on resetting or overwriting them before it reads them.
''' </summary>
Module Game_Profiles

    Sub GetProfile(ByVal sT As Integer)
        ' Inside this block, a bare dot means the current game. The nested With blocks below move
        ' the dot to a single player, so game-level values inside them must be written out through
        ' the full glGame(glGlobal.RTSGame) path.
        With glGame(glGlobal.RTSGame)
            ' Replaces any earlier profile for this team, so every grade is recomputed from
            ' scratch on each call.
            .Profile(sT) = New c_GameProfile
            Dim lA As Integer
            Dim cW As Integer
            ' lA stays 0 unless the College option is on. It only shifts the RB thresholds further
            ' down, raising each bound by 3.
            If glUserOpt.College Then
                lA = 3
            End If

            'QB profiling - WR
            Dim SR As Single
            Dim SR1 As Single
            Dim WRTotalC As Single
            Dim QBAtt As Integer
            SR = 0.0F
            ' The role lists are read from index 1 to Count - 1, so entry 0 is never used. Injured
            ' players (InjNew_Inj True) are skipped here and in every later weighting loop.
            For cW = 1 To .Teams(sT).QBNos.Count - 1
                With .Players(sT).Players(.Teams(sT).QBNos(cW))
                    If .InjNew_Inj = False Then
                        QBAtt += .QB.ATTS
                    End If
                End With
            Next
            ' At this point WRTotalC holds receivers' CPG only. Running backs' CPG is added after
            ' the receiver loop, so the RB weights further down divide by the larger combined
            ' total.
            For cW = 1 To .Teams(sT).RecNos.Count - 1
                With .Players(sT).Players(.Teams(sT).RecNos(cW))
                    If .InjNew_Inj = False Then
                        WRTotalC += .Rec.CPG
                    End If
                End With
            Next
            SR1 = 0.0F
            Dim lb As Boolean
            lb = False
            'lb=big play
            For cW = 1 To .Teams(sT).RecNos.Count - 1
                With .Players(sT).Players(.Teams(sT).RecNos(cW))
                    If .InjNew_Inj = False Then
                        ' Each receiver adds PCRS plus a third of PCRL, scaled by its share of
                        ' CPG. For example, CPG 4 of a total 8 with PCRS 2 and PCRL 3 adds 2*0.5 +
                        ' 1*0.5 = 1.5.
                        SR1 = SR1 + .Rec.PCRS * .Rec.CPG / WRTotalC
                        SR1 = SR1 + .Rec.PCRL / 3 * .Rec.CPG / WRTotalC
                        ' SR collects only the receivers' CPG-weighted PCRL. It is kept for the
                        ' QBL calculation below.
                        SR = SR + .Rec.PCRL * .Rec.CPG / WRTotalC
                        ' Any uninjured receiver or running back with Yds(1) equal to 5 turns on
                        ' the QBL lookup.
                        If .Rec.Yds(1) = 5 Then
                            lb = True
                        End If
                    End If
                End With
            Next
            For cW = 1 To .Teams(sT).RBNos.Count - 1
                With .Players(sT).Players(.Teams(sT).RBNos(cW))
                    If .InjNew_Inj = False Then
                        WRTotalC += .Rec.CPG
                    End If
                End With
            Next
            For cW = 1 To .Teams(sT).RBNos.Count - 1
                With .Players(sT).Players(.Teams(sT).RBNos(cW))
                    If .InjNew_Inj = False Then
                        ' Running backs add to SR1 the same way but not to SR, so QBL ignores
                        ' their PCRL.
                        SR1 = SR1 + .Rec.PCRS * .Rec.CPG / WRTotalC
                        SR1 = SR1 + .Rec.PCRL / 3 * .Rec.CPG / WRTotalC
                        If .Rec.Yds(1) = 5 Then
                            lb = True
                        End If
                    End If
                End With
            Next
            ' The sum is scaled by 10 before bucketing. The first two bounds are inclusive and the
            ' rest strict, so 0.35 becomes 3.5 and gives WR 2.
            SR1 = SR1 * 10
            If SR1 <= 1 Then
                .Profile(sT).WR = 1
            ElseIf SR1 <= 6 Then
                .Profile(sT).WR = 2
            ElseIf SR1 < 15 Then
                .Profile(sT).WR = 3
            ElseIf SR1 < 27 Then
                .Profile(sT).WR = 4
            ElseIf SR1 < 39 Then
                .Profile(sT).WR = 5
            ElseIf SR1 < 51 Then
                .Profile(sT).WR = 6
            Else
                .Profile(sT).WR = 7
            End If
            'QB profiling - QB
            Dim id As Single
            Dim RP As Single
            Dim sD As Single
            Dim [OF] As Single
            ' Works on the player at index .QB(sT). Its numbers are shifted by the game's Weather
            ' entries minus the team's matching entries, so only the difference from the team's
            ' own baseline counts.
            With .Players(sT).Players(.QB(sT))
                'change actuals
                id = .QB.PC(3) + glGame(glGlobal.RTSGame).Weather(2, 0) + glGame(glGlobal.RTSGame).Weather(3, 0) - glGame(glGlobal.RTSGame).Teams(sT).Weather(2) - glGame(glGlobal.RTSGame).Teams(sT).Weather(3)
                [OF] = .QB.PC(1) + glGame(glGlobal.RTSGame).Weather(2, 0) + glGame(glGlobal.RTSGame).Weather(4, 0) - glGame(glGlobal.RTSGame).Teams(sT).Weather(2) - glGame(glGlobal.RTSGame).Teams(sT).Weather(4)
                ' Weather(5) enters with the opposite sign to the entries used for id and [OF].
                RP = .QB.Intercept - glGame(glGlobal.RTSGame).Weather(5, 0) + glGame(glGlobal.RTSGame).Teams(sT).Weather(5)
                ' Example: HUR 50 and Sack 90 give (10 - 5) * 10 = 50, which falls under 57 and
                ' gives QBS 5.
                sD = (10 - .QB.HUR / 10) * (100 - .QB.Sack)
                ' SR1 is reused for this raw value. With HUR 50, SCR 2 and this player's RB.RPG 1,
                ' it is 5 * 2 * 2 / 5 = 4, which fails < 4, passes < 7 and gives QBM 3.
                SR1 = (10 - .QB.HUR / 10) * .QB.SCR * (1 + .RB.RPG) / 5
            End With

            'raw: < 46=1, <49=2, <52=3, <55=4, <58=5, <61=6, 61+=7
            'int: <96=1, <97=2, <98=3, <99=4, <100=5, <101=6,101+=7
            'mobile: <3=1, <4=2, <7=3, <14=4, <28=5, <53=6, 53+=7
            Select Case id
                ' Each Select takes the first Case that matches, so every bound is an upper limit
                ' that excludes itself.
                Case Is < 46
                    .Profile(sT).QB = 1
                Case Is < 49
                    .Profile(sT).QB = 2
                Case Is < 52
                    .Profile(sT).QB = 3
                Case Is < 55
                    .Profile(sT).QB = 4
                Case Is < 58
                    .Profile(sT).QB = 5
                Case Is < 61
                    .Profile(sT).QB = 6
                Case Else
                    .Profile(sT).QB = 7
            End Select
            Select Case RP
                Case Is < 96
                    .Profile(sT).QBI = 1
                Case Is < 97
                    .Profile(sT).QBI = 2
                Case Is < 98
                    .Profile(sT).QBI = 3
                Case Is < 99
                    .Profile(sT).QBI = 4
                Case Is < 100
                    .Profile(sT).QBI = 5
                Case Is < 101
                    .Profile(sT).QBI = 6
                Case Else
                    .Profile(sT).QBI = 7
            End Select
            Select Case SR1
                Case Is < 3
                    .Profile(sT).QBM = 1
                Case Is < 4
                    .Profile(sT).QBM = 2
                Case Is < 7
                    .Profile(sT).QBM = 3
                Case Is < 14
                    .Profile(sT).QBM = 4
                Case Is < 28
                    .Profile(sT).QBM = 5
                Case Is < 53
                    .Profile(sT).QBM = 6
                Case Else
                    .Profile(sT).QBM = 7
            End Select
            ' This scale is inverted: a smaller sD gives a higher QBS.
            Select Case sD
                Case Is < 32
                    .Profile(sT).QBS = 7
                Case Is < 44
                    .Profile(sT).QBS = 6
                Case Is < 57
                    .Profile(sT).QBS = 5
                Case Is < 76
                    .Profile(sT).QBS = 4
                Case Is < 92
                    .Profile(sT).QBS = 3
                Case Is < 108
                    .Profile(sT).QBS = 2
                Case Else
                    .Profile(sT).QBS = 1
            End Select
            ' QBL defaults to 1 and only changes when lb was set above.
            .Profile(sT).QBL = 1
            If lb Then
                Dim lc As Single
                ' Adds the receivers' weighted PCRL to [OF]. For example, 12 + 3 = 15 gives QBL 3.
                lc = [OF]
                lc += SR
                Select Case lc
                    Case Is < 10
                        .Profile(sT).QBL = 1
                    Case Is < 14
                        .Profile(sT).QBL = 2
                    Case Is < 18
                        .Profile(sT).QBL = 3
                    Case Is < 22
                        .Profile(sT).QBL = 4
                    Case Is < 26
                        .Profile(sT).QBL = 5
                    Case Is < 30
                        .Profile(sT).QBL = 6
                    Case Else
                        .Profile(sT).QBL = 7
                End Select
            End If
            'RB profiling yr fg pt
            'RB yr
            Dim lD As Single
            Dim fc As Single
            ' WRTotalC now totals RPG over uninjured running backs.
            WRTotalC = 0.0F
            For cW = 1 To .Teams(sT).RBNos.Count - 1
                With .Players(sT).Players(.Teams(sT).RBNos(cW))
                    If .InjNew_Inj = False Then
                        WRTotalC += .RB.RPG
                    End If
                End With
            Next
            SR1 = 0.0F
            ' With no carries, SR1 stays 0, which always falls in the first bucket and gives RB 1.
            If WRTotalC > 0 Then
                fc = .Weather(1, 0) - .Teams(sT).Weather(1)
                For cW = 1 To .Teams(sT).RBNos.Count - 1
                    With .Players(sT).Players(.Teams(sT).RBNos(cW))
                        If .InjNew_Inj = False Then
                            ' Each back's run value, made up of fGetRun's result plus the weather
                            ' difference, twice RatA and LGR, is weighted by its RPG share. For
                            ' example, backs with RPG 15 and 5 and values 16 and 12 give 15.0,
                            ' which is RB 4 normally but RB 2 with College on, because the bounds
                            ' become 15, 16, 18 and so on.
                            SR1 = SR1 + (fGetRun(.RB.BaseRat, .Team) + fc + .RB.RatA * 2 + .RB.LGR) * .RB.RPG / WRTotalC
                        End If
                    End With
                Next
            End If
            'RB profiling
            'yr: <12=1, <13=2, <15=3, <17=4, <19=5, <21=6, 21+=7
            Select Case SR1
                Case Is < 12 + lA
                    .Profile(sT).RB = 1
                Case Is < 13 + lA
                    .Profile(sT).RB = 2
                Case Is < 15 + lA
                    .Profile(sT).RB = 3
                Case Is < 17 + lA
                    .Profile(sT).RB = 4
                Case Is < 19 + lA
                    .Profile(sT).RB = 5
                Case Is < 21 + lA
                    .Profile(sT).RB = 6
                Case Else
                    .Profile(sT).RB = 7
            End Select
            'fg profiling
            'fg% < 35=1, <49=2, <61=3, <74=4, <82=5, <88=6, 88+  =7
            With .Players(sT).Players(.Kick(sT))
                ' Uses the player at index .Kick(sT). Game Weather is read at columns 1 and 3
                ' here, not column 0 as in the QB section.
                SR1 = .K.R30 + (glGame(glGlobal.RTSGame).Weather(9, 1) + glGame(glGlobal.RTSGame).Weather(9, 3) - glGame(glGlobal.RTSGame).Teams(sT).Weather(9))
                ' SR now holds LNG, which is graded on its own into FGL.
                SR = .K.LNG
            End With
            Select Case SR1
                Case Is < 35
                    .Profile(sT).fg = 1
                Case Is < 49
                    .Profile(sT).fg = 2
                Case Is < 61
                    .Profile(sT).fg = 3
                Case Is < 74
                    .Profile(sT).fg = 4
                Case Is < 82
                    .Profile(sT).fg = 5
                Case Is < 88
                    .Profile(sT).fg = 6
                Case Else
                    .Profile(sT).fg = 7
            End Select

            Select Case SR
                Case Is < 33
                    .Profile(sT).FGL = 1
                Case Is < 44
                    .Profile(sT).FGL = 2
                Case Is < 47
                    .Profile(sT).FGL = 3
                Case Is < 51
                    .Profile(sT).FGL = 4
                Case Is < 53
                    .Profile(sT).FGL = 5
                Case Is < 55
                    .Profile(sT).FGL = 6
                Case Else
                    .Profile(sT).FGL = 7
            End Select
            'pt profiling
            'pt%: <3=1, <4=2, <6=3, <8=4, <9=5, <11=6, 11+  =7
            Dim aP As Integer
            aP = 0
            SR1 = 0.0F
            With .Players(sT).Players(.Punt(sT))
                ' Uses the player at index .Punt(sT), with the same weather pattern as the kicker
                ' but on row 8.
                SR1 = .P.Rating + (glGame(glGlobal.RTSGame).Weather(8, 1) + glGame(glGlobal.RTSGame).Weather(8, 3) - glGame(glGlobal.RTSGame).Teams(sT).Weather(8))
            End With
            Select Case SR1
                Case Is < 3
                    .Profile(sT).Punt = 1
                Case Is < 4
                    .Profile(sT).Punt = 2
                Case Is < 6
                    .Profile(sT).Punt = 3
                Case Is < 8
                    .Profile(sT).Punt = 4
                Case Is < 9
                    .Profile(sT).Punt = 5
                Case Is < 11
                    .Profile(sT).Punt = 6
                Case Else
                    .Profile(sT).Punt = 7
            End Select
            'defensive stats profiles
            'of fumbl pocket: < 14 =7, <17 =6, <22 =5, <28 =4, <34 =3,<41 =2, 41+ =1
            Select Case fRoundMe0(.Teams(sT).Ratings.RunDef)
                ' Inverted scale on the value returned by fRoundMe0: the lower the RunDef, the
                ' higher the RD. A result of 0 passes < 1 and gives 4.
                Case Is < -3
                    .Profile(sT).RD = 7
                Case Is < -2
                    .Profile(sT).RD = 6
                Case Is < -1
                    .Profile(sT).RD = 5
                Case Is < 1
                    .Profile(sT).RD = 4
                Case Is < 3
                    .Profile(sT).RD = 3
                Case Is < 4
                    .Profile(sT).RD = 2
                Case Else
                    .Profile(sT).RD = 1
            End Select
            ' PD is also inverted, with wider bounds than RD.
            SR1 = .Teams(sT).Ratings.PC
            Select Case SR1
                Case Is < -6
                    .Profile(sT).PD = 7
                Case Is < -3
                    .Profile(sT).PD = 6
                Case Is < -1
                    .Profile(sT).PD = 5
                Case Is < 2
                    .Profile(sT).PD = 4
                Case Is < 4
                    .Profile(sT).PD = 3
                Case Is < 6
                    .Profile(sT).PD = 2
                Case Else
                    .Profile(sT).PD = 1
            End Select
            ' sD is reused for an 80/20 blend of MLPD and LPD. Yds then adds or subtracts 4 or 1
            ' only when its trimmed text exactly matches one of the four strings; any other text
            ' leaves sD as it is.
            sD = .Teams(sT).Ratings.MLPD * 0.8 + .Teams(sT).Ratings.LPD * 0.2
            Select Case Trim(.Teams(sT).Ratings.Yds)
                Case "4+5+"
                    sD += 4
                Case "4-5-"
                    sD -= 4
                Case "5+"
                    sD += 1
                Case "5-"
                    sD -= 1
            End Select
            ' For example, MLPD 1 and LPD 2 blend to 1.2, and a Yds of "5-" lowers that to 0.2,
            ' which gives LPD 3.
            Select Case sD
                Case Is < -2.4F
                    .Profile(sT).LPD = 7
                Case Is < -1
                    .Profile(sT).LPD = 6
                ' Only exactly -1 gets grade 5. Values between -1 and 0.2, such as -0.5, fall
                ' through to grade 4.
                Case Is = -1
                    .Profile(sT).LPD = 5
                Case Is < 0.2F
                    .Profile(sT).LPD = 4
                Case Is < 2.4F
                    .Profile(sT).LPD = 3
                Case Is < 2.6F
                    .Profile(sT).LPD = 2
                Case Else
                    .Profile(sT).LPD = 1
            End Select
            Select Case fRoundMe0(.Teams(sT).Ratings.Intercept)
                ' The rounded Intercept is not inverted. Each value from -2 to 2 has its own
                ' grade; anything below -2 gives 1, and anything not matched gives 7.
                Case Is < -2
                    .Profile(sT).id = 1
                Case Is = -2
                    .Profile(sT).id = 2
                Case Is = -1
                    .Profile(sT).id = 3
                Case Is = 0
                    .Profile(sT).id = 4
                Case Is = 1
                    .Profile(sT).id = 5
                Case Is = 2
                    .Profile(sT).id = 6
                Case Else
                    .Profile(sT).id = 7
            End Select
            SR1 = .Teams(sT).Ratings.Sack
            Select Case SR1
                ' The Sack rating runs upward, so a higher value gives a higher sD grade.
                Case Is < -13
                    .Profile(sT).sD = 1
                Case Is < -8
                    .Profile(sT).sD = 2
                Case Is < -3
                    .Profile(sT).sD = 3
                Case Is < 3
                    .Profile(sT).sD = 4
                Case Is < 9
                    .Profile(sT).sD = 5
                Case Is < 16
                    .Profile(sT).sD = 6
                Case Else
                    .Profile(sT).sD = 7
            End Select
            fc = .Weather(6, 0) - .Teams(sT).Weather(6)
            ' Inverted scale. For example, OffFumb 50 and OffFumbL 40 give 0.5 * 40 = 20, which
            ' gives OFumble 5.
            SR1 = .Teams(sT).Ratings.OffFumb / 100 * .Teams(sT).Ratings.OffFumbL
            Select Case SR1
                Case Is < 14
                    .Profile(sT).OFumble = 7
                Case Is < 17
                    .Profile(sT).OFumble = 6
                Case Is < 22
                    .Profile(sT).OFumble = 5
                Case Is < 28
                    .Profile(sT).OFumble = 4
                Case Is < 34
                    .Profile(sT).OFumble = 3
                Case Is < 41
                    .Profile(sT).OFumble = 2
                Case Else
                    .Profile(sT).OFumble = 1
            End Select

            ' DefFumb runs upward, unlike the offensive fumble grade.
            SR1 = .Teams(sT).Ratings.DefFumb
            Select Case SR1
                Case Is < -16
                    .Profile(sT).DFumble = 1
                Case Is < -10
                    .Profile(sT).DFumble = 2
                Case Is < -4
                    .Profile(sT).DFumble = 3
                Case Is < 4
                    .Profile(sT).DFumble = 4
                Case Is < 11
                    .Profile(sT).DFumble = 5
                Case Is < 19
                    .Profile(sT).DFumble = 6
                Case Else
                    .Profile(sT).DFumble = 7
            End Select

            SR1 = .Teams(sT).Ratings.DefFumbL
            ' Same layout as DFumble, but with slightly different middle bounds: -3, 5 and 17
            ' instead of -4, 4 and 19.
            Select Case SR1
                Case Is < -16
                    .Profile(sT).DFumbleL = 1
                Case Is < -10
                    .Profile(sT).DFumbleL = 2
                Case Is < -3
                    .Profile(sT).DFumbleL = 3
                Case Is < 5
                    .Profile(sT).DFumbleL = 4
                Case Is < 11
                    .Profile(sT).DFumbleL = 5
                Case Is < 17
                    .Profile(sT).DFumbleL = 6
                Case Else
                    .Profile(sT).DFumbleL = 7
            End Select

            'kr rating raw
            'kr att raw
            'kr td raw
            WRTotalC = 0.0F
            ' WRTotalC is reset and now totals kick-return attempts.
            For cW = 1 To .Teams(sT).KRNos.Count - 1
                With .Players(sT).Players(.Teams(sT).KRNos(cW))
                    If .InjNew_Inj = False Then
                        WRTotalC += .KR.KR_Att
                    End If
                End With
            Next
            SR1 = 0.0F
            SR = 0.0F
            For cW = 1 To .Teams(sT).KRNos.Count - 1
                With .Players(sT).Players(.Teams(sT).KRNos(cW))
                    ' The WRTotalC > 0 test keeps the division from running when there are no
                    ' attempts. In that case SR1 and SR stay 0, and KR and KRT both come out 1.
                    If .InjNew_Inj = False AndAlso WRTotalC > 0 Then
                        ' Rating and TD are weighted by attempt share. For example, returners with
                        ' 30 and 10 attempts and Rat 8 and 12 give 6 + 3 = 9, which is KR 5.
                        SR1 = SR1 + (.KR.Rat * .KR.KR_Att) / WRTotalC
                        SR = SR + (.KR.TD * .KR.KR_Att) / WRTotalC
                    End If
                End With
            Next

            'KR profiling
            'yr: <5=1, <6=2, <7=3, <9=4, <10=5, <12=6, 12=7
            Select Case SR1
                Case Is < 5
                    .Profile(sT).KR = 1
                Case Is < 6
                    .Profile(sT).KR = 2
                Case Is < 7
                    .Profile(sT).KR = 3
                Case Is < 9
                    .Profile(sT).KR = 4
                Case Is < 10
                    .Profile(sT).KR = 5
                Case Is < 12
                    .Profile(sT).KR = 6
                Case Else
                    .Profile(sT).KR = 7
            End Select
            ' Uses descending > tests, so any positive weighted TD value earns at least 2 and only
            ' 0 or below gives 1.
            Select Case SR
                Case Is > 7
                    .Profile(sT).KRT = 7
                Case Is > 4
                    .Profile(sT).KRT = 6
                Case Is > 3
                    .Profile(sT).KRT = 5
                Case Is > 2
                    .Profile(sT).KRT = 4
                Case Is > 1
                    .Profile(sT).KRT = 3
                Case Is > 0
                    .Profile(sT).KRT = 2
                Case Else
                    .Profile(sT).KRT = 1
            End Select
            'pr rating raw
            'pr att raw
            'pr td raw
            WRTotalC = 0.0F
            ' Punt returns repeat the kick-return weighting, using PR_Att as the weight.
            For cW = 1 To .Teams(sT).PRNos.Count - 1
                With .Players(sT).Players(.Teams(sT).PRNos(cW))
                    If .InjNew_Inj = False Then
                        WRTotalC += .PR.PR_Att
                    End If
                End With
            Next
            SR1 = 0.0F
            SR = 0.0F
            For cW = 1 To .Teams(sT).PRNos.Count - 1
                With .Players(sT).Players(.Teams(sT).PRNos(cW))
                    If .InjNew_Inj = False AndAlso WRTotalC > 0 Then
                        SR1 = SR1 + (.PR.Rat * .PR.PR_Att) / WRTotalC
                        SR = SR + (.PR.TD * .PR.PR_Att) / WRTotalC
                    End If
                End With
            Next

            'PR profiling
            Select Case SR1
                ' Unlike KR, these bounds are inclusive, so an SR1 of exactly 3 gives PR 3.
                Case Is <= 1
                    .Profile(sT).PR = 1
                Case Is <= 2
                    .Profile(sT).PR = 2
                Case Is <= 3
                    .Profile(sT).PR = 3
                Case Is <= 6
                    .Profile(sT).PR = 4
                Case Is <= 7
                    .Profile(sT).PR = 5
                Case Is <= 8
                    .Profile(sT).PR = 6
                Case Else
                    .Profile(sT).PR = 7
            End Select
            Select Case SR
                Case Is > 7
                    .Profile(sT).PRT = 7
                Case Is > 4
                    .Profile(sT).PRT = 6
                Case Is > 3
                    .Profile(sT).PRT = 5
                Case Is > 2
                    .Profile(sT).PRT = 4
                Case Is > 1
                    .Profile(sT).PRT = 3
                Case Is > 0
                    .Profile(sT).PRT = 2
                Case Else
                    .Profile(sT).PRT = 1
            End Select
            ' Inverted: below -3 gives 7, -3 up to but not including -1 gives 6, then one grade
            ' for each of -1, 0, 1 and 2, and values of 3 or more reach the Else and give 1.
            If .Teams(sT).Ratings.Pen < -3 Then
                .Profile(sT).Pen = 7
            ElseIf .Teams(sT).Ratings.Pen < -1 Then
                .Profile(sT).Pen = 6
            ElseIf .Teams(sT).Ratings.Pen = -1 Then
                .Profile(sT).Pen = 5
            ElseIf .Teams(sT).Ratings.Pen = 0 Then
                .Profile(sT).Pen = 4
            ElseIf .Teams(sT).Ratings.Pen = 1 Then
                .Profile(sT).Pen = 3
            ElseIf .Teams(sT).Ratings.Pen = 2 Then
                .Profile(sT).Pen = 2
            Else
                .Profile(sT).Pen = 1
            End If
            SR1 = .Teams(sT).Ratings.CGF
            ' CG uses inclusive bounds and runs upward. For example, 0.5 fails <= 0, passes <= 1
            ' and gives CG 4.
            If SR1 <= -3 Then
                .Profile(sT).CG = 1
            ElseIf SR1 <= -1 Then
                .Profile(sT).CG = 2
            ElseIf SR1 <= 0 Then
                .Profile(sT).CG = 3
            ElseIf SR1 <= 1 Then
                .Profile(sT).CG = 4
            ElseIf SR1 <= 2 Then
                .Profile(sT).CG = 5
            ElseIf SR1 <= 3 Then
                .Profile(sT).CG = 6
            Else
                .Profile(sT).CG = 7
            End If
        End With
    End Sub


End Module
