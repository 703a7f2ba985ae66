''' <summary>
''' Turns a player's real stats (RealStatsT) into the ratings the engine plays with. The scales
''' are the ones Draft_DV reads back: completion chances by pass length, interception and sack
''' lines taken from 101, run and return averages built from a base rating plus the long-gain
''' table. Rates are measured against the league figures that SetRealGLs gathers.
''' RealStatsT: 1 games, 2 att, 3 cmp, 5 yds, 7 TD, 8 int, 9 sacked, 12 rushes, 13 yds, 15 TD,
''' 16 long, 17 rec, 18 yds, 20 TD, 21 long, 22 PR, 23 yds, 25 FC, 26 long, 27 TD, 28 KR, 29 yds,
''' 31 long, 32 TD, 33 punts, 34 yds, 35 long, 36 blocked, 41 FG long, 42 FGM, 43 FGA, 44 XPM,
''' 45 XPA, 46 sacks, 48 int, 49 yds, 51 int TD, 58 KO, 59 TB, 60 KO yds.
''' </summary>
Module Database_Rate_Players

    ' League figures for the season of glGlobal.Team, set by SetRealGLs.
    Private mGLComp As Single       'completion %
    Private mGLYPC As Single        'yards per completion
    Private mGLTD As Single         'passing TD % of attempts
    Private mGLSack As Single       'sacks % of dropbacks
    Private mGLRecAvg As Single     'yards per catch

    ''' <summary>
    ''' Gathers the league figures of glGlobal.Team's season from the team's season averages
    ''' (Avg_Stats: 1 completion fraction, 2 yards a completion, 4 sacks per 100 attempts) where it
    ''' has them; the rest (the TD rate) are summed over every loaded player of a team of that
    ''' year, or over all loaded players when that season holds too few passes.
    ''' </summary>
    Public Sub SetRealGLs()
        Dim iYear As Integer = 0
        Dim bTeam As Boolean = glGlobal.Team > 0 And glGlobal.Team < glTeamDB.Count
        If bTeam Then iYear = CInt(Val(glTeamDB(glGlobal.Team).Year))
        Dim s(70) As Single
        SumRealStats(s, iYear)
        If s(2) < 500 Then SumRealStats(s, -1)

        mGLComp = 0 : mGLYPC = 0 : mGLTD = 0 : mGLSack = 0 : mGLRecAvg = 0
        If s(2) > 0 Then
            mGLComp = s(3) / s(2) * 100
            mGLTD = s(7) / s(2) * 100
            mGLSack = s(9) / (s(2) + s(9)) * 100
        End If
        If s(3) > 0 Then mGLYPC = s(5) / s(3)
        If s(17) > 0 Then mGLRecAvg = s(18) / s(17)
        If bTeam Then
            With glTeamDB(glGlobal.Team)
                If .Avg_Stats(1) > 0 Then mGLComp = .Avg_Stats(1) * 100
                If .Avg_Stats(2) > 0 Then mGLYPC = .Avg_Stats(2) : mGLRecAvg = .Avg_Stats(2)
                If .Avg_Stats(4) > 0 Then mGLSack = .Avg_Stats(4) * 100 / (100 + .Avg_Stats(4))
            End With
        End If
    End Sub

    Private Sub SumRealStats(ByRef s() As Single, ByVal iYear As Integer)
        ReDim s(70)
        For i As Integer = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If iYear = -1 Or (.Team > 0 And .Team < glTeamDB.Count AndAlso Val(glTeamDB(.Team).Year) = iYear) Then
                    For n As Integer = 0 To 70
                        s(n) += .RealStatsT(n)
                    Next
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Games the rates are spread over: the team's games (Games), else games played, else 1. The
    ''' engine stretches a card over the games missed (InjRat) itself.
    ''' </summary>
    Private Function fGames(ByVal p As c_PlayersDB) As Single
        If p.Games > 0 Then Return p.Games
        If p.RealStatsT(1) > 0 Then Return p.RealStatsT(1)
        Return 1
    End Function

    ''' <summary>
    ''' A per-game count as the cards show it: 4.5 a game is 5 with Add set ("4-5"), under half a
    ''' game is the season count with S set (a spot player).
    ''' </summary>
    Private Sub SetPerGame(ByVal total As Single, ByVal games As Single, ByRef nPer As Integer, ByRef nAdd As Integer, ByRef nSpot As Integer)
        nPer = 0 : nAdd = 0 : nSpot = 0
        If total <= 0 Then Exit Sub
        Dim pg As Single = total / games
        If pg < 0.5 Then
            nPer = CInt(Math.Max(1, total)) : nSpot = 1
            Exit Sub
        End If
        Dim f As Single = pg - Int(pg)
        nPer = CInt(Int(pg))
        If f >= 0.75 Then
            nPer += 1
        ElseIf f >= 0.25 Then
            nPer += 1 : nAdd = 1
        End If
    End Sub

    Private Function fClamp(ByVal v As Single, ByVal lo As Single, ByVal hi As Single) As Single
        If v < lo Then Return lo
        If v > hi Then Return hi
        Return v
    End Function

    ''' <summary>
    ''' Long-gain rating from the longest gain, one step per 10 yards; LGRD marks a breakaway.
    ''' </summary>
    Private Sub SetLong(ByVal lng As Single, ByRef LGR As Integer, ByRef LGRD As Integer)
        LGR = CInt(fClamp(Math.Round(lng / 10), 1, 9))
        LGRD = 0
        If lng >= 60 Then LGRD = 1
    End Sub

    Public Sub RatePlayerQB(ByVal i As Integer)
        Dim p As c_PlayersDB = glPlayersDB(i)
        Dim s() As Single = p.RealStatsT
        With p.QB
            .ATTS = CInt(s(2) / fGames(p))
            .BaseATT = .ATTS
            If s(2) <= 0 Then Exit Sub

            ' Completion chances by length, 1 long to 5 short, shaped on the league rate and moved
            ' by the QB's rate; a longer catch average tilts them toward the deep throws.
            Dim lgComp As Single = mGLComp, lgYPC As Single = mGLYPC
            If lgComp <= 0 Then lgComp = s(3) / s(2) * 100
            If lgYPC <= 0 And s(3) > 0 Then lgYPC = s(5) / s(3)
            Dim shift As Single = s(3) / s(2) * 100 - lgComp
            Dim tilt As Single = 0
            If s(3) > 0 Then tilt = (s(5) / s(3) - lgYPC) * 2
            Dim shape() As Single = {0, 0.3, 0.6, 0.8, 1.0, 1.15}
            Dim tw() As Single = {0, 1, 0.5, 0, -0.5, -1}
            For k As Integer = 1 To 5
                .PC(k) = CSng(Math.Round(fClamp(lgComp * shape(k) + shift + tilt * tw(k), 1, 99), 1))
            Next

            ' An interception comes when the dice reach the line, so 2.5% gives 98.5.
            .Intercept = CSng(Math.Round(101 - s(8) / s(2) * 100, 1))
            ' Red zone: touchdown rate against the league's.
            Dim lgTD As Single = mGLTD
            If lgTD <= 0 Then lgTD = s(7) / s(2) * 100
            .RZP = CSng(Math.Round(s(7) / s(2) * 100 - lgTD, 1))
        End With
        SetQBSacks(i, s(9))

        ' His own running: scramble yards and sneaks, and the run card when he carries.
        If s(12) > 0 Then
            SetRunCard(p)
            p.QBRB.Runs = fClamp(Math.Round((s(13) / s(12) * 100 - 120 - p.RB.LGR * 20) / 20), 1, 10)
            p.QBRB.Sneak = CInt(fClamp(5 - s(15), 1, 5))
        End If
        SaveQB(i)
    End Sub

    ''' <summary>
    ''' Hurry, sack and scramble lines from the sacks taken. The pass is hurried when the 0-99 roll
    ''' reaches HUR, so 100 - HUR is the hurry share: 20 for a QB sacked at the league rate (HUR 80,
    ''' BaseHUR 36 in Draft_DV), more as he is sacked more. A sack comes on a hurried drop when the
    ''' dice reach the Sack line, and a scramble when they stay under SCR.
    ''' </summary>
    Private Sub SetQBSacks(ByVal i As Integer, ByVal sacks As Single)
        Dim p As c_PlayersDB = glPlayersDB(i)
        Dim s() As Single = p.RealStatsT
        Dim drops As Single = s(2) + sacks
        If drops <= 0 Then Exit Sub
        Dim sackPct As Single = sacks / drops * 100
        Dim lgSack As Single = mGLSack
        If lgSack <= 0 Then lgSack = sackPct
        With p.QB
            Dim hur As Single = 20
            If lgSack > 0 Then hur = CSng(Math.Round(fClamp(20 * sackPct / lgSack, 5, 45), 0))
            .HUR = 100 - hur
            .Sack = CSng(Math.Round(fClamp(101 - sackPct * 100 / hur, 1, 100), 0))
            .SCR = CInt(fClamp(Math.Round(s(12) / drops * 100 * 100 / hur), 0, 50))
        End With
    End Sub

    ''' <summary>
    ''' Spreads the team's sacks allowed (StatsO(12)) over its QBs that use team sacks (UseSacks 0),
    ''' by attempts, and re-rates their sack lines.
    ''' </summary>
    Public Sub EstimateSacks()
        Dim att As Single = 0, sacks As Single = glTeamDB(glGlobal.Team).StatsO(12)
        For i As Integer = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = glGlobal.Team And .QB.IsQB And .RealStatsT(2) > 0 Then
                    att += .RealStatsT(2)
                End If
            End With
        Next
        If att <= 0 Then Exit Sub
        Dim rate As Single = sacks / att
        If sacks = 0 And mGLSack > 0 Then rate = mGLSack / (100 - mGLSack)
        For i As Integer = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = glGlobal.Team And .QB.IsQB And .QB.UseSacks = 0 And .RealStatsT(2) > 0 Then
                    SetQBSacks(i, .RealStatsT(2) * rate)
                    SaveQB(i)
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Run card: carries a game, the rating as the engine's run table reads it (columns 1 to 38,
    ''' about six columns a yard, column 1 near 2.25 yards a carry), touchdown letter and workload.
    ''' </summary>
    Private Sub SetRunCard(ByVal p As c_PlayersDB)
        Dim s() As Single = p.RealStatsT
        With p.RB
            SetPerGame(s(12), fGames(p), .RPG, .RPGAdd, .RPGS)
            .BaseRPG = .RPG : .BaseRPGAdd = .RPGAdd
            If s(12) <= 0 Then Exit Sub
            SetLong(s(16), .LGR, .LGRD)
            Dim ypc As Single = s(13) / s(12)
            .Rat = CSng(Math.Round(fClamp(1 + (ypc - 2.25) * 6, 1, 38), 1))
            .RatI = .Rat
            .RatO = .Rat
            ' a+ (1) to f (6) by touchdowns a carry.
            .RatTD = CInt(fClamp(Math.Round(6 - s(15) / s(12) * 100 * 1.2), 1, 6))
            ' a (1) for a workhorse down to e (5).
            .WH = CInt(fClamp(6 - Math.Round(s(12) / fGames(p) / 4), 1, 5))
        End With
    End Sub

    ''' <summary>
    ''' Receiving card: catches a game, letter and completion adjustments (short from volume, long
    ''' from the catch average against the league's), yardage band (pass lengths 1 short to 5 long,
    ''' a third of the catch average), long gain, red zone, and the end-around line for a receiver
    ''' who carries.
    ''' </summary>
    Friend Sub SetRecCard(ByVal p As c_PlayersDB)
        Dim s() As Single = p.RealStatsT
        With p.Rec
            SetPerGame(s(17), fGames(p), .CPG, .CPGAdd, .CPGS)
            .BaseCPG = .CPG : .BaseCPGAdd = .CPGAdd
            If s(17) <= 0 Then Exit Sub
            Dim cpg As Single = s(17) / fGames(p)
            Dim ypr As Single = s(18) / s(17)
            Dim lgAvg As Single = mGLRecAvg
            If lgAvg <= 0 Then lgAvg = ypr
            .PRR = CInt(fClamp(Math.Round(6 - cpg), 1, 7))
            .PCRS = fClamp(Math.Round(cpg - 4), -5, 5)
            .PCRL = fClamp(Math.Round((ypr - lgAvg) / 1.5), -5, 5)
            .Yds(1) = CInt(fClamp(Math.Round(ypr / 3), 1, 5))
            .Yds(0) = CInt(fClamp(.Yds(1) - 2, 1, 5))
            Dim d As Integer
            SetLong(s(21), .LGR, d)
            Dim tdr As Single = s(20) / s(17) * 100
            .RZRat = CInt(fClamp(Math.Round(tdr / 2), 0, 9))
            .RZPlus = 0
            If tdr >= 14 Then .RZPlus = 1
            If tdr >= 20 Then .RZPlus = 2
        End With
    End Sub

    Public Sub RatePlayerRB(ByVal i As Integer)
        Dim p As c_PlayersDB = glPlayersDB(i)
        SetRunCard(p)
        SetRecCard(p)
        RatePlayerOption(i)
        SaveRB(i)
    End Sub

    Public Sub RatePlayerRec(ByVal i As Integer)
        Dim p As c_PlayersDB = glPlayersDB(i)
        Dim s() As Single = p.RealStatsT
        SetRecCard(p)
        With p.Rec
            .EARFreq = 0 : .EARRat = 0 : .EARPlus = 0
            If s(12) > 0 And p.RB.Pos = 0 Then
                Dim ypc As Single = s(13) / s(12)
                .EARFreq = CInt(s(12))
                .EARRat = 5
                If ypc >= 3 Then .EARRat = 4
                If ypc >= 5 Then .EARRat = 3
                If ypc >= 7 Then .EARRat = 2
                If ypc >= 10 Then .EARRat = 1
                If s(15) > 0 Then .EARPlus = 1
                If ypc < 2 Then .EARPlus = -1
            End If
        End With
        RatePlayerOption(i)
    End Sub

    ''' <summary>
    ''' Option pass by a back or receiver (never a QB): attempts, a completion grade above 2 when
    ''' he can throw, and the pass length from his yards a completion (1 long to 5 short). A player
    ''' with no real passes keeps the values his team file carries.
    ''' </summary>
    Public Sub RatePlayerOption(ByVal i As Integer)
        Dim p As c_PlayersDB = glPlayersDB(i)
        Dim s() As Single = p.RealStatsT
        With p.RB
            If s(2) <= 0 Then Exit Sub
            .OptionF = 0 : .OptionP = 0 : .OptionY = 0
            If p.QB.IsQB Then Exit Sub
            .OptionF = CInt(s(2))
            .OptionP = CInt(fClamp(Math.Round(s(3) / s(2) * 10), 1, 9))
            Dim ypc As Single = 0
            If s(3) > 0 Then ypc = s(5) / s(3)
            .OptionY = 5
            If ypc >= 8 Then .OptionY = 4
            If ypc >= 11 Then .OptionY = 3
            If ypc >= 15 Then .OptionY = 2
            If ypc >= 20 Then .OptionY = 1
        End With
    End Sub

    ''' <summary>
    ''' Kicker: attempts, FG and XP percentages, longest field goal, touchback share and kickoff
    ''' length (Draft_DV reads 0.9 * R30 + 0.3 * XP + LNG). The engine kicks 71 - (KOR + d4)
    ''' yards, d4 0 to 9, so KOR is how far his kicks fall short of 66.5 yards.
    ''' </summary>
    Public Sub RatePlayersK(ByVal i As Integer)
        SetKickCard(glPlayersDB(i))
    End Sub

    Friend Sub SetKickCard(ByVal p As c_PlayersDB)
        Dim s() As Single = p.RealStatsT
        With p.K
            .FG_Att = CInt(s(43)) : .BaseFG_Att = .FG_Att
            .XP_Att = CInt(s(45)) : .BaseXP_Att = .XP_Att
            .KO_Att = CInt(s(58)) : .BaseKO_Att = .KO_Att
            If s(43) > 0 Then .R30 = CInt(Math.Round(s(42) / s(43) * 100))
            If s(45) > 0 Then .XP = CInt(Math.Round(s(44) / s(45) * 100))
            .LNG = CInt(s(41))
            If s(58) > 0 Then
                .TB = CInt(Math.Round(s(59) / s(58) * 100))
                .KOR = CInt(Math.Round(66.5 - s(60) / s(58)))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Punter: gross average = (3410 + Rating * 100 + LG * 50 + (Blk - 101) * 120) / 100, as
    ''' Draft_DV reads it; LG from the longest punt and Blk from the blocked share. Rating stays in
    ''' the punt table's 15 columns (1 to 15).
    ''' </summary>
    Public Sub RatePlayersP(ByVal i As Integer)
        Dim s() As Single = glPlayersDB(i).RealStatsT
        With glPlayersDB(i).P
            .P_Att = CInt(s(33)) : .BaseP_Att = .P_Att
            If s(33) <= 0 Then Exit Sub
            .LG = CInt(fClamp(Math.Round((s(35) - 50) / 5), 0, 9))
            .Blk = CInt(fClamp(Math.Round(101 - s(36) / s(33) * 100), 1, 101))
            .Rating = CInt(fClamp(Math.Round((s(34) / s(33) * 100 - 3410 - .LG * 50 - (.Blk - 101) * 120) / 100), 1, 15))
        End With
    End Sub

    ''' <summary>
    ''' Kickoff returner: average = (780 + Rat * 100 + long-gain table) / 100, as Draft_DV reads
    ''' it.
    ''' </summary>
    Public Sub RatePlayersKR(ByVal i As Integer)
        Dim s() As Single = glPlayersDB(i).RealStatsT
        With glPlayersDB(i).KR
            .KR_Att = CInt(s(28)) : .BaseKR_Att = .KR_Att
            .TD = CInt(s(32))
            If s(28) <= 0 Then Exit Sub
            SetLong(s(31), .LGR, .LGRD)
            Dim tbl As String = "0210031005100570067007500790092010001120"
            If .LGRD <> 0 Then tbl = "0000000000000000077008800990111013051475"
            Dim adj As Single = Val(Mid(tbl, 1 + (.LGR * 4), 4))
            .Rat = CInt(Math.Round((s(29) / s(28) * 100 - 780 - adj) / 100))
        End With
    End Sub

    ''' <summary>
    ''' Punt returner: average = (-100 + Rat * 100 + long-gain table) / 100, as Draft_DV reads it;
    ''' fc falls from 10 as he calls more fair catches.
    ''' </summary>
    Public Sub RatePlayersPR(ByVal i As Integer)
        Dim s() As Single = glPlayersDB(i).RealStatsT
        With glPlayersDB(i).PR
            .PR_Att = CInt(s(22)) : .BasePR_Att = .PR_Att
            .TD = CInt(s(27))
            If s(22) + s(25) > 0 Then .fc = CInt(fClamp(Math.Round(10 - s(25) / (s(22) + s(25)) * 10), 1, 10))
            If s(22) <= 0 Then Exit Sub
            SetLong(s(26), .LGR, .LGRD)
            Dim tbl As String = "0090019003100410051006100710083009300990"
            If .LGRD <> 0 Then tbl = "0000000000000490061007600910103011101110"
            Dim adj As Single = Val(Mid(tbl, 1 + (.LGR * 4), 4))
            .Rat = CInt(fClamp(Math.Round((s(23) / s(22) * 100 + 100 - adj) / 100), 1, 15))
        End With
    End Sub

    ''' <summary>
    ''' Defender: interceptions with a return letter (a best, by return average and touchdowns)
    ''' and sacks.
    ''' </summary>
    Public Sub RatePlayersDef(ByVal i As Integer)
        Dim s() As Single = glDefDB(i).RealStatsT
        With glDefDB(i).Def
            .IntNum = CInt(s(48))
            .IntRat = 0
            If s(48) > 0 Then .IntRat = CInt(fClamp(Math.Round(8 - s(49) / s(48) / 3 - 2 * s(51)), 1, 8))
            .SackNum = CInt(Math.Round(s(46)))
        End With
    End Sub

End Module
