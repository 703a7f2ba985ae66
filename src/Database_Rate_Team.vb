''' <summary>
''' Turns one team's raw offensive (StatsO) and defensive (StatsD) stat arrays in glTeamDB into
''' rating fields, mostly by measuring a ratio against the matching league average in Avg_Stats and
''' dividing the gap by a fixed step. RateTeam writes every result straight into the team record.
''' SetTeamFumble then reads the OffFumb value that RateTeam stores and weights each of the current
''' team's players by it, so RateTeam must run first for FumbleAdj to be current. College mode in
''' glUserOpt and the team's Year switch several formulas.
''' </summary>
Module Database_Rate_Team
    Public Sub RateTeam(ByVal iT As Integer)
        With glTeamDB(iT)
            Dim PassRatio As Single
            Dim OffPassAtt As Integer
            Dim OffRushes As Integer
            Dim DefRushes As Integer
            Dim DefTDPts As Integer
            Dim DefPlays As Integer
            Dim DefTDs As Integer
            Dim RushYPC As Single
            Dim RunDfDiff As Single
            Dim PsRushPC As Single
            Dim DefPassYPA As Single
            Dim OffSacked As Integer
            Dim OffRushAtt As Integer
            Dim OffRushYds As Integer
            Dim OffSackedPlays As Integer
            Dim DefPassYPC As Single
            Dim Sacked As Single
            Dim AdjSackYds As Single
            Dim FourDnRat As Single
            Dim StacksO As Single
            Dim StacksD As Single
            Dim DefSack As Integer
            Dim EstTDs As Single
            Dim TDRatio As Single
            Dim LE As Single = 0
            Dim LgStats(4) As Single
            Dim OffTDs As Single
            Dim OffTDPts As Single
            Dim PassPct As Single
            Dim OffPlays As Single
            Dim FumbLostD As Single

            'Update CGF
            Dim OffTmRate As Single
            Dim DefTmRate As Single
            Dim Ratio1 As Single
            ' Pythagorean-style expected share: with both ratings equal, Ratio1 is 0.5, and over
            ' 10 games that is 5. So if StatsO(37) plus half of StatsO(39) is 7, CGF becomes 2. If
            ' the guard fails, CGF stays 0.
            OffTmRate = Math.Pow(.StatsO(01), 2.8) 'Offensive Rating
            DefTmRate = Math.Pow(.StatsD(01), 2.8) 'Defensive Rating
            If OffTmRate + DefTmRate > 0 And .StatsO(60) > 0 Then
                Ratio1 = OffTmRate / (OffTmRate + DefTmRate)
                Ratio1 = Ratio1 * .StatsO(60)       'Scale to Games Played
                LE = (.StatsO(37) + (.StatsO(39) / 2)) - Ratio1
                RoundMe(LE, 1)
            End If
            .CGF = LE


            OffPassAtt = .StatsO(10)

            OffTDs = .StatsO(12)
            OffTDPts = .StatsO(13)
            ' A missing touchdown count is rebuilt from points at 8 per score before 1980 and 7
            ' after, so 56 points in 1985 gives 8. Failing that, it falls back to 10% of
            ' StatsO(08).
            If OffTDs = 0 And OffTDPts > 0 Then
                If .Year < 1980 Then
                    OffTDs = OffTDPts / 8
                Else
                    OffTDs = OffTDPts / 7
                End If
            End If
            If OffTDs = 0 Then
                TDRatio = 0.1
                EstTDs = Val(.StatsO(08)) * TDRatio
                ' Int truncates here. On the defensive side the Single is assigned straight to an
                ' Integer, which rounds instead.
                OffTDs = Int(EstTDs)
            End If
            If OffTDPts = 0 Then
                If .Year < 1980 Then
                    OffTDPts = OffTDs * 8
                Else
                    OffTDPts = OffTDs * 7
                End If
            End If

            OffRushes = .StatsO(16)
            PassPct = (.StatsO(10) - OffTDPts) / (.StatsO(10) - OffTDPts + .StatsO(16) + OffTDPts)
            OffPlays = .StatsO(08)
            RoundMe(PassPct, 3)
            PassPct = PassPct * 100

            ' In college mode the subtracted and re-added points cancel, so the ratio is (attempts
            ' − points) / (attempts + rushes). A non-positive denominator leaves PassRatio at 0,
            ' which lands in Type 5.
            If glUserOpt.College Then
                If OffPassAtt - OffTDPts + OffRushes + OffTDPts > 0 Then
                    PassRatio = (OffPassAtt - OffTDPts) / (OffPassAtt - OffTDPts + OffRushes + OffTDPts)
                End If
            Else
                If OffPassAtt - OffTDPts + OffRushes > 0 Then
                    PassRatio = (OffPassAtt - OffTDPts) / (OffPassAtt - OffTDPts + OffRushes)
                End If
            End If
            RoundMe(PassRatio, 3)

            ' Pass share maps to a style bucket. For example, 0.55 falls under 0.6 and gives Type
            ' 3, and 0.7 or more gives 1.
            Select Case PassRatio
                Case Is < 0.4 : .Type = 5
                Case Is < 0.5 : .Type = 4
                Case Is < 0.6 : .Type = 3
                Case Is < 0.7 : .Type = 2
                Case Else : .Type = 1
            End Select

            DefRushes = .StatsD(16)
            DefPlays = .StatsD(15)
            DefTDs = .StatsD(12)
            DefTDPts = .StatsD(13)
            If DefTDs = 0 And DefTDPts > 0 Then
                If .Year < 1980 Then
                    DefTDs = DefTDPts / 8
                Else
                    DefTDs = DefTDPts / 7
                End If
            End If
            If DefTDs = 0 Then
                TDRatio = 0.1
                EstTDs = Val(.StatsD(08)) * TDRatio
                DefTDs = EstTDs
            End If
            If DefTDPts = 0 Then
                If .Year < 1980 Then
                    DefTDPts = DefTDs * 8
                Else
                    DefTDPts = DefTDs * 7
                End If
            End If

            ' Run share of defensive plays. Each 0.2 above the league share in Avg_Stats(0) is one
            ' RunDef step, so 0.45 against 0.41 gives 0.2.
            If glUserOpt.College Then
                StacksO = (DefRushes + DefTDPts) / (DefPlays - DefTDs)
            Else
                StacksO = DefRushes / DefPlays
            End If

            RoundMe(StacksO, 2)

            StacksD = (StacksO - .Avg_Stats(0)) / 0.2
            RoundMe(StacksD, 1)

            .RunDef = StacksD

            ' For 1987 college teams only, DefRun is also set. A RunDef of 2 gives 60 − 10 = 50.
            If glUserOpt.College And .Year = 1987 Then
                Dim iAT As Integer
                iAT = 60 - (.RunDef * 5)
                .DefRun = iAT
            End If

            OffPassAtt = .StatsD(10)
            OffSacked = .StatsD(08)
            OffRushAtt = .StatsD(09)

            ' RushYPC is the ratio StatsD(09)/StatsD(08), and RunDfDiff counts each 0.01 it sits
            ' above Avg_Stats(1) as one point. DefPassYPA is StatsD(10)/StatsD(09) minus
            ' Avg_Stats(2).
            RushYPC = (OffRushAtt / OffSacked)
            RoundMe(RushYPC, 3)

            PsRushPC = OffPassAtt / OffRushAtt
            RoundMe(PsRushPC, 2)
            DefPassYPA = PsRushPC - .Avg_Stats(2)
            RunDfDiff = ((RushYPC - .Avg_Stats(1)) / 0.01)
            RoundMe(RunDfDiff, 1)

            ' Buckets the size of the gap in one-unit bands starting at 0.75, capped at 6, with
            ' the sign restored afterwards. A gap of −2.0 gives −2, which is added to RunDfDiff to
            ' form PC.
            Select Case Math.Abs(DefPassYPA)
                Case Is <= 0.75 : DefSack = 0
                Case Is <= 1.75 : DefSack = 1
                Case Is <= 2.75 : DefSack = 2
                Case Is <= 3.75 : DefSack = 3
                Case Is <= 4.75 : DefSack = 4
                Case Is <= 5.75 : DefSack = 5
                Case Else : DefSack = 6
            End Select
            If DefPassYPA < 0 Then
                DefSack = -DefSack
            End If

            .PC = RunDfDiff + DefSack

            ' Same gap in half-unit bands up to 13. A gap of 1.5 gives 3, and −1.5 gives −3. MLPD
            ' and Yds are then looked up from this value.
            Select Case Math.Abs(DefPassYPA)
                Case Is <= 0.25 : .LPD = 0
                Case Is <= 0.75 : .LPD = 1
                Case Is <= 1.25 : .LPD = 2
                Case Is <= 1.75 : .LPD = 3
                Case Is <= 2.25 : .LPD = 4
                Case Is <= 2.75 : .LPD = 5
                Case Is <= 3.25 : .LPD = 6
                Case Is <= 3.75 : .LPD = 7
                Case Is <= 4.25 : .LPD = 8
                Case Is <= 4.75 : .LPD = 9
                Case Is <= 5.25 : .LPD = 10
                Case Is <= 5.75 : .LPD = 11
                Case Is <= 6.25 : .LPD = 12
                Case Else : .LPD = 13
            End Select
            If DefPassYPA < 0 Then
                .LPD = -.LPD
            End If

            .MLPD = fGetMLPD(.LPD)

            .Yds = fGetYDS(.LPD)


            Dim OffRushYpc As Single

            ' Intercept is the gap between StatsD(14)/StatsD(08) and Avg_Stats(3), counted in 0.01
            ' steps. It is then shifted against the sign of DefPassYPA by Int(1 + |gap|)/5, so a
            ' gap of 1.3 subtracts 0.4.
            OffRushYds = .StatsD(14)
            OffRushYpc = OffRushYds / OffSacked
            RoundMe(OffRushYpc, 3)

            PsRushPC = (OffRushYpc - .Avg_Stats(3)) / 0.01
            RoundMe(PsRushPC, 3)

            If DefPassYPA < 0 Then
                DefPassYPC = Int(1 + -DefPassYPA) / 5
            Else
                DefPassYPC = -Int(1 + DefPassYPA) / 5
            End If

            StacksD = PsRushPC + DefPassYPC
            RoundMe(StacksD, 1)

            .Intercept = StacksD


            ' Percentage of DefTDs over DefTDs plus StatsD(08). Each point away from Avg_Stats(4)
            ' is worth 5 after adding 0.1 and truncating: 8.0 against 7.0 gives Int(5.5) = 5, and
            ' pro teams then add 2 to reach 7.
            Sacked = DefTDs / (DefTDs + OffSacked) * 100
            RoundMe(Sacked, 2)

            AdjSackYds = Math.Abs(Sacked - .Avg_Stats(4))

            If Sacked - .Avg_Stats(4) > 0 Then
                .Sack = Int((AdjSackYds + 0.1) * 5)
            Else
                .Sack = -Int((AdjSackYds + 0.1) * 5)
            End If

            If glUserOpt.College = False Then
                .Sack = .Sack + 2
            End If

            FourDnRat = 0
            If .StatsO(60) > 0 Then FourDnRat = .StatsO(20) / .StatsO(60)
            RoundMe(FourDnRat, 2)

            StacksD = CSng(FourDnRat / 2 * 50 + 0.001)

            ' OffFumb divides StatsO(20)×100 by a weighted sum of several StatsO entries. When
            ' StatsO(22)+StatsO(25) is zero, four per game played stands in for them. College adds
            ' a flat 2 to the sum, and 1 is taken off when StatsO(17)+StatsO(11) is zero.
            StacksD = 0.048 * (.StatsO(09) - .StatsO(11))
            StacksD = StacksD + 0.3 * .StatsO(12)
            StacksD = StacksD + 0.048 * (.StatsO(15) - .StatsO(17))

            If glUserOpt.College Then
                StacksD = StacksD + 0.004 * (.StatsO(08) + .StatsO(15)) + 2
            Else
                StacksD = StacksD + 0.004 * (.StatsO(08) + .StatsO(15) + .StatsO(12))
            End If

            If .StatsO(22) + .StatsO(25) = 0 Then
                StacksD = StacksD + (0.078 * (.StatsO(60) * 4))
            Else
                StacksD = StacksD + (0.078 * (.StatsO(22) + .StatsO(25)))
            End If

            If .StatsO(17) + .StatsO(11) = 0 Then
                StacksD = StacksD - 1
            End If

            StacksD = .StatsO(20) * 100 / StacksD

            RoundMe(StacksD, 0)

            .OffFumb = StacksD


            ' OffFumbL is the share of StatsO(20) that StatsO(21) represents, as a whole
            ' percentage.
            If .StatsO(20) > 0 Then StacksD = (.StatsO(21) / .StatsO(20)) * 100
            RoundMe(StacksD, 0)

            .OffFumbL = StacksD


            ' Scaled so that matching the league per-game rate Avg_Stats(6) over the season gives
            ' 0. Twice that rate gives +50, and none gives −50.
            FumbLostD = 0
            FumbLostD = .StatsD(20)

            RoundMe(FumbLostD, 2)
            StacksD = 0
            If .Avg_Stats(6) * .StatsO(60) > 0 Then
                StacksD = (FumbLostD * 50) / (.Avg_Stats(6) * .StatsO(60)) - 50
            End If


            RoundMe(StacksD, 0)
            .DefFumb = StacksD

            StacksD = 0
            ' Only when StatsD(20) exceeds Avg_Stats(7) is DefFumbL the gap between
            ' StatsD(21)/StatsD(20) and Avg_Stats(7), times 100. Otherwise it is 0.
            If .StatsD(20) - .Avg_Stats(7) > 0 Then
                StacksD = (.StatsD(21) / .StatsD(20) - .Avg_Stats(7)) * 100
            End If


            RoundMe(StacksD, 0)
            .DefFumbL = StacksD


            ' Per-game StatsO(18) against Avg_Stats(8) in steps of 0.75, so 6.0 against 5.25 gives
            ' Pen = 1.
            RushYPC = 0
            If .StatsO(60) > 0 Then RushYPC = .StatsO(18) / .StatsO(60)
            RoundMe(RushYPC, 2)
            StacksD = (RushYPC - .Avg_Stats(8)) / 0.75

            'Yards Penalized
            RoundMe(StacksD, 0)


            .Pen = StacksD


            ' KOR and PR count tenths away from the league average, rounding the magnitude so both
            ' signs behave alike. An average of 22.4 against 21.0 gives 14. Both stay 0 when the
            ' count or the league average is missing.
            .KOR = 0

            If .StatsD(25) And (.Avg_Stats(10) > 0) Then
                StacksD = .StatsD(26) / .StatsD(25)

                RoundMe(StacksD, 1)

                StacksD = StacksD - .Avg_Stats(10)
                If StacksD > 0 Then
                    StacksD = Math.Round(StacksD / 0.1, 0)
                Else
                    StacksD = -Math.Round(-StacksD / 0.1, 0)
                End If
                .KOR = StacksD
            End If

            .PR = 0

            If .StatsD(22) > 0 And .Avg_Stats(11) > 0 Then
                StacksD = .StatsD(23) / .StatsD(22)

                RoundMe(StacksD, 1)

                StacksD = StacksD - .Avg_Stats(11)
                If StacksD > 0 Then
                    StacksD = Math.Round(StacksD / 0.1, 0)
                Else
                    StacksD = -Math.Round(-StacksD / 0.1, 0)
                End If
                .PR = StacksD
            End If

            .YPP = 0

            ' YPP compares StatsD(59)/StatsD(01) with Avg_Stats(12).
            If .StatsD(01) > 0 And .Avg_Stats(12) > 0 Then
                StacksD = .StatsD(59) / .StatsD(01)
                RoundMe(StacksD, 1)

                ' College: the gap is divided by 3 (2.75 after 2007), negated, tripled and clamped
                ' to ±12. For example, 5.5 against 5.0 in 2005 gives 0.17, then −0.5.
                If glUserOpt.College Then
                    Dim tF As Single
                    tF = 3
                    If .Year > 2007 Then
                        tF = 2.75
                    End If
                    StacksD = (StacksD - .Avg_Stats(12)) / tF
                    RoundMe(StacksD, 2)

                    StacksD = (-StacksD * 3)

                    If StacksD < -12 Then
                        StacksD = -12
                    End If
                    If StacksD > 12 Then
                        StacksD = 12
                    End If
                    RoundMe(StacksD, 1)
                    .YPP = StacksD
                Else
                    ' Pro: above average gives the plain negative gap. Below average gives
                    ' ((avg/value) − 1) × avg, so 4.0 against 5.0 gives 1.25. A value of zero or
                    ' less leaves YPP at 0.
                    If StacksD > 0 Then
                        If StacksD > .Avg_Stats(12) Then
                            StacksD = .Avg_Stats(12) - StacksD
                        Else
                            StacksD = ((.Avg_Stats(12) / StacksD) - 1) * .Avg_Stats(12)
                        End If
                        If StacksD > 0 Then
                            StacksD = Math.Round(StacksD, 2)
                        Else
                            StacksD = -Math.Round(-StacksD, 2)
                        End If
                        .YPP = StacksD
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Works on glGlobal.Team and uses the OffFumb set by RateTeam. Games come from StatsO(60), or
    ''' from GetTeamGames when that is zero, and never fall below 12.
    ''' </summary>
    Public Sub SetTeamFumble()
        Dim iPlyr As Integer
        Dim FumbRate As Integer
        Dim TmFumbs As Single
        Dim Rat As Single
        Dim FR As Integer

        Dim NumGames As Integer
        Dim LogJunk As Integer


        With glTeamDB(glGlobal.Team)
            NumGames = .StatsO(60)

            If NumGames = 0 Then
                GetTeamGames(LogJunk, NumGames, glGlobal.Team, 0)
            End If
            If NumGames < 12 Then NumGames = 12

            For iPlyr = 1 To glPlayersDB.Count - 1
                With glPlayersDB(iPlyr)
                    ' Only players on this team with a running-back position and a Fumble value of
                    ' at least 0 count. The loop starts at index 1, so entry 0 is skipped.
                    If .Team = glGlobal.Team And .RB.Pos > 0 Then
                        If .RB.Fumble > -1 Then
                            ' Carries come from the player's real stats when present. Otherwise
                            ' they are estimated as RPG × games minus half of RPGAdd × games.
                            If .RealStatsT(12) > 0 Then
                                FR = .RealStatsT(12)
                            Else
                                FR = CInt(.RB.RPG * NumGames - .RB.RPGAdd * NumGames / 2)
                            End If
                            FumbRate = .RB.FumbRat
                            If FumbRate > 100 Then FumbRate = 100
                            ' Every 20 carries is scaled by how far the team OffFumb sits above
                            ' the player's rating, which is capped at 100. For 200 carries,
                            ' OffFumb 60 and rating 40, this gives 10 × 0.2 = 2.
                            Rat = (FR / 20) * ((glTeamDB(glGlobal.Team).OffFumb - FumbRate) / 100)

                            TmFumbs = TmFumbs + Rat
                        End If
                    End If
                End With
            Next iPlyr

            ' FumbleAdj is forced to 0 while drafting. Otherwise the sum is scaled by 50 over
            ' twice the games: 2 over 16 games gives 100/32, which rounds to 3.
            If glGlobal.Drafting = True Or .Draft Then
                .FumbleAdj = 0
            Else
                .FumbleAdj = System.Math.Round((TmFumbs * (50) / (NumGames * 2)), 0)
            End If

        End With

    End Sub


End Module
