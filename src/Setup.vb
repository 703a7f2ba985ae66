''' <summary>
''' Builds the in-game state for one simulated game from the season databases. GetDBTeamDB fills one
''' side (0 home, 1 away): it copies team ratings and weather into a new c_GameTeams, loads that
''' team's offensive and defensive rows into the side's player list through AddNewGamePlayer, scales
''' per-game usage, and chooses line starters and special roles. SetPlayers then works on both
''' sides' lists to pick quarterbacks, kickers, punters and returners and to settle the run
''' frequency RF. The module fields mPass, mRun, mNoOpt and mNoAtts are running totals that the
''' loaders only add to and GetDBTeamDB turns into RF, so they are zeroed at the start of each
''' side's load. Each index list built here (QBNos, RBNos, RecNos and the rest) holds 0 in slot 0,
''' and every loop over these lists starts at 1.
''' </summary>
Module Setup
    ''' <summary>
    ''' Run and pass volume totals shared by GetDBTeamDB, LoadPlayersO, AdjustQB, SetupRBs and
    ''' SetupRecs. mPass and mRun feed RF, mNoOpt sums option frequencies, and mNoAtts sums QB
    ''' attempts (plus QB carries in college mode). LoadPlayersO reads mNoAtts only after every QB
    ''' has passed through AdjustQB.
    ''' </summary>
    Dim mPass As Integer, mRun As Integer, mNoOpt As Integer, mNoAtts As Integer
    ''' <summary>
    ''' Fills side sWhich of the current game from team sTeam. In order it copies ratings, splits
    ''' weather, averages QB completion ratings, loads players, places starters, derives RF, applies
    ''' injuries, sets a BB runner and adds blocking tight ends. The per-position injury and usage
    ''' setters run only when sInj is True, fOverrideInj returns True and neither preview flag is
    ''' set. bProfile is handed to the loaders, where it forces the favourable outcome of their
    ''' random draws.
    ''' </summary>
    Sub GetDBTeamDB(sTeam As Integer, sWhich As Integer, sInj As Boolean, Optional bProfile As Boolean = False)

        'sWhich 0=HOME,1=AWAY
        mPass = 0 : mRun = 0
        ' All four totals must start at zero because the loaders only add to them; without this
        ' reset the second side's RF would include the first side's runs and passes.
        mNoOpt = 0
        mNoAtts = 0

        ' Stores this side's team id in the game's glGA record, the same record whose id fIOQual
        ' and the fGetThisGameNumber calls use to find the current game.
        glGA(glGlobal.RTSGame).TeamID(sWhich) = sTeam

        ' New c_GameTeams and c_GameRatings objects drop anything left from an earlier game.
        ' AddNewGamePlayer later raises DLFormation, LBFormation and DBFormation on this object,
        ' and SetOLDStarters reads them.
        glGame(glGlobal.RTSGame).Teams(sWhich) = New c_GameTeams
        glGame(glGlobal.RTSGame).Teams(sWhich).Ratings = New c_GameRatings

        With glGame(glGlobal.RTSGame).Teams(sWhich)

            .ID = sTeam
            ' Weather slots 1 to 9 are copied only when the season uses weather. They are split
            ' between home and away below and zeroed again when weather is off.
            If glSeasonOpt.Weather Then
                For n = 1 To 9
                    .Weather(n) = glTeamDB(sTeam).Weather(n)
                Next
            End If
            .Ratings.OffFumb = glTeamDB(sTeam).OffFumb

            .Ratings.RunDef = glTeamDB(sTeam).RunDef

            .Ratings.PC = glTeamDB(sTeam).PC
            .Ratings.LPD = glTeamDB(sTeam).LPD
            .Ratings.MLPD = glTeamDB(sTeam).MLPD
            .Ratings.Intercept = glTeamDB(sTeam).Intercept
            .Ratings.Sack = glTeamDB(sTeam).Sack
            .Ratings.Pen = glTeamDB(sTeam).Pen

            .Ratings.OffFumbL = glTeamDB(sTeam).OffFumbL
            .Ratings.DefFumb = glTeamDB(sTeam).DefFumb
            .Ratings.DefFumbL = glTeamDB(sTeam).DefFumbL
            .Ratings.YPP = glTeamDB(sTeam).YPP
            .Ratings.CGF = glTeamDB(sTeam).CGF
            ' Y50 is checked again near the end: teams with it set never get blocking tight ends
            ' added.
            .Y50 = glTeamDB(sTeam).Y50
            .Type = glTeamDB(sTeam).Type

            .YearString = glTeamDB(sTeam).Year

            ' YearString keeps the raw text, while CInt throws if that text is not numeric; later
            ' checks in this method parse the same text with Val instead.
            .Year = CInt(glTeamDB(sTeam).Year)
            .OffRun = glTeamDB(sTeam).OffRun
            .OffPR = glTeamDB(sTeam).OffPR

            .DefRun = glTeamDB(sTeam).DefRun
            .DefPC = glTeamDB(sTeam).DefPC
            .DefMPC = glTeamDB(sTeam).DefMPC
            .DefLPC = glTeamDB(sTeam).DefLPC
            .DefInt = glTeamDB(sTeam).DefInt
            .DefSack = glTeamDB(sTeam).DefSack

            .AllS_OffPR = glTeamDB(sTeam).AllS_OffPR


            ' Each of the 15 OffNew slots (0 to 14) starts as the five-character string "00000".
            For n = 0 To 14
                .OffNew(n) = "00000"
            Next


            ' Games is the win-loss-tie total. When that is zero, the team's scheduled game count
            ' is used instead, and any result under 12 becomes 14. Example: a 0-0-0 record with 10
            ' scheduled games gives 10, which is then raised to 14; in exhibition mode
            ' fGetNoTeamGames returns 16 and the value stays 16.
            .Games = glTeamDB(sTeam).win + glTeamDB(sTeam).Loss + glTeamDB(sTeam).Tie
            If .Games = 0 Then .Games = fGetNoTeamGames(sTeam)
            If .Games < 12 Then .Games = 14

            ' Sacks, Passes and Runs come from StatsO slots 12, 8 and 15. The college RF formula
            ' further down uses them.
            .Sacks = glTeamDB(sTeam).StatsO(12) : .Passes = glTeamDB(sTeam).StatsO(8) : .Runs = glTeamDB(sTeam).StatsO(15)
            If glUserOpt.College Then
                ' The Navy flag is set only for that exact trimmed team name with a year above
                ' 2003, and it later stops blocking tight ends from being added.
                If Trim(glTeamDB(sTeam).Name) = "Navy" And Val(glTeamDB(sTeam).Year) > 2003 Then .Navy = True
                ' The guard keeps the ratio's divisor above zero. The ratio is StatsO(16) over
                ' StatsO(10)+StatsO(16): with 80 and 320 it is 0.8, which sets RUN3 but not RUN4
                ' (that needs 0.85).
                If glTeamDB(sTeam).StatsO(10) + glTeamDB(sTeam).StatsO(16) > 0 Then
                    If glTeamDB(sTeam).StatsO(16) / (glTeamDB(sTeam).StatsO(10) + glTeamDB(sTeam).StatsO(16)) >= 0.75 Then .RUN3 = True
                    If glTeamDB(sTeam).StatsO(16) / (glTeamDB(sTeam).StatsO(10) + glTeamDB(sTeam).StatsO(16)) >= 0.85 Then .RUN4 = True
                End If
                ' PASS3 uses (StatsO(10) - StatsO(13)) over the same divisor. With 300, 40 and
                ' StatsO(16) = 50 it is 260/350 = 0.743, just under 0.75, so PASS3 stays False.
                If glTeamDB(sTeam).StatsO(10) + glTeamDB(sTeam).StatsO(16) > 0 Then If (glTeamDB(sTeam).StatsO(10) - glTeamDB(sTeam).StatsO(13)) / (glTeamDB(sTeam).StatsO(10) + glTeamDB(sTeam).StatsO(16)) >= 0.75 Then .PASS3 = True
            End If

            'ADD STARTING QB'S RATINGS
            For n = 1 To 3
                ' The three passes take minimum attempt counts of 9, 4 and 0 from the string
                ' "940". Each pass adds the five PC ratings of every QB in glPlayersDB with more
                ' attempts than that minimum into AvgQB(1..5), and counts those QBs in AvgQB(0).
                ' The loop stops after the first pass that found any QB, so lower minimums are
                ' tried only when no QB qualifies at a higher one.
                Dim mMinAtts As Integer = Val(Mid("940", n, 1))
                For j = 1 To glPlayersDB.Count - 1
                    If glPlayersDB(j).QB.IsQB Then
                        If glPlayersDB(j).QB.ATTS > mMinAtts Then
                            For k = 1 To 5
                                .AvgQB(k) += glPlayersDB(j).QB.PC(k)
                            Next
                            .AvgQB(0) += 1
                        End If
                    End If
                Next
                If .AvgQB(0) > 0 Then Exit For
            Next



            If glSeasonOpt.Weather = False Then
                For n = 1 To 9 : .Weather(n) = 0 : Next
            End If

            If glUserOpt.College Then
                ' Domed stadiums cap weather slot 9 at 1. College and pro stadiums are looked up
                ' in separate databases, keyed by the team's Stadium field.
                If glStadiumsCDB(glTeamDB(.ID).Stadium).Dome Then If .Weather(9) > 1 Then .Weather(9) = 1
            Else
                If glStadiumsPDB(glTeamDB(.ID).Stadium).Dome Then If .Weather(9) > 1 Then .Weather(9) = 1
            End If

            ' Slot 5 is negated here and restored after the loop, so its sign test runs reversed.
            ' For slots 1, 2, 5, 6, 7 and 8, a positive value is doubled for the away side and
            ' zeroed for home, and a non-positive value is doubled for home and zeroed for away.
            ' Example: Weather(1) = 2 gives away 4 and home 0, and Weather(1) = -1 gives home -2.
            ' Slots 3, 4 and 9 are left unchanged.
            .Weather(5) = -.Weather(5)
            For m = 1 To 8
                If m <> 3 And m <> 4 Then
                    If .Weather(m) > 0 Then
                        If sWhich = 1 Then
                            .Weather(m) = .Weather(m) * 2
                        Else
                            .Weather(m) = 0
                        End If
                    Else
                        If sWhich = 0 Then
                            .Weather(m) = .Weather(m) * 2
                        Else
                            .Weather(m) = 0
                        End If
                    End If
                End If
            Next m
            ' Undoes the negation above. A stored slot 5 value of 3 becomes -3, doubles to -6 for
            ' home, and ends as 6; the away side ends with 0.
            .Weather(5) = -.Weather(5)

            If glSeasonOpt.Weather = False Then
                For n = 1 To 9 : .Weather(n) = 0 : Next
            End If

            ' Turns the sums from the QB scan into averages by dividing by the QB count. CInt
            ' rounds half to even, so a sum of 605 over 10 QBs gives 60.
            .AvgQB(1) = CInt(.AvgQB(1) / .AvgQB(0))
            .AvgQB(2) = CInt(.AvgQB(2) / .AvgQB(0))
            .AvgQB(3) = CInt(.AvgQB(3) / .AvgQB(0))
            .AvgQB(4) = CInt(.AvgQB(4) / .AvgQB(0))
            .AvgQB(5) = CInt(.AvgQB(5) / .AvgQB(0))

            ' Weather slot 6, already split by side, adds to the offensive fumble rating.
            If glSeasonOpt.Weather Then .Ratings.OffFumb += .Weather(6)

            ' The order matters. LoadPlayersO fills QBNos and the run and pass totals, and
            ' LoadPlayersD adds defenders; FixQBDef needs both sides loaded; SetOLDStarters reads
            ' the formation counts that AddNewGamePlayer raised; SetPlayerNos builds the role
            ' lists that later steps loop over.
            LoadPlayersO(sTeam, sWhich, bProfile)
            LoadPlayersD(sTeam, sWhich, bProfile)
            FixQBDef()
            SetOLDStarters(sWhich)
            SetPlayerNos(sWhich)

            ' Stores, as the team's MrHill, the player index of the first QB in QBNos order whose
            ' MrHill flag is set.
            For ii = 1 To .QBNos.Count - 1
                Dim sN As Integer = .QBNos(ii)
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(.QBNos(ii))
                    If .QB.MrHill Then
                        glGame(glGlobal.RTSGame).Teams(sWhich).MrHill = sN
                        Debug.Print(.cName & .sName)
                        Exit For
                    End If
                End With
            Next


            ' RF starts from fixed offsets of two fewer runs and three more passes. Years ending
            ' in 50 then get two extra runs and years ending in 51 get one. Example: year text
            ' 1950 gives Mod 100 = 50, so both lines below add 1.
            mRun = mRun - 2
            mPass = mPass + 3
            If Val(glTeamDB(.ID).Year) Mod 100 = 50 Or Val(glTeamDB(.ID).Year) Mod 100 = 51 Then mRun = mRun + 1
            If Val(glTeamDB(.ID).Year) Mod 100 = 50 Then mRun = mRun + 1

            .OptionPlays = mNoOpt
            ' Both statements belong to the If, so option volume per game moves from passing to
            ' running. Example: mNoOpt 28 over 14 games moves 2 from mPass to mRun.
            If .Games > 0 Then mRun = mRun + mNoOpt / .Games : mPass = mPass - mNoOpt / .Games
            ' RF is the truncated run percentage plus 2. Example: mRun 30 and mPass 34 give
            ' 3000/64 = 46.875, truncated to 46, so RF is 48.
            .RF = Int(mRun * 100 / (mRun + mPass)) + 2

            If glUserOpt.College Then
                ' In college mode with any runs, RF is replaced by (Runs + mNoOpt - Sacks) / (Runs
                ' + Passes), as a truncated percentage and without the +2. Example: 500 runs, 20
                ' option plays, 20 sacks and 300 passes give 500/800, so RF is 62.
                If .Runs > 0 Then .RF = Int(((.Runs + mNoOpt - .Sacks) / (.Runs + .Passes)) * 100)
            End If


            ' Per-position injury setters are skipped for teams with ManualInjuries. Special teams
            ' are handled for groups 1 to 4 and defence for groups 1 to 7.
            If sInj = True And fOverrideInj() = True And glTeamDB(.ID).ManualInjuries = False And glGlobal.Preview = False And glGlobal.PreviewGame = False Then
                SetInjuriesRB(sWhich, sInj)
                SetInjuriesWR(sWhich, sInj)
                For x = 1 To 4
                    SetInjuriesST(x, sWhich, sInj)
                Next x
                For x = 1 To 7
                    SetInjuriesDef(x, sWhich, sInj)
                Next x
            End If

            ' The usage setters do not check ManualInjuries, so they still run for manual-injury
            ' teams when sInj and fOverrideInj hold outside preview.
            If sInj = True And fOverrideInj() = True And glGlobal.Preview = False And glGlobal.PreviewGame = False Then
                SetAtts(sWhich)
                SetWH(sWhich)
                SetPRR(sWhich)
            End If

            ' Runs on every call, preview or not, so the game's injury strings always reflect the
            ' flags set during loading.
            SetInitialInjuries(sWhich)


            '2008 CAT 2 INJURY
            Dim bRBNo As Boolean = False
            For ii = 1 To glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1
                If glGame(glGlobal.RTSGame).Players(sWhich).Players(ii).RB.Pos = 1 Then
                    If Not glGame(glGlobal.RTSGame).Players(sWhich).Players(ii).InjNew_Inj Then If Not glGame(glGlobal.RTSGame).Players(sWhich).Players(ii).InjNew_Pre Then bRBNo = True
                End If
            Next
            For ii = 1 To glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(ii)
                    ' Only with the BB option or a SingleWing team does the first healthy RB.Pos 1
                    ' player in list order become the BB runner. A player counts as healthy here
                    ' when neither InjNew_Inj nor InjNew_Pre is set.
                    If .RB.Pos = 1 And (glSeasonOpt.BB Or glTeamDB(sTeam).SingleWing) Then
                        '2008 FB INJURY
                        If Not .InjNew_Inj And Not .InjNew_Pre Then
                            glGame(glGlobal.RTSGame).Teams(sWhich).BBInGame = True
                            glGame(glGlobal.RTSGame).Teams(sWhich).BB = ii
                            ' BBCount is 10 plus a random draw from fRand(4, 0).
                            glGame(glGlobal.RTSGame).Teams(sWhich).BBCount = 10 + fRand(4, 0)
                            Exit For
                        End If
                    End If
                End With
            Next
            'END OF INJURY PROOFING


            SetDefAdj(sWhich, False)

            'FORCE A RECEIVING THREAT IF NECESSARY
            Dim mRecCheck As Integer = 0
            ' Counts healthy Rec.Pos 5 receivers into mRecCheck. When FBNeeded is set or the team
            ' is SingleWing, FBInGame is also set if any RB.Pos 2 player has no InjNew_Inj, NewInj
            ' or InjNew_Pre flag.
            For n = 1 To glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1

                If glGame(glGlobal.RTSGame).Players(sWhich).Players(n).Rec.Pos = 5 Then
                    '1956 TD
                    If Not glGame(glGlobal.RTSGame).Players(sWhich).Players(n).InjNew_Inj And Not glGame(glGlobal.RTSGame).Players(sWhich).Players(n).InjNew_Pre Then mRecCheck += 1
                End If
                If glSeasonOpt.FBNeeded Or glTeamDB(sTeam).SingleWing Then
                    If glGame(glGlobal.RTSGame).Players(sWhich).Players(n).RB.Pos = 2 Then
                        '1928 C / TD
                        If Not glGame(glGlobal.RTSGame).Players(sWhich).Players(n).InjNew_Inj And Not glGame(glGlobal.RTSGame).Players(sWhich).Players(n).NewInj And Not glGame(glGlobal.RTSGame).Players(sWhich).Players(n).InjNew_Pre Then .FBInGame = True
                    End If
                End If

            Next
            ' Blocking tight ends are added only when ZeroTE is False (SetupRecs clears it when a
            ' Rec.Pos 5 receiver loads) and the team has neither Y50 nor the Navy flag.
            If .ZeroTE = False Then
                If Not glTeamDB(sTeam).Y50 And Not .Navy Then
                    ' Adds enough tight ends to reach two healthy ones. mRecCheck 0 adds two, 1
                    ' adds one, and 2 or more gives an empty loop. The loop bound is evaluated
                    ' once, so the increment inside does not shorten it.
                    For n = 1 To 2 - mRecCheck
                        AddNewGamePlayer(sWhich, 0, True)
                        With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1)
                            ' SetSquibReturner skips players with this exact name. The record came
                            ' from AddNewGamePlayer with ID 0, so only this name and Rec.Pos are
                            ' set.
                            .sName = "Blocking TE"
                            .Rec.Pos = 5
                            mRecCheck += 1
                        End With
                    Next
                End If
            End If

        End With


        ' Rebuilds the role lists so the tight ends just added appear in RecNos; the lists built
        ' earlier predate them.
        SetPlayerNos(sWhich)

        ' Rest assignment happens only for games that are not auto-played and only when the global
        ' Rest option is on.
        If glGame(glGlobal.RTSGame).AutoPlay = False And glGlobalOpt.Rest Then SetRest_Key(sWhich)

        ' Runs last so the squib returner is drawn from the final roster, including any added
        ' tight ends.
        SetSquibReturner(sWhich)

    End Sub

    ''' <summary>
    ''' For every player on both sides that has both an offensive and a defensive record, clears
    ''' DefID when the two records' UIDs differ. Only records that share a UID keep their defensive
    ''' link.
    ''' </summary>
    Sub FixQBDef()
        With glGame(glGlobal.RTSGame)
            For pp = 0 To 1
                For n = 1 To .Players(pp).Players.Count - 1
                    With .Players(pp).Players(n)
                        If .OffID > 0 And .DefID > 0 Then If glPlayersDB(.OffID).UID <> glDefDB(.DefID).UID Then .DefID = 0
                    End With
                Next
            Next
        End With
    End Sub
    ''' <summary>
    ''' Fills the team's OL, DL, LB and DB starter slots with player indexes, in three passes.
    ''' Starters at specific positions take named slots first, then starters at the general
    ''' positions (7, 15, 21) fill any free slot, then non-starters flagged KeyOff or KeyDef fill
    ''' what remains. The DL, LB and DB counts come from the formation totals AddNewGamePlayer
    ''' raised for each defensive starter, adjusted so they sum to 11.
    ''' </summary>
    Sub SetOLDStarters(iT As Integer)

        Dim DLLine As Integer = glGame(glGlobal.RTSGame).Teams(iT).DLFormation
        Dim LBLine As Integer = glGame(glGlobal.RTSGame).Teams(iT).LBFormation
        Dim DBLine As Integer = glGame(glGlobal.RTSGame).Teams(iT).DBFormation

        ' Caps the counts before balancing; note that a DL count above 5 drops to 4, not 5.
        If DLLine > 5 Then DLLine = 4
        If LBLine > 5 Then LBLine = 5
        If DBLine > 5 Then DBLine = 5

        ' After the caps only the later branches can fire: DL drops to 4, then to 3, then LB drops
        ' toward 3. Example: 5-5-5 (15) goes to 4-5-5, then 3-5-5, then 3-4-5, and stops at 3-3-5.
        If DLLine + LBLine + DBLine > 11 Then
            Do
                If DBLine > 5 Then DBLine -= 1 Else If LBLine > 5 Then LBLine -= 1 Else If DLLine > 4 Then DLLine -= 1 Else If _
                        DLLine > 3 Then DLLine -= 1 Else If LBLine > 3 Then LBLine -= 1
            Loop Until DLLine + LBLine + DBLine = 11
        End If
        ' Grows DB to 4 first, then LB to 3, DL to 3, DL to 4 and LB to 4. Example: 0-0-0 ends at
        ' 4-3-4; 2-2-5 reaches 11 at 3-3-5.
        If DLLine + LBLine + DBLine < 11 Then
            Do
                If DBLine < 4 Then DBLine += 1 Else If LBLine < 3 Then LBLine += 1 Else If DLLine < 3 Then DLLine += 1 Else If _
                        DLLine < 4 Then DLLine += 1 Else If LBLine < 4 Then LBLine += 1
            Loop Until DLLine + LBLine + DBLine = 11
        End If

        ' The balanced counts are written back, so later readers see a formation totalling 11.
        glGame(glGlobal.RTSGame).Teams(iT).DLFormation = DLLine
        glGame(glGlobal.RTSGame).Teams(iT).LBFormation = LBLine
        glGame(glGlobal.RTSGame).Teams(iT).DBFormation = DBLine


        With glGame(glGlobal.RTSGame).Players(iT)
            For n = 1 To .Players.Count - 1
                With .Players(n)

                    If .Def.OffPos > 0 Then
                        If .Def.Starter(0) > 0 Then
                            ' OffPos 8 takes OL slot 3; 9 to 11 take slot 2, then 4; 12 to 14 take
                            ' slot 1, then 5. A slot already filled is never overwritten, so the
                            ' first matching starter in list order wins.
                            Select Case .Def.OffPos
                                Case 8
                                    If glGame(glGlobal.RTSGame).Teams(iT).OLStarters(3) = 0 Then _
                                         glGame(glGlobal.RTSGame).Teams(iT).OLStarters(3) = n
                                Case 9 To 11
                                    If glGame(glGlobal.RTSGame).Teams(iT).OLStarters(2) = 0 Then
                                        glGame(glGlobal.RTSGame).Teams(iT).OLStarters(2) = n
                                    Else
                                        If glGame(glGlobal.RTSGame).Teams(iT).OLStarters(4) = 0 Then _
                                            glGame(glGlobal.RTSGame).Teams(iT).OLStarters(4) = n
                                    End If
                                Case 12 To 14
                                    If glGame(glGlobal.RTSGame).Teams(iT).OLStarters(1) = 0 Then
                                        glGame(glGlobal.RTSGame).Teams(iT).OLStarters(1) = n
                                    Else
                                        If glGame(glGlobal.RTSGame).Teams(iT).OLStarters(5) = 0 Then _
                                            glGame(glGlobal.RTSGame).Teams(iT).OLStarters(5) = n
                                    End If

                            End Select
                        End If
                    End If

                    If .Def.DefPos > 0 And .Def.Starter(1) > 0 Then
                        Select Case .Def.DefPos
                            ' DefPos 16 takes DL slot 1, then the last DL slot (DLLine). DefPos 17
                            ' takes slot 2, then slot 3 only when DLLine exceeds 3, and otherwise
                            ' slot 4 only when DLLine exceeds 4.
                            Case 16
                                If glGame(glGlobal.RTSGame).Teams(iT).DLStarters(1) = 0 Then
                                    glGame(glGlobal.RTSGame).Teams(iT).DLStarters(1) = n
                                Else
                                    If glGame(glGlobal.RTSGame).Teams(iT).DLStarters(DLLine) = 0 Then _
                                            glGame(glGlobal.RTSGame).Teams(iT).DLStarters(DLLine) = n
                                End If
                            Case 17
                                If glGame(glGlobal.RTSGame).Teams(iT).DLStarters(2) = 0 Then
                                    glGame(glGlobal.RTSGame).Teams(iT).DLStarters(2) = n
                                Else
                                    ' In this single-line If, the trailing Else covers both cases
                                    ' where the first test fails: slot 3 already filled, or DLLine
                                    ' of 3 or less.
                                    If glGame(glGlobal.RTSGame).Teams(iT).DLStarters(3) = 0 And DLLine > 3 Then _
                                            glGame(glGlobal.RTSGame).Teams(iT).DLStarters(3) = n Else _
                                    If glGame(glGlobal.RTSGame).Teams(iT).DLStarters(4) = 0 And DLLine > 4 Then _
                                            glGame(glGlobal.RTSGame).Teams(iT).DLStarters(4) = n
                                End If
                            Case 18 To 20
                                ' Linebacker starters at DefPos 18 to 20 take the first free slot
                                ' up to LBLine, so any beyond LBLine are left out.
                                For jj = 1 To LBLine
                                    If glGame(glGlobal.RTSGame).Teams(iT).LBStarters(jj) = 0 Then
                                        glGame(glGlobal.RTSGame).Teams(iT).LBStarters(jj) = n
                                        Exit For
                                    End If
                                Next
                            ' DefPos 22 to 24 takes DB slot 1, then the last slot. DefPos 25 to 27
                            ' takes slot 2, then 3 or 4 when the formation is wide enough.
                            Case 22 To 24
                                If glGame(glGlobal.RTSGame).Teams(iT).DBStarters(1) = 0 Then
                                    glGame(glGlobal.RTSGame).Teams(iT).DBStarters(1) = n
                                Else
                                    If glGame(glGlobal.RTSGame).Teams(iT).DBStarters(DBLine) = 0 Then _
                                            glGame(glGlobal.RTSGame).Teams(iT).DBStarters(DBLine) = n
                                End If
                            Case 25 To 27
                                If glGame(glGlobal.RTSGame).Teams(iT).DBStarters(2) = 0 Then
                                    glGame(glGlobal.RTSGame).Teams(iT).DBStarters(2) = n
                                Else
                                    If glGame(glGlobal.RTSGame).Teams(iT).DBStarters(3) = 0 And DBLine > 3 Then _
                                            glGame(glGlobal.RTSGame).Teams(iT).DBStarters(3) = n Else _
                                    If glGame(glGlobal.RTSGame).Teams(iT).DBStarters(4) = 0 And DBLine > 4 Then _
                                            glGame(glGlobal.RTSGame).Teams(iT).DBStarters(4) = n
                                End If

                        End Select
                    End If

                End With
            Next
        End With

        ' Second pass: general positions (OffPos 7, DefPos 15 and 21) fill any slot the specific
        ' positions left empty, so specific positions always get first choice.
        With glGame(glGlobal.RTSGame).Players(iT)
            For n = 1 To .Players.Count - 1
                With .Players(n)

                    If .Def.OffPos > 0 Then
                        If .Def.Starter(0) > 0 Then
                            Select Case .Def.OffPos
                                Case 7
                                    For j = 1 To 5
                                        If glGame(glGlobal.RTSGame).Teams(iT).OLStarters(j) = 0 Then
                                            glGame(glGlobal.RTSGame).Teams(iT).OLStarters(j) = n
                                            Exit For
                                        End If
                                    Next
                            End Select
                        End If
                    End If

                    If .Def.DefPos > 0 And .Def.Starter(1) > 0 Then
                        Select Case .Def.DefPos
                            Case 15
                                For j = 1 To DLLine
                                    If glGame(glGlobal.RTSGame).Teams(iT).DLStarters(j) = 0 Then
                                        glGame(glGlobal.RTSGame).Teams(iT).DLStarters(j) = n
                                        Exit For
                                    End If
                                Next

                            Case 21
                                For j = 1 To DBLine
                                    If glGame(glGlobal.RTSGame).Teams(iT).DBStarters(j) = 0 Then
                                        glGame(glGlobal.RTSGame).Teams(iT).DBStarters(j) = n
                                        Exit For
                                    End If
                                Next


                        End Select
                    End If

                End With
            Next
        End With

        ' Third pass: empty slots take non-starters with KeyOff (OL) or KeyDef (DL DefPos 15-17,
        ' LB 18-20, DB 21-27). Requiring Starter = 0 keeps earlier starters out, and mUsed stops
        ' one player filling two slots in this pass.
        Dim mUsed(glGame(glGlobal.RTSGame).Players(iT).Players.Count - 1) As Boolean
        For j = 1 To 5
            If glGame(glGlobal.RTSGame).Teams(iT).OLStarters(j) = 0 Then
                With glGame(glGlobal.RTSGame).Players(iT)
                    For n = 1 To .Players.Count - 1
                        With .Players(n)
                            If .Def.OffPos > 0 Then
                                If .Def.Starter(0) = 0 And .Def.KeyOff And Not mUsed(n) Then
                                    glGame(glGlobal.RTSGame).Teams(iT).OLStarters(j) = n
                                    mUsed(n) = True
                                    Exit For
                                End If
                            End If
                        End With
                    Next
                End With
            End If
        Next


        For j = 1 To DLLine
            If glGame(glGlobal.RTSGame).Teams(iT).DLStarters(j) = 0 Then
                With glGame(glGlobal.RTSGame).Players(iT)
                    For n = 1 To .Players.Count - 1
                        With .Players(n)
                            If .Def.DefPos > 14 And .Def.DefPos < 18 Then
                                If .Def.Starter(1) = 0 And .Def.KeyDef And Not mUsed(n) Then
                                    glGame(glGlobal.RTSGame).Teams(iT).DLStarters(j) = n
                                    mUsed(n) = True
                                    Exit For
                                End If
                            End If
                        End With
                    Next
                End With
            End If
        Next
        For j = 1 To LBLine
            If glGame(glGlobal.RTSGame).Teams(iT).LBStarters(j) = 0 Then
                With glGame(glGlobal.RTSGame).Players(iT)
                    For n = 1 To .Players.Count - 1
                        With .Players(n)
                            If .Def.DefPos > 17 And .Def.DefPos < 21 Then
                                If .Def.Starter(1) = 0 And .Def.KeyDef And Not mUsed(n) Then
                                    glGame(glGlobal.RTSGame).Teams(iT).LBStarters(j) = n
                                    mUsed(n) = True
                                    Exit For
                                End If
                            End If
                        End With
                    Next
                End With
            End If
        Next
        For j = 1 To DBLine
            If glGame(glGlobal.RTSGame).Teams(iT).DBStarters(j) = 0 Then
                With glGame(glGlobal.RTSGame).Players(iT)
                    For n = 1 To .Players.Count - 1
                        With .Players(n)
                            If .Def.DefPos > 20 And .Def.DefPos < 28 Then
                                If .Def.Starter(1) = 0 And .Def.KeyDef And Not mUsed(n) Then
                                    glGame(glGlobal.RTSGame).Teams(iT).DBStarters(j) = n
                                    mUsed(n) = True
                                    Exit For
                                End If
                            End If
                        End With
                    Next
                End With
            End If
        Next

    End Sub
    ''' <summary>
    ''' Appends, for each player on side iT, to the game's two injury strings: Inj_PreGame gets a
    ''' four-character UID, and Inj_Game gets UID, a two-character games-out value and a flag
    ''' character. Both strings are appended to, never cleared here.
    ''' </summary>
    Sub SetInitialInjuries(iT As Integer)
        For ii = 1 To glGame(glGlobal.RTSGame).Players(iT).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(iT).Players(ii)

                If .Team <> glGA(glGlobal.RTSGame).TeamID(iT) Then iT = iT

                If .InjNew_Pre Then

                    ' Players injured before the game are also marked InjNew_Inj here. Their
                    ' Inj_Game entry ends in "9". Example: a UID that formats as 37 with 3 games
                    ' out appends 0037 to Inj_PreGame and 0037039 to Inj_Game.
                    glGA(glGlobal.RTSGame).Inj_PreGame(iT) &= Right("0000" & Format(.UID, ""), 4)
                    .InjNew_Inj = True
                    Dim mUID As String
                    ' Right with zero padding gives exactly four characters, so longer text keeps
                    ' only its last four.
                    mUID = Right("0000" & Format(.UID, ""), 4)
                    Dim mOut As String
                    mOut = Right("00" & Format(.InjNew_Out, ""), 2)
                    glGA(glGlobal.RTSGame).Inj_Game(iT) &= mUID & mOut & "9"

                Else

                    ' In-game injuries use the same layout, but the entry ends in "0", which tells
                    ' them apart from the pre-game entries above.
                    If .InjNew_Inj Then
                        glGA(glGlobal.RTSGame).Inj_PreGame(iT) &= Right("0000" & Format(.UID, ""), 4)
                        Dim mUID As String
                        mUID = Right("0000" & Format(.UID, ""), 4)
                        Dim mOut As String
                        mOut = Right("00" & Format(.InjNew_Out, ""), 2)
                        glGA(glGlobal.RTSGame).Inj_Game(iT) &= mUID & mOut & "0"
                    End If

                End If

            End With
        Next
    End Sub
    ''' <summary>
    ''' Marks one player as the squib-kick returner, drawn at random from a candidate table of up to
    ''' 100 rows.
    ''' </summary>
    Sub SetSquibReturner(sT As Integer)
        Dim mNo As Integer
        Dim mArr(100, 1) As Integer
        Dim mD As Integer, x As Integer
        For mNo = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(mNo)
                ' Tight ends qualify when they are not an added "Blocking TE" and have CPG under
                ' 2.
                If .Rec.Pos = 5 Then
                    If Trim(.sName) <> "Blocking TE" Then
                        If .Rec.CPG < 2 Then
                            mD += 1
                            mArr(mD, 0) = mNo
                            mArr(mD, 1) = 1
                        End If
                    End If
                End If
                ' Runners qualify with RPG above 0 and below 2. A player who also qualified as a
                ' tight end gets a second row and so twice the chance.
                If .RB.RPG > 0 Then
                    If .RB.RPG < 2 Then
                        mD += 1
                        mArr(mD, 0) = mNo
                        mArr(mD, 1) = 1
                    End If
                End If
            End With
        Next
        ' fRand(mD, 0) picks a row number and that row's player gets Squib set.
        x = fRand(mD, 0)
        glGame(glGlobal.RTSGame).Players(sT).Players(mArr(x, 0)).Squib = True

    End Sub
    ''' <summary>
    ''' Rebuilds seven role lists for side iT from the current player list, then bubble-sorts each
    ''' in descending order of its own key. It is called twice by GetDBTeamDB because players are
    ''' added between the calls.
    ''' </summary>
    Sub SetPlayerNos(iT As Integer)
        With glGame(glGlobal.RTSGame).Teams(iT)
            .RBNos.Clear()
            .RecNos.Clear()
            .KickNos.Clear()
            .PuntNos.Clear()
            .PRNos.Clear()
            .KRNos.Clear()
            .DefNos.Clear()

            ' Slot 0 of each list holds 0. The sorts below start at 1, so it never moves.
            .RBNos.Add(0)
            .RecNos.Add(0)
            .KickNos.Add(0)
            .PuntNos.Add(0)
            .PRNos.Add(0)
            .KRNos.Add(0)
            .DefNos.Add(0)
        End With

        For n = 1 To glGame(glGlobal.RTSGame).Players(iT).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(iT).Players(n)
                If .RB.Pos > 0 Then glGame(glGlobal.RTSGame).Teams(iT).RBNos.Add(n)
                If .Rec.Pos > 0 Then glGame(glGlobal.RTSGame).Teams(iT).RecNos.Add(n)
                ' A player is a kicker if field goal, extra point and kickoff attempts sum to
                ' nonzero.
                If .K.FG_Att + .K.XP_Att + .K.KO_Att <> 0 Then glGame(glGlobal.RTSGame).Teams(iT).KickNos.Add(n)
                If .P.P_Att > 0 Then glGame(glGlobal.RTSGame).Teams(iT).PuntNos.Add(n)
                If .KR.KR_Att > 0 Then glGame(glGlobal.RTSGame).Teams(iT).KRNos.Add(n)
                If .PR.PR_Att > 0 Then glGame(glGlobal.RTSGame).Teams(iT).PRNos.Add(n)
                If .Def.OffPos > 0 Or .Def.DefPos > 0 Then glGame(glGlobal.RTSGame).Teams(iT).DefNos.Add(n)
            End With
        Next
        If glGame(glGlobal.RTSGame).Teams(iT).RBNos.Count - 1 + glGame(glGlobal.RTSGame).Teams(iT).RecNos.Count - 1 > 18 Then iT = iT
        With glGame(glGlobal.RTSGame).Teams(iT)
            Dim mVal As Integer, mDone As Boolean
            Do
                mDone = True
                ' Each Do loop repeats full passes until one makes no swap. Ties never swap, so
                ' equal keys keep load order.
                For n = 1 To .RBNos.Count - 2
                    Dim mV1 As Integer, mV2 As Integer
                    ' Runner key: (1 - RPGS) × 100 + RPG. RPG 12 with RPGS 0 scores 112 and RPG 20
                    ' with RPGS 1 scores 20, so non-season runners always rank ahead.
                    mV1 = (1 - glGame(glGlobal.RTSGame).Players(iT).Players(.RBNos(n)).RB.RPGS) * 100 + glGame(glGlobal.RTSGame).Players(iT).Players(.RBNos(n)).RB.RPG
                    mV2 = (1 - glGame(glGlobal.RTSGame).Players(iT).Players(.RBNos(n + 1)).RB.RPGS) * 100 + glGame(glGlobal.RTSGame).Players(iT).Players(.RBNos(n + 1)).RB.RPG
                    If mV2 > mV1 Then
                        mVal = .RBNos(n)
                        .RBNos(n) = .RBNos(n + 1)
                        .RBNos(n + 1) = mVal
                        mDone = False
                    End If
                Next
            Loop Until mDone = True
            Do
                mDone = True
                For n = 1 To .RecNos.Count - 2
                    Dim mV1 As Integer, mV2 As Integer
                    ' Receiver key adds (1 - CPGAdd) to the same scheme. CPG 5 with CPGAdd 0
                    ' scores 106 and with CPGAdd 1 scores 105, so CPGAdd breaks ties.
                    mV1 = (1 - glGame(glGlobal.RTSGame).Players(iT).Players(.RecNos(n)).Rec.CPGS) * 100 + glGame(glGlobal.RTSGame).Players(iT).Players(.RecNos(n)).Rec.CPG + (1 - glGame(glGlobal.RTSGame).Players(iT).Players(.RecNos(n)).Rec.CPGAdd)
                    mV2 = (1 - glGame(glGlobal.RTSGame).Players(iT).Players(.RecNos(n + 1)).Rec.CPGS) * 100 + glGame(glGlobal.RTSGame).Players(iT).Players(.RecNos(n + 1)).Rec.CPG + (1 - glGame(glGlobal.RTSGame).Players(iT).Players(.RecNos(n + 1)).Rec.CPGAdd)

                    If mV2 > mV1 Then
                        mVal = .RecNos(n)
                        .RecNos(n) = .RecNos(n + 1)
                        .RecNos(n + 1) = mVal
                        mDone = False
                    End If
                Next
            Loop Until mDone = True
            Do
                mDone = True
                For n = 1 To .KickNos.Count - 2
                    Dim mV1 As Integer, mV2 As Integer
                    ' Kickers rank by R30; punters and both returner lists below rank by their
                    ' attempt counts.
                    mV1 = glGame(glGlobal.RTSGame).Players(iT).Players(.KickNos(n)).K.R30
                    mV2 = glGame(glGlobal.RTSGame).Players(iT).Players(.KickNos(n + 1)).K.R30
                    If mV2 > mV1 Then
                        mVal = .KickNos(n)
                        .KickNos(n) = .KickNos(n + 1)
                        .KickNos(n + 1) = mVal
                        mDone = False
                    End If
                Next
            Loop Until mDone = True
            Do
                mDone = True
                For n = 1 To .PuntNos.Count - 2
                    Dim mV1 As Integer, mV2 As Integer
                    mV1 = glGame(glGlobal.RTSGame).Players(iT).Players(.PuntNos(n)).P.P_Att
                    mV2 = glGame(glGlobal.RTSGame).Players(iT).Players(.PuntNos(n + 1)).P.P_Att
                    If mV2 > mV1 Then
                        mVal = .PuntNos(n)
                        .PuntNos(n) = .PuntNos(n + 1)
                        .PuntNos(n + 1) = mVal
                        mDone = False
                    End If
                Next
            Loop Until mDone = True


            Do
                mDone = True
                For n = 1 To .KRNos.Count - 2
                    Dim mV1 As Integer, mV2 As Integer
                    mV1 = glGame(glGlobal.RTSGame).Players(iT).Players(.KRNos(n)).KR.KR_Att
                    mV2 = glGame(glGlobal.RTSGame).Players(iT).Players(.KRNos(n + 1)).KR.KR_Att
                    If mV2 > mV1 Then
                        mVal = .KRNos(n)
                        .KRNos(n) = .KRNos(n + 1)
                        .KRNos(n + 1) = mVal
                        mDone = False
                    End If
                Next
            Loop Until mDone = True
            Do
                mDone = True
                For n = 1 To .PRNos.Count - 2
                    Dim mV1 As Integer, mV2 As Integer
                    mV1 = glGame(glGlobal.RTSGame).Players(iT).Players(.PRNos(n)).PR.PR_Att
                    mV2 = glGame(glGlobal.RTSGame).Players(iT).Players(.PRNos(n + 1)).PR.PR_Att
                    If mV2 > mV1 Then
                        mVal = .PRNos(n)
                        .PRNos(n) = .PRNos(n + 1)
                        .PRNos(n + 1) = mVal
                        mDone = False
                    End If
                Next
            Loop Until mDone = True

            Do
                mDone = True
                For n = 1 To .DefNos.Count - 2
                    ' Key is the negated OffPos, or the negated DefPos when OffPos is 0, so the
                    ' descending sort lists position codes ascending. Example: OffPos 7, DefPos 15
                    ' and OffPos 12 end up as 7, 12, 15.
                    Dim mV1 As Integer = -glGame(glGlobal.RTSGame).Players(iT).Players(.DefNos(n)).Def.OffPos
                    If mV1 = 0 Then mV1 = glGame(glGlobal.RTSGame).Players(iT).Players(.DefNos(n)).Def.DefPos * -1
                    Dim mV2 As Integer = -glGame(glGlobal.RTSGame).Players(iT).Players(.DefNos(n + 1)).Def.OffPos
                    If mV2 = 0 Then mV2 = -glGame(glGlobal.RTSGame).Players(iT).Players(.DefNos(n + 1)).Def.DefPos
                    If mV2 > mV1 Then
                        mVal = .DefNos(n)
                        .DefNos(n) = .DefNos(n + 1)
                        .DefNos(n + 1) = mVal
                        mDone = False
                    End If
                Next
            Loop Until mDone = True


        End With

    End Sub
    ''' <summary>
    ''' Counts schedule rows where team sT is listed in either slot; a row listing the team in both
    ''' counts twice. Exhibition seasons return 16 without scanning.
    ''' </summary>
    Function fGetNoTeamGames(sT As Integer) As Integer
        fGetNoTeamGames = 0
        If glSeasonOpt.Exhibition Then fGetNoTeamGames = 16 : Exit Function

        For mIndex = 1 To glScheduleDB.Count - 1
            If glScheduleDB(mIndex).t(0) = sT Then fGetNoTeamGames += 1
            If glScheduleDB(mIndex).t(1) = sT Then fGetNoTeamGames += 1
        Next
    End Function

    ''' <summary>
    ''' Loads team sTeam's offensive players who are active for this game into side sWhich. For each
    ''' player it reads season and team stats, adds to the option and run totals, scales usage and
    ''' injury ratings, marks pre-game injuries, and sends QBs through AddSort and AdjustQB.
    ''' Afterwards it sets BlockingLevel, builds QBNos, works out QB carries, and calls SetupRBs and
    ''' SetupRecs.
    ''' </summary>
    Public Sub LoadPlayersO(ByVal sTeam As Integer, sWhich As Integer, bProfile As Boolean)
        Dim mThisGame As Integer = 0
        Dim mThisGame2 As Integer = 0
        Dim mMaxWH As Integer = 0

        ' mThisGame is the index into each player's Injured array for this game.
        mThisGame = fGetThisGameNumber(sTeam, glGA(glGlobal.RTSGame).id, mThisGame2)

        ' ClearSort must precede the loop: AddSort fills the sort buffer and SortIt later writes
        ' glSortNo, from which QBNos is built.
        ClearSort()

        For a = 1 To glPlayersDB.Count - 1
            ' Rows need UID above 0 and must pass fIOQual, which checks the player's GIn and GOut
            ' against the current week.
            If glPlayersDB(a).Team = sTeam And glPlayersDB(a).UID > 0 Then
                If fIOQual(glPlayersDB(a).GIn, glPlayersDB(a).GOut) Then

                    If glPlayersDB(a).sName = "Moore" Then glPlayersDB(a).sName = "Moore"

                    AddNewGamePlayer(sWhich, a, True)
                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1)

                        ' Season totals come from the player's overall stat row, slots 2, 10 and
                        ' 79, when a StatID exists.
                        Dim aStatID As Integer = glUIDDB(.UID).StatID
                        If aStatID > 0 Then
                            .SeasonAtts = glPStats(aStatID).Data(2)
                            .SeasonRYds = glPStats(aStatID).Data(10)
                            .SeasonPYds = glPStats(aStatID).Data(79)
                        End If

                        aStatID = 0
                        ' The team-specific row is the first of six StatTeam entries that matches
                        ' the player's team. Without a match, TeamAtts and TeamRushes keep their
                        ' defaults.
                        For bStatTeam = 0 To 5
                            If glUIDDB(.UID).StatTeam(bStatTeam) = .Team Then aStatID = glUIDDB(.UID).StatTeamID(bStatTeam) : Exit For
                        Next
                        If aStatID > 0 Then
                            .TeamAtts = glPStats(aStatID).Data(2) : .TeamRushes = glPStats(aStatID).Data(10)
                        End If

                        mNoOpt = mNoOpt + .RB.OptionF

                        ' WHTotal sums RPG of non-season runners at RB.Pos above 1.
                        If .RB.RPGS = 0 And .RB.Pos > 1 Then glGame(glGlobal.RTSGame).Teams(sWhich).WHTotal += .RB.RPG

                        ' mMaxWH keeps the largest RPG among RB.Pos 2 non-season runners, and sets
                        ' BlockingLevel after the loop.
                        If .RB.Pos = 2 Then If .RB.RPGS = 0 Then If .RB.RPG > mMaxWH Then mMaxWH = .RB.RPG


                        ' GIn and GOut beyond the season length are pulled to GamesPT - 1.
                        ' Example: with 16 games, GIn 20 becomes 15.
                        If .GIn > glSeasonOpt.GamesPT Then .GIn = glSeasonOpt.GamesPT - 1
                        If .GOut > glSeasonOpt.GamesPT Then .GOut = glSeasonOpt.GamesPT - 1

                        ' Punt, return and field goal attempts are scaled by fAdjustAttVNew only
                        ' when fOverrideInj is False.
                        If fOverrideInj() = False Then

                            If .P.P_Att > 0 Then .P.P_Att = fAdjustAttVNew(.P.P_Att, .GIn, .GOut, sWhich, .Games, False, .Team, .OnRoster, False)
                            If .KR.KR_Att > 0 Then .KR.KR_Att = fAdjustAttVNew(.KR.KR_Att, .GIn, .GOut, sWhich, .Games, False, .Team, .OnRoster, False)
                            If .PR.PR_Att > 0 Then .PR.PR_Att = fAdjustAttVNew(.PR.PR_Att, .GIn, .GOut, sWhich, .Games, False, .Team, .OnRoster, False)
                            If .K.FG_Att > 0 Then .K.FG_Att = fAdjustAttVNew(.K.FG_Att, .GIn, .GOut, sWhich, .Games, False, .Team, .OnRoster, False)

                        End If

                        ' A player with both kick and punt returns passes through fAdjustInj
                        ' twice.
                        If .KR.KR_Att > 0 Then .InjRat = fAdjustInj(.InjRat, .GIn, .GOut, .Team)
                        If .PR.PR_Att > 0 Then .InjRat = fAdjustInj(.InjRat, .GIn, .GOut, .Team)
                        If .K.FG_Att > 0 Then
                            ' Kickers gain the team's weather slot 9 from glTeamDB, the database
                            ' value rather than the side-split, dome-capped copy in
                            ' Teams().Weather.
                            If glSeasonOpt.Weather Then .K.R30 += glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(9)
                        End If


                        ' fOKToInjure returning False makes the player immune to injury in this
                        ' game.
                        If fOKToInjure(glPlayersDB(a).UID, sTeam, mThisGame) = False Then .InjRat = 0


                        ' With injury override or in playoffs, any nonzero Injured entry for this
                        ' game marks the player injured both in-game and pre-game.
                        If fOverrideInj() Or glSeasonOpt.Playoff = True Then
                            If .Injured(mThisGame) > 0 Then
                                .InjNew_Inj = True
                                .InjNew_Pre = True
                            End If
                        End If


                        If .QB.IsQB Then
                            ' QBs enter the sort keyed by attempts before AdjustQB scales those
                            ' attempts and adds them to mPass and mNoAtts.
                            AddSort(glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1, .QB.ATTS, False)
                            AdjustQB(glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1, sWhich, bProfile)
                        End If
                    End With
                End If
            End If
        Next


        '2008 OL
        If mMaxWH <= 4 Then
            ' BlockingLevel comes from mMaxWH: 4 or less gives 1, 5 to 8 gives 2, above 8 gives 3.
            ' Example: mMaxWH 6 gives 2.
            glGame(glGlobal.RTSGame).Teams(sWhich).BlockingLevel = 1
        ElseIf mMaxWH <= 8 Then
            glGame(glGlobal.RTSGame).Teams(sWhich).BlockingLevel = 2
        Else
            glGame(glGlobal.RTSGame).Teams(sWhich).BlockingLevel = 3
        End If


        ' QBNos receives 0 and then glSortNo(1) onward in the order SortIt produced. SetQB and
        ' SetQBbyQtr treat QBNos(1) as the lead QB and entries 2 to 4 as the next ones.
        SortIt()
        glGame(glGlobal.RTSGame).Teams(sWhich).QBNos.Add(0)
        For n = 1 To UBound(glSortNo, 1)
            glGame(glGlobal.RTSGame).Teams(sWhich).QBNos.Add(glSortNo(n))
        Next


        Dim mMinRB As Integer = 0, iRB As Boolean = False
        For i = 1 To glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1
            If glGame(glGlobal.RTSGame).Players(sWhich).Players(i).QB.IsQB Then
                If glGame(glGlobal.RTSGame).Players(sWhich).Players(i).QB.ATTS > 0 Or glGame(glGlobal.RTSGame).Players(sWhich).Players(i).RB.RPG > 0 Then

                    iRB = glGame(glGlobal.RTSGame).Players(sWhich).Players(i).RB.Pos > 0
                    ' Carries are recomputed only for QBs who are not runners, when neither HTH
                    ' nor QBBest is set; the other QBs take the simpler Else branch.
                    If iRB = False And glSeasonOpt.HTH = False And glSeasonOpt.QBBest = False Then
                        With glGame(glGlobal.RTSGame).Players(sWhich).Players(i)
                            If .sName = "Garcia" Then .sName = .sName


                            Dim mMinVal As Integer = .RB.RPG, mMinValA As Integer = .RB.RPGAdd
                            ' Season-only runners (RPGS 1) are treated as a minimum of 1 carry
                            ' with the add flag set.
                            If .RB.RPGS = 1 Then mMinVal = 1 : mMinValA = 1

                            Dim mVal As Integer = .QB.ATTS
                            If .RB.RPGS = 0 And glUserOpt.College Then mVal += .RB.RPG

                            Dim mAfter As Integer = 0

                            ' mAfter is the QB's share of all team QB attempts, scaled to the
                            ' season length and kept at 1 or more; MrHill QBs always use 17.
                            ' Example: mVal 440, mNoAtts 500 and 16 games give Round(14.08) = 14.
                            If mNoAtts = 0 Then
                                mAfter = 1
                            Else
                                mAfter = System.Math.Round((glSeasonOpt.GamesPT * mVal) / mNoAtts, 0)
                            End If

                            If mAfter = 0 Then mAfter = 1


                            If .QB.MrHill Then mAfter = 17

                            Dim mVal1 As Single = 0
                            ' mVal1 is GamesPT/2 when RPG equals RPGAdd, otherwise (RPG -
                            ' RPGAdd/2) × GamesPT. Example: RPG 3, RPGAdd 0 and 16 games give 48.
                            If mMinVal - mMinValA = 0 Then mVal1 = glSeasonOpt.GamesPT / 2 Else mVal1 = (mMinVal - mMinValA / 2) * glSeasonOpt.GamesPT 'CALC VALUE OFF MIN AMOUNT OF RB CAREER
                            Dim mVal2 As Single = 0 'PERCENTAGE OVER MIN.

                            ' Season-only QBs get 0 or 1 carry by coin flip. Teams using QBByQtr
                            ' keep RPG, plus a coin-flip carry when RPGAdd is 1. Other QBs take
                            ' the formula below.
                            If mMinVal = 1 And mMinValA = 1 Then
                                mVal2 = 0 : If fRand(2, 0) = 1 Then mVal2 += 1
                                .RB.RPG = Int(mVal2)
                            ElseIf glTeamDB(sTeam).QBByQtr = 1 Then
                                mVal2 = mMinVal : If mMinValA = 1 Then If fRand(2, 0) = 1 Then mVal2 += 1
                                .RB.RPG = Int(mVal2)
                            Else
                                ' RPG is mVal1/mAfter rounded away from zero, and the remainder in
                                ' percent is the chance of one more. Example: 48/14 = 3.43 gives
                                ' 3, plus 1 if fRand(100, 0) is at most 42.9. When rounding went
                                ' up, the remainder is negative.
                                mVal2 = mVal1 / mAfter
                                .RB.RPG = System.Math.Round(mVal2, 0, MidpointRounding.AwayFromZero)
                                mVal2 = (mVal2 - .RB.RPG) * 100
                                If fRand(100, 0) <= mVal2 Or bProfile Then .RB.RPG += 1
                            End If


                            .QBRun = .RB.RPG

                            ' WH tiers by carries: 15 or more is 1, 9 to 14 is 2, 3 to 8 is 3, 0
                            ' to 2 is 4. MrHill QBs are always 1.
                            Select Case .RB.RPG
                                Case Is >= 15
                                    .RB.WH = 1
                                Case Is >= 9
                                    .RB.WH = 2
                                Case Is >= 3
                                    .RB.WH = 3
                                Case Is >= 0
                                    .RB.WH = 4
                            End Select
                            If .QB.MrHill Then .RB.WH = 1

                        End With
                    Else
                        ' QBs who are also runners, or any QB under HTH or QBBest, keep RPG as
                        ' QBRun, except season-only ones, whose QBRun and RPG are forced to 1.
                        With glGame(glGlobal.RTSGame).Players(sWhich).Players(i)
                            .QBRun = .RB.RPG
                            If .RB.RPGS = 1 Then .QBRun = 1 : .RB.RPG = 1
                        End With
                    End If
                End If
            End If
        Next

        ' Runner setup comes before receiver setup; both add to mRun, which GetDBTeamDB reads only
        ' after all loading.
        SetupRBs(sWhich, bProfile)
        SetupRecs(sWhich, bProfile)


    End Sub

    ''' <summary>
    ''' Loads team sTeam's defensive rows into side sWhich. Rows with nonzero CrossSkill and rows
    ''' that fail fIOQual for this week are skipped. Each added player gets clamped GIn and GOut, an
    ''' adjusted and capped injury rating, pre-game injury flags, and immunity when fOKToInjure
    ''' returns False.
    ''' </summary>
    Public Sub LoadPlayersD(ByVal sTeam As Integer, sWhich As Integer, bProfile As Boolean)
        Dim mThisGame As Integer = 0
        Dim mThisGame2 As Integer = 0
        mThisGame = fGetThisGameNumber(sTeam, glGA(glGlobal.RTSGame).id, mThisGame2)


        For a = 1 To glDefDB.Count - 1
            If glDefDB(a).sName = "Miller" Then a = a
            If glDefDB(a).Team = sTeam Then
                If glDefDB(a).CrossSkill = 0 Then
                    If fIOQual(glDefDB(a).GIn, glDefDB(a).GOut) Then
                        AddNewGamePlayer(sWhich, a, False)
                        With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1)
                            If .GIn > glSeasonOpt.GamesPT Then .GIn = glSeasonOpt.GamesPT - 1
                            If .GOut > glSeasonOpt.GamesPT Then .GOut = glSeasonOpt.GamesPT - 1
                            ' fAdjustInj lowers the rating by the team games outside the player's
                            ' GIn-GOut window.
                            .InjRat = fAdjustInj(.InjRat, .GIn, .GOut, .Team)


                            ' The injury rating is capped below the season length. Example: 16
                            ' games caps it at 15.
                            If .InjRat >= glSeasonOpt.GamesPT Then .InjRat = glSeasonOpt.GamesPT - 1

                            ' As with offence, override or playoff turns any nonzero Injured entry
                            ' for this game into both injury flags.
                            If fOverrideInj() Or glSeasonOpt.Playoff = True Then
                                If .Injured(mThisGame) > 0 Then
                                    .InjNew_Inj = True
                                    .InjNew_Pre = True
                                End If
                            End If

                            If fOKToInjure(glDefDB(a).UID, sTeam, mThisGame) = False Then .InjRat = 0


                        End With

                    End If
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Sets each receiver's per-game usage on side sWhich. It raises EARRat when season production
    ''' meets EARFreq, spreads the scaled EARFreq into a whole per-game EARAI with a random extra,
    ''' scales CPG, and handles season-only receivers. Along the way it tracks TopWR, clears ZeroTE
    ''' and sets FL50. Every player's EARAI is added to mRun, receivers or not.
    ''' </summary>
    Public Sub SetupRecs(sWhich As Integer, bProfile As Boolean)

        Dim mMaxWH As Integer

        For mIndex = 1 To glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(sWhich).Players(mIndex)
                If .Rec.Pos > 0 Then


                    Dim bRemainBig As Boolean = False
                    Dim aStatID As Integer = glUIDDB(.UID).StatID
                    If aStatID > 0 And Not glSeasonOpt.HTH Then
                        ' Skipped under HTH. Example: EARFreq 10 with season stat slot 10 at 10 to
                        ' 15 raises EARRat by one unless it is already 5; 16 or more, above
                        ' Round(15), sets EARRat 6 and EARAI ends at 0.
                        If glPStats(aStatID).Data(10) >= .Rec.EARFreq Then
                            If .Rec.EARRat <> 5 Then .Rec.EARRat += 1
                            If glPStats(aStatID).Data(10) > System.Math.Round(.Rec.EARFreq * 1.5, 0) Then

                                .Rec.EARRat = 6
                                bRemainBig = True
                            End If
                        End If
                    End If

                    ' The games divisor falls back from the player's games to the team's Games,
                    ' then to the season length.
                    Dim mGames As Integer = .Games
                    If mGames = 0 Then mGames = glGame(glGlobal.RTSGame).Teams(sWhich).Games
                    If mGames = 0 Then mGames = glSeasonOpt.GamesPT
                    If .sName = "Moss" Then .sName = .sName

                    Dim mAttsRem As Integer = fAdjustAttVNew(.Rec.EARFreq, .GIn, .GOut, sWhich, .Games, False, .Team, .OnRoster, False)

                    ' EARAI is the whole per-game part and mAttsRem the leftover. Example: 30 over
                    ' 14 games gives EARAI 2, leftover 2.
                    .EARAI = Int(mAttsRem / mGames)

                    mAttsRem = mAttsRem - (.EARAI * mGames)


                    ' And binds tighter than Or, so one is added when fRand(GamesPT, 0) falls
                    ' below the leftover, when bProfile is set, or when EARAI is 0 and fRand(6, 0)
                    ' is 1. EARFreq must be above 0 in every case.
                    If .Rec.EARFreq > 0 Then If fRand(glSeasonOpt.GamesPT, 0) < mAttsRem Or bProfile Or (fRand(6, 0)) = 1 And .EARAI = 0 Then .EARAI += 1
                    If bRemainBig Then .EARAI = 0


                    If .sName = "Moss" Then .sName = .sName


                    Dim bNoInj As Boolean = False
                    Dim iPre As Integer = .Rec.CPG

                    Dim mIsLGRCPG1 As Boolean = False
                    ' The flag for CPG 1 with CPGAdd 1 is passed to fAdjustAttVNew as its last
                    ' argument.
                    If .Rec.CPG = 1 And .Rec.CPGAdd = 1 Then mIsLGRCPG1 = True


                    .Rec.CPG = fAdjustAttVNew(.Rec.CPG, .GIn, .GOut, sWhich, .Games, False, .Team, .OnRoster, mIsLGRCPG1)

                    ' When scaling lifts a CPG of 1 with CPGAdd 1 above 1, CPGAdd is cleared.
                    If .Rec.CPG > 1 Then
                        If iPre = 1 And .Rec.CPGAdd = 1 Then .Rec.CPGAdd = 0
                    End If


                    '2017
                    If iPre = 1 Then
                        If .Rec.CPGAdd = 1 Then
                            If .Rec.CPG > 1 Then
                                bNoInj = True
                                Dim iFrac As Integer = (.Rec.CPG / 2) * 10 Mod 10
                                .Rec.CPG = Int(.Rec.CPG / 2)
                                If iFrac > 0 Then If fRand(10, 0) <= iFrac Then .Rec.CPG += 1
                            End If
                        End If
                    End If


                    ' Any Rec.Pos 5 receiver clears ZeroTE, which GetDBTeamDB checks before adding
                    ' blocking tight ends.
                    If .Rec.Pos = 5 Then glGame(glGlobal.RTSGame).Teams(sWhich).ZeroTE = False

                    ' Injury ratings are adjusted only for players with a GIn or GOut set, then
                    ' capped below the season length.
                    If .GIn <> 0 Or .GOut <> 0 Then .InjRat = fAdjustInj(.InjRat, .GIn, .GOut, .Team)

                    If .InjRat >= glSeasonOpt.GamesPT Then .InjRat = glSeasonOpt.GamesPT - 1


                    If Not bNoInj Then


                        ' Season-only receivers get CPG 1. SeasonWR is set when fRand(GamesPT, 0)
                        ' exceeds the scaled CPG or bProfile is set. Example: 16 games and CPG 4
                        ' set it when the draw is above 4.
                        If .Rec.CPGS = 1 Then
                            If fRand(glSeasonOpt.GamesPT, 0) > .Rec.CPG Or bProfile Then
                                .Rec.CPG = 1 : .SeasonWR = True
                            Else
                                .Rec.CPG = 1
                            End If
                        ' CPG 1 with CPGAdd 1 keeps 1 and gets SeasonWR on a coin flip. Otherwise
                        ' CPGAdd 1 removes one catch on a coin flip, so CPG 5 ends as 4 or 5.
                        ElseIf .Rec.CPG = 1 And .Rec.CPGAdd = 1 Then
                            .Rec.CPG = 1
                            If fRand(2, 0) = 1 Or bProfile Then .SeasonWR = True
                        Else
                            If .Rec.CPGAdd = 1 Then If fRand(2, 0) = 1 Or bProfile Then .Rec.CPG -= 1
                        End If
                    End If


                    ' TopWR follows the highest CPG seen so far. On a tie, the later receiver
                    ' replaces it on a coin flip, or always under bProfile.
                    If .Rec.CPG > mMaxWH Then
                        mMaxWH = .Rec.CPG
                        glGame(glGlobal.RTSGame).Teams(sWhich).TopWR = mIndex
                    Else
                        If .Rec.CPG = mMaxWH Then
                            If fRand(2, 0) = 1 Or bProfile Then
                                mMaxWH = .Rec.CPG
                                glGame(glGlobal.RTSGame).Teams(sWhich).TopWR = mIndex
                            End If
                        End If
                    End If

                    ' Keeps Yds(1) no smaller than Yds(0).
                    If .Rec.Yds(1) < .Rec.Yds(0) Then .Rec.Yds(1) = .Rec.Yds(0)

                    ' A Rec.Pos 6 player who is not a runner sets FL50 for the team.
                    If .Rec.Pos = 6 And .RB.Pos = 0 Then glGame(glGlobal.RTSGame).Teams(sWhich).FL50 = True

                End If

                ' Outside the receiver check, so every player's EARAI adds to the run total.
                mRun = mRun + .EARAI


            End With
        Next
    End Sub


    Sub SetupRBs(sWhich As Integer, bProfile As Boolean)


        ' Set when one player matches an exact name, draft year, team alias and season. A second
        ' exactly matched player then has RPG forced to 8, but only if that player comes later in
        ' the list than the first.
        Dim bGurleyInj As Boolean = False


        For j = 1 To glGame(glGlobal.RTSGame).Players(sWhich).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(sWhich).Players(j)
                '2018 Todd Gurley
                If .sName = "Gurley" And .cName = "Todd" And .DraftYear = 2018 And glTeamDB(.Team).AKA = "LA Rams" And CDbl(glTeamDB(.Team).Year) = 2018 Then bGurleyInj = True

                If .RB.Pos > 0 Then

                    ' With AdjustIORatings, runners with equal inside and outside ratings are
                    ' split by 2: RB.Pos 1 and 2 lean inside and Pos 4 leans outside, so 10/10 at
                    ' Pos 1 becomes 12/8. Pos 3 is unchanged.
                    If glGlobalOpt.AdjustIORatings Then
                        If .RB.BaseRatI = .RB.BaseRatO Then
                            If .RB.Pos < 3 Then
                                .RB.BaseRatI += 2
                                .RB.BaseRatO -= 2
                            ElseIf .RB.Pos = 4 Then
                                .RB.BaseRatI -= 2
                                .RB.BaseRatO += 2
                            End If
                        End If
                    End If
                    ' Uses the side-split weather slot 1 from Teams(sWhich), unlike AdjustQB,
                    ' which reads glTeamDB.
                    If glSeasonOpt.Weather Then
                        .RB.BaseRat += glGame(glGlobal.RTSGame).Teams(sWhich).Weather(1)
                        .RB.BaseRatI += glGame(glGlobal.RTSGame).Teams(sWhich).Weather(1)
                        .RB.BaseRatO += glGame(glGlobal.RTSGame).Teams(sWhich).Weather(1)
                    End If

                    ' OldRPG keeps the pre-scaling carries, so bAddedCarries shows whether
                    ' fAdjustAttVNew or the special case changed them.
                    .OldRPG = .RB.RPG
                    .RB.RPG = fAdjustAttVNew(.RB.RPG, .GIn, .GOut, sWhich, .Games, False, .Team, .OnRoster, False)

                    '2018 C.J. Anderson
                    If .sName = "Anderson" And .cName = "C.J." And .DraftYear = 2018 And glTeamDB(.Team).AKA = "LA Rams" And CDbl(glTeamDB(.Team).Year) = 2018 Then
                        If bGurleyInj Then .RB.RPG = 8
                    End If


                    'RB.RPG, COMPARE TO PREVIOUS TO FIND OUT IF ANY LOAD
                    Dim bAddedCarries As Boolean = .RB.RPG <> .OldRPG

                    Dim iPre As Integer = .Rec.CPG
                    ' A player with both RB.Pos and Rec.Pos has Rec.CPG scaled here and again in
                    ' SetupRecs.
                    .Rec.CPG = fAdjustAttVNew(.Rec.CPG, .GIn, .GOut, sWhich, .Games, False, .Team, .OnRoster, False)


                    If .GIn <> 0 Or .GOut <> 0 Then .InjRat = fAdjustInj(.InjRat, .GIn, .GOut, .Team)

                    If .InjRat >= glSeasonOpt.GamesPT Then .InjRat = glSeasonOpt.GamesPT - 1


                    ' Season-only runners get RPG 1. They become WH 5 with SeasonRB when
                    ' fRand(GamesPT, 0) exceeds the scaled RPG, or under bProfile.
                    If .RB.RPGS = 1 Then
                        If fRand(glSeasonOpt.GamesPT, 0) > .RB.RPG Or bProfile Then
                            .RB.RPG = 1
                            .RB.WH = 5
                            .SeasonRB = True
                        Else
                            .RB.RPG = 1
                        End If
                    End If


                    ' MaxSY keeps the smallest RatTD among runners; AdjustQB also lowers it with
                    ' QB sneak ratings.
                    If .RB.RatTD < glGame(glGlobal.RTSGame).Teams(sWhich).MaxSY Then glGame(glGlobal.RTSGame).Teams(sWhich).MaxSY = .RB.RatTD

                    ' WH tiers are recomputed only when carries changed: 0-2 is 4, 3-8 is 3, 9-14
                    ' is 2, more is 1, and MrHill is always 1.
                    If bAddedCarries Then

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


                    If .sName = "Filipski" Then .sName = .sName
                    ' Receiving adjustments here cover runners who catch passes but have no
                    ' Rec.Pos; SetupRecs handles those with one.
                    If .Rec.CPG > 0 And .Rec.Pos = 0 Then
                        Dim bNoInj As Boolean = False
                        '2017
                        If iPre = 1 Then
                            If .Rec.CPGAdd = 1 Then
                                If .Rec.CPG > 1 Then
                                    bNoInj = True
                                    ' Halves CPG and keeps the half as a chance. Example: CPG 5
                                    ' gives 25 Mod 10 = 5, so CPG becomes 2, plus 1 when fRand(10,
                                    ' 0) is at most 5. Even values have no remainder.
                                    Dim iFrac As Integer = (.Rec.CPG / 2) * 10 Mod 10
                                    .Rec.CPG = Int(.Rec.CPG / 2)
                                    If iFrac > 0 Then If fRand(10, 0) <= iFrac Then .Rec.CPG += 1
                                End If
                            End If
                        End If

                        If Not bNoInj Then

                            ' Same season-only and CPGAdd handling as in SetupRecs, skipped when
                            ' the halving above ran.
                            If .Rec.CPGS = 1 Then
                                If fRand(glSeasonOpt.GamesPT, 0) > .Rec.CPG Or bProfile Then
                                    .Rec.CPG = 1 : .SeasonWR = True
                                Else
                                    .Rec.CPG = 1
                                End If
                            ElseIf .Rec.CPG = 1 And .Rec.CPGAdd = 1 Then
                                .Rec.CPG = 1
                                If fRand(2, 0) = 1 Or bProfile Then .SeasonWR = True
                            Else
                                If .Rec.CPGAdd = 1 Then If fRand(2, 0) = 1 Or bProfile Then .Rec.CPG -= 1
                            End If
                        End If
                    End If

                    ' Only non-season runners' carries count toward mRun.
                    If .RB.RPGS = 0 Then mRun = mRun + .RB.RPG
                    If .Rec.Yds(1) < .Rec.Yds(0) Then .Rec.Yds(1) = .Rec.Yds(0)
                End If
            End With
        Next

        ' Option passing is re-rated only outside exhibition, since it reads season stats.
        If Not glSeasonOpt.Exhibition Then AdjustOptionPass(sWhich)
    End Sub


    ''' <summary>
    ''' For each option runner (OptionF above 0) whose season stat slot 2 exceeds OptionF, sets
    ''' OptionY to 5 and OptionP to 1. Players without a StatID read 0 and are left unchanged.
    ''' </summary>
    Sub AdjustOptionPass(sT As Integer)

        For j = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(j)

                Dim mOptF As Integer = .RB.OptionF

                If mOptF > 0 Then
                    Dim mTemp As Integer = glUIDDB(.UID).StatID
                    If mTemp > 0 Then mTemp = glPStats(mTemp).Data(2)

                    If mTemp > mOptF Then
                        .RB.OptionY = 5
                        .RB.OptionP = 1
                    End If
                End If

            End With
        Next

    End Sub


    ''' <summary>
    ''' Counts team sWhich's scheduled games and those inside the sIN-sOUT window (sOUT 0 means
    ''' open-ended). The rating drops by the games outside the window and is clamped to 0..total.
    ''' Example: 16 weekly games, sIN 5, sOUT 0 gives 12 inside, so a rating of 6 becomes 2.
    ''' </summary>
    Function fAdjustInj(ByRef sInj As Integer, sIN As Integer, sOUT As Integer, sWhich As Integer) As Integer
        'ADJUST FOR GIn AND GOut
        '2007 CAT 2 INJURY
        Dim mGamesAdj As Integer, mGames As Integer
        For i = 1 To glScheduleDB.Count - 1
            If glScheduleDB(i).t(0) = sWhich Or glScheduleDB(i).t(1) = sWhich Then
                mGames += 1
                ' An sIN of 0 passes for every week, so only sOUT limits the window then.
                If sIN <= glScheduleDB(i).Week Then
                    If sOUT >= glScheduleDB(i).Week Or sOUT = 0 Then mGamesAdj += 1
                End If
            End If
        Next i
        fAdjustInj = sInj - (mGames - mGamesAdj)
        If fAdjustInj < 0 Then fAdjustInj = 0
        If fAdjustInj > mGames Then fAdjustInj = mGames
        'END OF INJURY PROOFING
    End Function


    ''' <summary>
    ''' Adjusts one loaded QB: interception cuts for reduced or absent defensive backs, weather,
    ''' season stats, the Kneel bonus, MaxSY, and season-rate attempts. It then adds the QB's
    ''' attempts and runs to mPass, mRun and mNoAtts. LoadPlayersO calls it right after AddSort.
    ''' </summary>
    Sub AdjustQB(ByVal pID As Integer, sWhich As Integer, bProfile As Boolean)
        With glGame(glGlobal.RTSGame).Players(sWhich).Players(pID)


            ' Interceptions drop 0.6 with ReducedxDB or NoDB, and NoDB takes a further 0.2, so 0.8
            ' in all.
            If glSeasonOpt.ReducedxDB Or glSeasonOpt.NoDB Then
                .QB.Intercept -= 0.6
                If glSeasonOpt.NoDB Then .QB.Intercept -= 0.2
            End If

            ' Weather comes from glTeamDB. PC(3) to PC(5) get slot 2, PC(2) gets slots 2 and 3,
            ' PC(1) gets slots 2 and 4, and slot 5 lowers interceptions.
            If glSeasonOpt.Weather Then
                .QBRB.Runs += glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(1)
                .QB.PC(5) += glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(2)
                .QB.PC(4) += glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(2)
                .QB.PC(3) += glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(2)
                .QB.PC(2) += glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(2) + glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(3)
                .QB.PC(1) += glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(2) + glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(4)
                .QB.Intercept -= glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(5)
            Else
                ' With weather off, slots 1 to 5 of the team's database row are written to 0,
                ' changing glTeamDB itself, not just this game.
                glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(1) = 0
                glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(2) = 0
                glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(3) = 0
                glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(4) = 0
                glTeamDB(glGame(glGlobal.RTSGame).Teams(sWhich).ID).Weather(5) = 0
            End If

            ' Season yards and attempts come from stat slots 4 and 2, outside exhibition only.
            If glSeasonOpt.Exhibition = False Then
                If glUIDDB(.UID).StatID > 0 Then
                    .SeasonYds = glPStats(glUIDDB(.UID).StatID).Data(4)
                    .SeasonAtts = glPStats(glUIDDB(.UID).StatID).Data(2)
                End If
            End If


            If glSeasonRules.Kneel Then
                .RB.BaseRat += 1
                .RB.Rat += 1
            End If

            ' Sneak rating can lower the team's MaxSY, as RatTD does in SetupRBs.
            If .QBRB.Sneak < glGame(glGlobal.RTSGame).Teams(sWhich).MaxSY Then glGame(glGlobal.RTSGame).Teams(sWhich).MaxSY = .QBRB.Sneak


            ' Unlike the other loaders, GIn or GOut beyond the season resets to 0 here, which
            ' counts as unbounded below.
            If .GIn > glSeasonOpt.GamesPT Then .GIn = 0
            If .GOut > glSeasonOpt.GamesPT Then .GOut = 0

            ' mGames is the active game count. Example: 16 games with GIn 5 and GOut 12 gives 12,
            ' then 8; attempts of 20 become 20×16/8 = 40.
            Dim mGames As Integer = glSeasonOpt.GamesPT
            If .GIn > 0 Then mGames = mGames + 1 - .GIn
            If .GOut > 0 Then mGames = mGames - (glSeasonOpt.GamesPT - .GOut)

            If mGames > 0 Then .QB.ATTS = (.QB.ATTS * glSeasonOpt.GamesPT) / mGames

            ' ORun is RPG, less one on a coin flip when RPGAdd is 1, or always less one under
            ' bProfile.
            .ORun = .RB.RPG
            If .RB.RPGAdd = 1 Then If fRand(2, 0) = 1 Or bProfile Then .ORun -= 1


            'FOR PLAYER AI
            mPass += .QB.ATTS
            ' Only non-season QBs' runs count toward mRun. In college mode their carries also
            ' count toward mNoAtts.
            If .RB.RPGS = 0 Then mRun += .ORun
            mNoAtts += .QB.ATTS
            If glUserOpt.College And .RB.RPGS = 0 Then mNoAtts += .RB.RPG

        End With
    End Sub


    ''' <summary>
    ''' Appends a new c_PlayerStats to side iWhich with fresh sub-records. ID 0 leaves it otherwise
    ''' empty; GetDBTeamDB uses that for blocking tight ends. Off True copies from glPlayersDB row
    ''' ID, plus defensive data from glDefDB when the row has CrossDef. Off False copies from
    ''' glDefDB row ID. Each defensive starter found also raises the team's formation counts.
    ''' </summary>
    Sub AddNewGamePlayer(ByVal iWhich As Integer, ByVal ID As Integer, ByVal Off As Boolean)

        'ADD GAME PLAYER RECORD
        glGame(glGlobal.RTSGame).Players(iWhich).Players.Add(New c_PlayerStats)
        If Off Then
            With glGame(glGlobal.RTSGame).Players(iWhich).Players(glGame(glGlobal.RTSGame).Players(iWhich).Players.Count - 1)
                .QB = New c_QBDB
                .QBRB = New c_QBRBDB
                .RB = New c_RBDB
                .Rec = New c_WRDB
                .K = New c_KDB
                .P = New c_PDB
                .KR = New c_KRDB
                .PR = New c_PRDB
                .Def = New c_DefDB
                If ID > 0 Then
                    .OffID = ID
                    .OnRoster = glPlayersDB(ID).OnRoster
                    .id = glPlayersDB(ID).id
                    If .id > glPlayersDB.Count - 1 Then .id = .id
                    .UID = glPlayersDB(ID).UID
                    .Team = glPlayersDB(ID).Team
                    .sName = glPlayersDB(ID).sName
                    If .sName = "Quinn" Then ID = ID
                    .cName = glPlayersDB(ID).cName
                    .Age = glPlayersDB(ID).Age
                    .InjThisSeason = glPlayersDB(ID).InjThisSeason
                    ' Injured covers 21 entries (0 to 20) and the real stat arrays 71 (0 to 70).
                    For n = 0 To 20
                        .Injured(n) = glPlayersDB(ID).Injured(n)
                    Next
                    For n = 0 To 70
                        .RealStatsT(n) = glPlayersDB(ID).RealStatsT(n)
                        .RealStatsS(n) = glPlayersDB(ID).RealStatsS(n)
                    Next

                    .DraftYear = glPlayersDB(ID).DraftYear
                    .InjRat = glPlayersDB(ID).InjRat
                    .InjThisSeason = glPlayersDB(ID).InjThisSeason
                    .GIn = glPlayersDB(ID).GIn
                    .Rest = glPlayersDB(ID).Rest
                    .GOut = glPlayersDB(ID).GOut
                    .Games = glPlayersDB(ID).Games
                    .DV = glPlayersDB(ID).DV
                    .PV = glPlayersDB(ID).PV
                    .QB.MrHill = glPlayersDB(ID).QB.MrHill
                    .QB.ATTS = glPlayersDB(ID).QB.ATTS
                    .QB.Audible = glPlayersDB(ID).QB.Audible
                    .QB.BaseATT = glPlayersDB(ID).QB.BaseATT
                    .QB.BaseHUR = glPlayersDB(ID).QB.BaseHUR
                    .QB.Clutch = glPlayersDB(ID).QB.Clutch
                    .QB.DownField = glPlayersDB(ID).QB.DownField
                    .QB.DV = glPlayersDB(ID).QB.DV
                    .QB.Fumble = glPlayersDB(ID).QB.Fumble
                    .QB.HUR = glPlayersDB(ID).QB.HUR
                    .QB.Intercept = glPlayersDB(ID).QB.Intercept
                    .QB.IsQB = glPlayersDB(ID).QB.IsQB
                    .QB.LML = glPlayersDB(ID).QB.LML
                    .QB.PC(1) = glPlayersDB(ID).QB.PC(1)
                    .QB.PC(2) = glPlayersDB(ID).QB.PC(2)
                    .QB.PC(3) = glPlayersDB(ID).QB.PC(3)
                    .QB.PC(4) = glPlayersDB(ID).QB.PC(4)
                    .QB.PC(5) = glPlayersDB(ID).QB.PC(5)
                    .QB.PV = glPlayersDB(ID).QB.PV
                    .QB.Role = glPlayersDB(ID).QB.Role
                    .QB.RZP = glPlayersDB(ID).QB.RZP
                    .QB.Sack = glPlayersDB(ID).QB.Sack
                    .QB.SCR = glPlayersDB(ID).QB.SCR
                    .QB.UseSacks = glPlayersDB(ID).QB.UseSacks
                    .QB.PVBase = glPlayersDB(ID).QB.PVBase


                    .QBRB.Runs = glPlayersDB(ID).QBRB.Runs
                    .QBRB.Sneak = glPlayersDB(ID).QBRB.Sneak
                    .RB.BaseRat = glPlayersDB(ID).RB.BaseRat
                    .RB.BaseRatI = glPlayersDB(ID).RB.BaseRatI
                    .RB.BaseRatO = glPlayersDB(ID).RB.BaseRatO
                    .RB.BaseRPG = glPlayersDB(ID).RB.BaseRPG
                    .RB.BaseRPGAdd = glPlayersDB(ID).RB.BaseRPGAdd
                    .RB.Block = glPlayersDB(ID).RB.Block
                    .RB.Fumble = glPlayersDB(ID).RB.Fumble
                    .RB.FumbRat = glPlayersDB(ID).RB.FumbRat
                    .RB.LGR = glPlayersDB(ID).RB.LGR
                    .RB.LGRD = glPlayersDB(ID).RB.LGRD
                    .RB.OptionF = glPlayersDB(ID).RB.OptionF
                    .RB.OptionP = glPlayersDB(ID).RB.OptionP
                    .RB.OptionY = glPlayersDB(ID).RB.OptionY
                    .RB.Pos = glPlayersDB(ID).RB.Pos
                    .RB.PV = glPlayersDB(ID).RB.PV
                    .RB.PVR = glPlayersDB(ID).RB.PVR
                    .RB.PVRec = glPlayersDB(ID).RB.PVRec
                    .RB.Rat = glPlayersDB(ID).RB.Rat
                    .RB.RatA = glPlayersDB(ID).RB.RatA
                    .RB.RatI = glPlayersDB(ID).RB.RatI
                    .RB.RatO = glPlayersDB(ID).RB.RatO
                    .RB.RatTD = glPlayersDB(ID).RB.RatTD
                    .RB.RPG = glPlayersDB(ID).RB.RPG
                    .RB.RPGAdd = glPlayersDB(ID).RB.RPGAdd
                    .RB.RPGS = glPlayersDB(ID).RB.RPGS
                    .RB.WH = glPlayersDB(ID).RB.WH

                    .Rec.BaseCPG = glPlayersDB(ID).Rec.BaseCPG
                    .Rec.BaseCPGAdd = glPlayersDB(ID).Rec.BaseCPGAdd
                    .Rec.CPG = glPlayersDB(ID).Rec.CPG
                    .Rec.CPGAdd = glPlayersDB(ID).Rec.CPGAdd
                    .Rec.CPGS = glPlayersDB(ID).Rec.CPGS
                    .Rec.DV = glPlayersDB(ID).Rec.DV
                    .Rec.EARFreq = glPlayersDB(ID).Rec.EARFreq
                    .Rec.EARPlus = glPlayersDB(ID).Rec.EARPlus
                    .Rec.EARRat = glPlayersDB(ID).Rec.EARRat
                    .Rec.LGR = glPlayersDB(ID).Rec.LGR
                    .Rec.PCRL = glPlayersDB(ID).Rec.PCRL
                    .Rec.PCRS = glPlayersDB(ID).Rec.PCRS
                    .Rec.Pos = glPlayersDB(ID).Rec.Pos
                    .Rec.PRR = glPlayersDB(ID).Rec.PRR
                    .Rec.PV = glPlayersDB(ID).Rec.PV
                    .Rec.RZPlus = glPlayersDB(ID).Rec.RZPlus
                    .Rec.RZRat = glPlayersDB(ID).Rec.RZRat
                    .Rec.YAC = glPlayersDB(ID).Rec.YAC
                    .Rec.Yds(0) = glPlayersDB(ID).Rec.Yds(0)
                    .Rec.Yds(1) = glPlayersDB(ID).Rec.Yds(1)
                    .Rec.YDSPM = glPlayersDB(ID).Rec.YDSPM


                    .K.AIRating = glPlayersDB(ID).K.AIRating
                    .K.BaseFG_Att = glPlayersDB(ID).K.BaseFG_Att
                    .K.BaseKO_Att = glPlayersDB(ID).K.BaseKO_Att
                    .K.BaseXP_Att = glPlayersDB(ID).K.BaseXP_Att
                    .K.DV = glPlayersDB(ID).K.DV
                    .K.FG_Att = glPlayersDB(ID).K.FG_Att
                    .K.Fumble = glPlayersDB(ID).K.Fumble
                    .K.KO_Att = glPlayersDB(ID).K.KO_Att
                    .K.KOR = glPlayersDB(ID).K.KOR
                    .K.LNG = glPlayersDB(ID).K.LNG
                    .K.PV = glPlayersDB(ID).K.PV
                    .K.R30 = glPlayersDB(ID).K.R30
                    .K.TB = glPlayersDB(ID).K.TB
                    .K.XP = glPlayersDB(ID).K.XP
                    .K.XP_Att = glPlayersDB(ID).K.XP_Att
                    .K.PVBase = glPlayersDB(ID).K.PVBase


                    .P.AIRating = glPlayersDB(ID).P.AIRating
                    .P.BaseP_Att = glPlayersDB(ID).P.BaseP_Att
                    .P.Blk = glPlayersDB(ID).P.Blk
                    .P.DV = glPlayersDB(ID).P.DV
                    .P.FakeFreq = glPlayersDB(ID).P.FakeFreq
                    .P.FakeRat = glPlayersDB(ID).P.FakeRat
                    .P.Fumble = glPlayersDB(ID).P.Fumble
                    .P.LG = glPlayersDB(ID).P.LG
                    .P.P_Att = glPlayersDB(ID).P.P_Att
                    .P.PR = glPlayersDB(ID).P.PR
                    .P.PV = glPlayersDB(ID).P.PV
                    .P.Rating = glPlayersDB(ID).P.Rating
                    .P.PVBase = glPlayersDB(ID).P.PVBase


                    .KR.AIRating = glPlayersDB(ID).KR.AIRating
                    .KR.BaseKR_Att = glPlayersDB(ID).KR.BaseKR_Att
                    .KR.DV = glPlayersDB(ID).KR.DV
                    .KR.Fumble = glPlayersDB(ID).KR.Fumble
                    .KR.KR_Att = glPlayersDB(ID).KR.KR_Att
                    .KR.LGR = glPlayersDB(ID).KR.LGR
                    .KR.LGRD = glPlayersDB(ID).KR.LGRD
                    .KR.PV = glPlayersDB(ID).KR.PV
                    .KR.Rat = glPlayersDB(ID).KR.Rat
                    .KR.TD = glPlayersDB(ID).KR.TD
                    .KR.PVBase = glPlayersDB(ID).KR.PVBase


                    .PR.AIRating = glPlayersDB(ID).PR.AIRating
                    .PR.BasePR_Att = glPlayersDB(ID).PR.BasePR_Att
                    .PR.DV = glPlayersDB(ID).PR.DV
                    .PR.fc = glPlayersDB(ID).PR.fc
                    .PR.Fumble = glPlayersDB(ID).PR.Fumble
                    .PR.LGR = glPlayersDB(ID).PR.LGR
                    .PR.LGRD = glPlayersDB(ID).PR.LGRD
                    .PR.PR_Att = glPlayersDB(ID).PR.PR_Att
                    .PR.PV = glPlayersDB(ID).PR.PV
                    .PR.Rat = glPlayersDB(ID).PR.Rat
                    .PR.TD = glPlayersDB(ID).PR.TD
                    .PR.PVBase = glPlayersDB(ID).PR.PVBase

                    If glPlayersDB(ID).sName = "Quinn" Then ID = ID

                    ' CrossDef links the offensive row to a glDefDB row, whose index becomes
                    ' DefID; FixQBDef later clears it when the UIDs differ.
                    If glPlayersDB(ID).CrossDef > 0 Then
                        .DefID = glPlayersDB(ID).CrossDef
                        .Def.AIRating = glDefDB(glPlayersDB(ID).CrossDef).Def.AIRating
                        .Def.DefPos = glDefDB(glPlayersDB(ID).CrossDef).Def.DefPos
                        .Def.DVD = glDefDB(glPlayersDB(ID).CrossDef).Def.DVD
                        .Def.DVO = glDefDB(glPlayersDB(ID).CrossDef).Def.DVO
                        .Def.Fumble = glDefDB(glPlayersDB(ID).CrossDef).Def.Fumble
                        .Def.IntDef = glDefDB(glPlayersDB(ID).CrossDef).Def.IntDef
                        .Def.IntNum = glDefDB(glPlayersDB(ID).CrossDef).Def.IntNum
                        .Def.IntRat = glDefDB(glPlayersDB(ID).CrossDef).Def.IntRat
                        .Def.KeyOff = glDefDB(glPlayersDB(ID).CrossDef).Def.KeyOff
                        .Def.KeyDef = glDefDB(glPlayersDB(ID).CrossDef).Def.KeyDef
                        .Def.KeyPos(0) = glDefDB(glPlayersDB(ID).CrossDef).Def.KeyPos(0)
                        .Def.KeyPos(1) = glDefDB(glPlayersDB(ID).CrossDef).Def.KeyPos(1)
                        .Def.KeyPos(2) = glDefDB(glPlayersDB(ID).CrossDef).Def.KeyPos(2)
                        .Def.KeyPos(3) = glDefDB(glPlayersDB(ID).CrossDef).Def.KeyPos(3)
                        .Def.KeyPos(4) = glDefDB(glPlayersDB(ID).CrossDef).Def.KeyPos(4)
                        .Def.KeyPos(5) = glDefDB(glPlayersDB(ID).CrossDef).Def.KeyPos(5)
                        .Def.KeyPos(6) = glDefDB(glPlayersDB(ID).CrossDef).Def.KeyPos(6)
                        .Def.KeyPos(7) = glDefDB(glPlayersDB(ID).CrossDef).Def.KeyPos(7)
                        .Def.LPCDef = glDefDB(glPlayersDB(ID).CrossDef).Def.LPCDef
                        .Def.MPCDef = glDefDB(glPlayersDB(ID).CrossDef).Def.MPCDef
                        .Def.OffPos = glDefDB(glPlayersDB(ID).CrossDef).Def.OffPos
                        .Def.PCDef = glDefDB(glPlayersDB(ID).CrossDef).Def.PCDef
                        .Def.Penalty = glDefDB(glPlayersDB(ID).CrossDef).Def.Penalty
                        .Def.PROff = glDefDB(glPlayersDB(ID).CrossDef).Def.PROff
                        .Def.PVD = glDefDB(glPlayersDB(ID).CrossDef).Def.PVD
                        .Def.PVO = glDefDB(glPlayersDB(ID).CrossDef).Def.PVO
                        .Def.RunDef = glDefDB(glPlayersDB(ID).CrossDef).Def.RunDef
                        .Def.RunOff = glDefDB(glPlayersDB(ID).CrossDef).Def.RunOff
                        .Def.SackDef = glDefDB(glPlayersDB(ID).CrossDef).Def.SackDef
                        .Def.SackNum = glDefDB(glPlayersDB(ID).CrossDef).Def.SackNum
                        .Def.Star(0) = glDefDB(glPlayersDB(ID).CrossDef).Def.Star(0)
                        .Def.Starter(0) = glDefDB(glPlayersDB(ID).CrossDef).Def.Starter(0)
                        .Def.Star(1) = glDefDB(glPlayersDB(ID).CrossDef).Def.Star(1)
                        .Def.Starter(1) = glDefDB(glPlayersDB(ID).CrossDef).Def.Starter(1)
                        ' Starter(1) nonzero at DefPos 15-17 adds to DLFormation, 18-20 to
                        ' LBFormation and above 20 to DBFormation; SetOLDStarters balances these
                        ' to 11.
                        If .Def.Starter(1) And (.Def.DefPos > 14) And (.Def.DefPos < 18) Then glGame(glGlobal.RTSGame).Teams(iWhich).DLFormation += 1
                        If .Def.Starter(1) And (.Def.DefPos > 17) And (.Def.DefPos < 21) Then glGame(glGlobal.RTSGame).Teams(iWhich).LBFormation += 1
                        If .Def.Starter(1) And (.Def.DefPos > 20) Then glGame(glGlobal.RTSGame).Teams(iWhich).DBFormation += 1

                        ' The linked defensive row overrides the injury count only when nonzero,
                        ' and copies only nonzero Injured entries, so its blanks keep the
                        ' offensive values.
                        If glDefDB(glPlayersDB(ID).CrossDef).InjThisSeason > 0 Then .InjThisSeason = glDefDB(glPlayersDB(ID).CrossDef).InjThisSeason
                        For x = 0 To 20
                            If glDefDB(glPlayersDB(ID).CrossDef).Injured(x) Then
                                .Injured(x) = glDefDB(glPlayersDB(ID).CrossDef).Injured(x)
                            End If
                        Next

                    End If

                    ' Keeps the database RPG, CPG and PRR, since SetupRBs, SetupRecs and
                    ' LoadPlayersO overwrite the working values.
                    .OriginalRPG = .RB.RPG
                    .OriginalCPG = .Rec.CPG
                    .OriginalPRR = .Rec.PRR

                End If
            End With
        Else
            With glGame(glGlobal.RTSGame).Players(iWhich).Players(glGame(glGlobal.RTSGame).Players(iWhich).Players.Count - 1)
                .QB = New c_QBDB
                .QBRB = New c_QBRBDB
                .RB = New c_RBDB
                .Rec = New c_WRDB
                .K = New c_KDB
                .P = New c_PDB
                .KR = New c_KRDB
                .PR = New c_PRDB
                .Def = New c_DefDB
                If ID > 0 Then
                    .id = glDefDB(ID).id
                    .UID = glDefDB(ID).UID
                    .Team = glDefDB(ID).Team
                    .sName = glDefDB(ID).sName
                    .cName = glDefDB(ID).cName
                    .Age = glDefDB(ID).Age
                    .InjThisSeason = glDefDB(ID).InjThisSeason
                    ' Defensive-only players have DefID but no OffID, so FixQBDef leaves them
                    ' alone.
                    .DefID = ID
                    For n = 0 To 20
                        .Injured(n) = glDefDB(ID).Injured(n)
                    Next
                    For n = 0 To 70
                        .RealStatsT(n) = glDefDB(ID).RealStatsT(n)
                        .RealStatsS(n) = glDefDB(ID).RealStatsS(n)
                    Next

                    .DraftYear = glDefDB(ID).DraftYear
                    .InjRat = glDefDB(ID).InjRat
                    .InjThisSeason = glDefDB(ID).InjThisSeason
                    .GIn = glDefDB(ID).GIn
                    .Rest = glDefDB(ID).Rest
                    .GOut = glDefDB(ID).GOut
                    .Games = glDefDB(ID).Games
                    .DV = glDefDB(ID).DV
                    .PV = glDefDB(ID).PV


                    .Def.AIRating = glDefDB(ID).Def.AIRating
                    .Def.DefPos = glDefDB(ID).Def.DefPos
                    .Def.DVD = glDefDB(ID).Def.DVD
                    .Def.DVO = glDefDB(ID).Def.DVO
                    .Def.Fumble = glDefDB(ID).Def.Fumble
                    .Def.IntDef = glDefDB(ID).Def.IntDef
                    .Def.IntNum = glDefDB(ID).Def.IntNum
                    .Def.IntRat = glDefDB(ID).Def.IntRat
                    .Def.KeyOff = glDefDB(ID).Def.KeyOff
                    .Def.KeyDef = glDefDB(ID).Def.KeyDef
                    .Def.KeyPos(0) = glDefDB(ID).Def.KeyPos(0)
                    .Def.KeyPos(1) = glDefDB(ID).Def.KeyPos(1)
                    .Def.KeyPos(2) = glDefDB(ID).Def.KeyPos(2)
                    .Def.KeyPos(3) = glDefDB(ID).Def.KeyPos(3)
                    .Def.KeyPos(4) = glDefDB(ID).Def.KeyPos(4)
                    .Def.KeyPos(5) = glDefDB(ID).Def.KeyPos(5)
                    .Def.KeyPos(6) = glDefDB(ID).Def.KeyPos(6)
                    .Def.KeyPos(7) = glDefDB(ID).Def.KeyPos(7)
                    .Def.LPCDef = glDefDB(ID).Def.LPCDef
                    .Def.MPCDef = glDefDB(ID).Def.MPCDef
                    .Def.OffPos = glDefDB(ID).Def.OffPos
                    .Def.PCDef = glDefDB(ID).Def.PCDef
                    .Def.Penalty = glDefDB(ID).Def.Penalty
                    .Def.PROff = glDefDB(ID).Def.PROff
                    .Def.PVD = glDefDB(ID).Def.PVD
                    .Def.PVO = glDefDB(ID).Def.PVO
                    .Def.RunDef = glDefDB(ID).Def.RunDef
                    .Def.RunOff = glDefDB(ID).Def.RunOff
                    .Def.SackDef = glDefDB(ID).Def.SackDef
                    .Def.SackNum = glDefDB(ID).Def.SackNum
                    .Def.Star(0) = glDefDB(ID).Def.Star(0)
                    .Def.Starter(0) = glDefDB(ID).Def.Starter(0)
                    .Def.Star(1) = glDefDB(ID).Def.Star(1)
                    .Def.Starter(1) = glDefDB(ID).Def.Starter(1)
                    If .Def.Starter(1) And (.Def.DefPos > 14) And (.Def.DefPos < 18) Then glGame(glGlobal.RTSGame).Teams(iWhich).DLFormation += 1
                    If .Def.Starter(1) And (.Def.DefPos > 17) And (.Def.DefPos < 21) Then glGame(glGlobal.RTSGame).Teams(iWhich).LBFormation += 1
                    If .Def.Starter(1) And (.Def.DefPos > 20) Then glGame(glGlobal.RTSGame).Teams(iWhich).DBFormation += 1

                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Reports whether a player's GIn-GOut window covers the current game. sReset, exhibitions and
    ''' tournaments always pass. Playoffs pass only with GOut 0. Otherwise GIn must be at most the
    ''' week and GOut 0 or at least the week, so week 8 with GIn 3 and GOut 7 fails.
    ''' </summary>
    Function fIOQual(sIN As Integer, sOUT As Integer, Optional sReset As Boolean = False) As Boolean

        fIOQual = False

        If sReset Then fIOQual = True : Exit Function
        If glSeasonOpt.Exhibition Or glSeasonOpt.Tourney Then fIOQual = True : Exit Function

        If glSeasonOpt.Playoff Then
            If sOUT = 0 Then fIOQual = True
            Exit Function
        End If

        If sIN <= glScheduleDB(glGA(glGlobal.RTSGame).id).Week Then
            If sOUT = 0 Or sOUT >= glScheduleDB(glGA(glGlobal.RTSGame).id).Week Then
                fIOQual = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs on both loaded sides. Under DraftRP it lifts QB HUR ratings. For each side it then
    ''' picks the QB (and quarter QBs), punter, kickers and returners, totals runner carries into
    ''' NoRatt, and adjusts RF. The order matters: SetKicker copies Punt into OPunt, so SetPunter
    ''' must come first.
    ''' </summary>
    Public Sub SetPlayers()

        Dim i As Integer

        ' Each side's HUR range covers QBs with more than 2 attempts; minimums start at 200 so the
        ' first QB found sets them.
        If glSeasonOpt.DraftRP Then
            Dim mMin(1) As Integer, mMax(1) As Integer
            mMin(0) = 200 : mMin(1) = 200
            For i = 0 To 1
                For ii = 1 To glGame(glGlobal.RTSGame).Teams(i).QBNos.Count - 1
                    Dim qbTemp As c_PlayerStats = glGame(glGlobal.RTSGame).Players(i).Players(glGame(glGlobal.RTSGame).Teams(i).QBNos(ii))
                    If qbTemp.QB.ATTS > 2 Then
                        If qbTemp.QB.HUR > mMax(i) Then mMax(i) = qbTemp.QB.HUR
                        If qbTemp.QB.HUR < mMin(i) Then mMin(i) = qbTemp.QB.HUR
                    End If
                Next
            Next


            Dim mDiff(1) As Integer, mDiff2 As Integer
            mDiff(0) = -99 : mDiff(1) = -99
            ' A side whose lowest HUR is under 75 gets a lift to 75, capped so the other side's
            ' best plus the lift stays at most 96. Example: side 0 minimum 70 and side 1 maximum
            ' 94 give 5, capped to 2.
            If mMin(0) < 75 Then mDiff(0) = 75 - mMin(0) : If mMax(1) + mDiff(0) > 96 Then mDiff(0) = 96 - mMax(1)
            If mMin(1) < 75 Then mDiff(1) = 75 - mMin(1) : If mMax(0) + mDiff(1) > 96 Then mDiff(1) = 96 - mMax(0)

            ' -99 marks a side needing no lift. When both need one, the larger lift is used, and
            ' it is added to qualifying QBs on both sides.
            If mDiff(0) <> -99 Or mDiff(1) <> -99 Then
                If mDiff(0) <> -99 And mDiff(1) = -99 Then
                    mDiff2 = mDiff(0)
                ElseIf mDiff(0) = -99 AndAlso mDiff(1) <> -99 Then
                    mDiff2 = mDiff(1)
                Else
                    mDiff2 = mDiff(0) : If mDiff(1) > mDiff2 Then mDiff2 = mDiff(1)
                End If
                For i = 0 To 1
                    For ii = 1 To glGame(glGlobal.RTSGame).Teams(i).QBNos.Count - 1
                        Dim qbTemp As c_PlayerStats = glGame(glGlobal.RTSGame).Players(i).Players(glGame(glGlobal.RTSGame).Teams(i).QBNos(ii))
                        If qbTemp.QB.ATTS > 2 Then qbTemp.QB.HUR += mDiff2
                    Next
                Next
            End If


        End If

        For i = 0 To 1
            SetQB(i)

            ' Quarter-by-quarter QBs are set only for teams flagged QBByQtr 1, after SetQB has
            ' chosen the starter.
            If glTeamDB(glGame(glGlobal.RTSGame).Teams(i).ID).QBByQtr = 1 Then SetQBbyQtr(i)

            ' OQB keeps the starter chosen here.
            glGame(glGlobal.RTSGame).OQB(i) = glGame(glGlobal.RTSGame).QB(i)
            SetPunter(i)
            SetKicker(i)
            SetRet(i)

            ' NoRatt sums non-season runners' RPG.
            For j = 1 To glGame(glGlobal.RTSGame).Teams(i).RBNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(i).Players(glGame(glGlobal.RTSGame).Teams(i).RBNos(j))
                    If .RB.RPGS = 0 Then glGame(glGlobal.RTSGame).NoRatt(i) += .RB.RPG
                End With
            Next


            With glGame(glGlobal.RTSGame).Teams(i)
                ' RF is adjusted by the team's RCAdj and the opponent's DefRCAdj, then replaced by
                ' fGetRF for Draft teams or pro DraftRP seasons.
                .RF += glTeamDB(.ID).RCAdj + glTeamDB(glGame(glGlobal.RTSGame).Teams(1 - i).ID).DefRCAdj
                If glTeamDB(.ID).Draft Or (glSeasonOpt.DraftRP And Not glUserOpt.College) Then .RF = fGetRF(i)
            End With
        Next
        ' UseXDB is True unless the season uses ReducedxDB.
        glGame(glGlobal.RTSGame).UseXDB = Not glSeasonOpt.ReducedxDB


    End Sub


    ''' <summary>
    ''' Derives a run frequency from player values and also sets the team's Type. It compares the
    ''' average RB value over the top carriers with a blend of the QB's PVBase and the
    ''' catch-weighted receiver value. Needs .QB(sT) already set by SetQB and skips injured players.
    ''' </summary>
    Public Function fGetRF(sT As Integer) As Integer

        Dim mRet As Integer

        With glGame(glGlobal.RTSGame)

            Dim i As Integer
            Dim mRB() As Single, mPC As Single, mAliPcRBrz As Single, mAliRBrz() As Single
            ReDim mRB(0) : Dim mFlRB() As Single, mFlRBrz() As Single : ReDim mFlRBrz(0), mFlRB(0), mAliRBrz(0)
            Dim j As Integer, mNoGame As Integer, mNoPGame As Integer, bDone As Boolean, mVal As Single, mSwap As Single

            mPC = .Players(sT).Players(.QB(sT)).QB.PVBase

            For i = 1 To .Players(sT).Players.Count - 1
                With .Players(sT).Players(i)
                    If .InjNew_Inj = False Then
                        If .UID > 0 Then

                            ' Non-season runners add carries × 1.2 and RB.PV. Receivers add CPG
                            ' (less 0.5 with CPGAdd) and Rec.PV, if CPGS is 0, the value is
                            ' positive, and PRR is under 3 or the player is not a runner.
                            If .RB.RPGS = 0 And .RB.Pos > 0 Then
                                mNoGame += 1
                                ReDim Preserve mRB(mNoGame), mFlRB(mNoGame)
                                mRB(mNoGame) = .RB.RPG * 1.2
                                mFlRB(mNoGame) = .RB.PV
                            End If

                            mAliPcRBrz = .Rec.CPG : If .Rec.CPGAdd <> 0 Then mAliPcRBrz -= 0.5
                            If .Rec.CPGS = 0 And mAliPcRBrz > 0 Then
                                If .Rec.PRR < 3 Or .RB.Pos = 0 Then
                                    mNoPGame += 1
                                    ReDim Preserve mFlRBrz(mNoPGame), mAliRBrz(mNoPGame)
                                    mAliRBrz(mNoPGame) = mAliPcRBrz
                                    mFlRBrz(mNoPGame) = .Rec.PV
                                End If
                            End If
                        End If
                    End If
                End With
            Next i

            ' Both lists are bubble-sorted by value, highest first, moving the carries or catches
            ' with them.
            Do : bDone = True
                For j = 1 To mNoGame - 1
                    If mFlRB(j) < mFlRB(j + 1) Then
                        mSwap = mFlRB(j) : mFlRB(j) = mFlRB(j + 1) : mFlRB(j + 1) = mSwap
                        mSwap = mRB(j) : mRB(j) = mRB(j + 1) : mRB(j + 1) = mSwap
                        bDone = False
                    End If
                Next
            Loop While bDone = False
            Do : bDone = True
                For j = 1 To mNoPGame - 1
                    If mFlRBrz(j) < mFlRBrz(j + 1) Then
                        mSwap = mFlRBrz(j) : mFlRBrz(j) = mFlRBrz(j + 1) : mFlRBrz(j + 1) = mSwap
                        mSwap = mAliRBrz(j) : mAliRBrz(j) = mAliRBrz(j + 1) : mAliRBrz(j + 1) = mSwap
                        bDone = False
                    End If
                Next
            Loop While bDone = False


            Dim mRunTot As Single, i1 As Single
            mRunTot = 0.0 : mVal = 0.0
            i1 = 0.0

            ' Top runners are taken until carries reach 25; the check runs before adding, so the
            ' last one can pass 25.
            For j = 1 To mNoGame
                If mRunTot < 25 Then
                    i1 += mFlRB(j)
                    mRunTot += mRB(j)
                    mVal += 1
                Else
                    Exit For
                End If
            Next

            ' Carries short of 25 count as one extra runner valued 70 less 4 per carry short.
            ' Example: one RB with 24 carries and value 80 gives (80 + 66)/2 = 73.
            If mRunTot < 25 Then
                i1 = i1 + 70 - (25 - mRunTot) * 4
                mRunTot = 25
                mVal += 1
            End If

            Dim iPassTot As Single, iPassTot2 As Single
            iPassTot = 0.0 : iPassTot2 = 0.0

            ' Receivers are taken until catches reach 15, each value weighted by catches; any
            ' shortfall is filled at value 70.
            For j = 1 To mNoPGame
                If iPassTot < 15 Then
                    iPassTot2 += mFlRBrz(j) * mAliRBrz(j)
                    iPassTot += mAliRBrz(j)
                Else
                    Exit For
                End If
            Next

            If iPassTot < 15 Then
                iPassTot2 += 70 * (15 - iPassTot)
                iPassTot = 15
            End If


            i1 = i1 / mVal
            ' Example: receivers 6 catches at 90, 5 at 80 and 4 at 70 give 1220/15 = 81.33, and a
            ' QB PVBase of 75 gives mPC 78.17.
            mPC = (mPC + (iPassTot2 / iPassTot)) / 2

            ' The ratio sets Type: 1.3 or more is 1, 1.1 is 2, 0.9 is 3, 0.7 is 4, else 5.
            ' Example: 78.17/73 = 1.07 gives Type 3.
            mVal = Math.Round((mPC / i1), 2)
            If mVal >= 1.3 Then
                .Teams(sT).Type = 1
            ElseIf mVal >= 1.1 Then
                .Teams(sT).Type = 2
            ElseIf mVal >= 0.9 Then
                .Teams(sT).Type = 3
            ElseIf mVal >= 0.7 Then
                .Teams(sT).Type = 4
            Else
                .Teams(sT).Type = 5
            End If

            ' RF = 50 + (1 - ratio × 1.15) × 40, rounded and clamped to 40..60. Example: ratio
            ' 1.07 gives 40.78, so 41.
            mVal = 50 + (1 - (mVal * 1.15)) * 40
            mRet = Math.Round(mVal, 0)
            If mRet < 40 Then mRet = 40
            If mRet > 60 Then mRet = 60

        End With

        Return mRet

    End Function


    ''' <summary>
    ''' Chooses the punter by a random draw weighted by punt attempts among healthy punters,
    ''' restoring database attempts when none remain. If still none is chosen, the first injured
    ''' punter is cleared of injury and used.
    ''' </summary>
    Sub SetPunter(ByVal sT As Integer)

        'SET INITIAL
        Dim i As Integer, mAtt As Integer, mCtr As Integer, mRnd As Integer
        For i = 1 To glGame(glGlobal.RTSGame).Teams(sT).PuntNos.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).PuntNos(i))
                If .InjNew_Inj = False Then mAtt += .P.P_Att
            End With
        Next

        ' With zero healthy attempts, every punter, injured or not, gets BaseP_Att back before
        ' re-summing.
        If mAtt = 0 Then
            For i = 1 To glGame(glGlobal.RTSGame).Teams(sT).PuntNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).PuntNos(i))
                    .P.P_Att = .P.BaseP_Att
                End With
            Next
            For i = 1 To glGame(glGlobal.RTSGame).Teams(sT).PuntNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).PuntNos(i))
                    If .InjNew_Inj = False Then mAtt += .P.P_Att
                End With
            Next
        End If

        ' The first punter whose running total reaches the draw is chosen, so more attempts cover
        ' more of the draw's range.
        mRnd = fRand(mAtt, 0)
        For i = 1 To glGame(glGlobal.RTSGame).Teams(sT).PuntNos.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).PuntNos(i))
                If .InjNew_Inj = False Then
                    mCtr += .P.P_Att
                    If mRnd <= mCtr Then
                        glGame(glGlobal.RTSGame).Punt(sT) = glGame(glGlobal.RTSGame).Teams(sT).PuntNos(i)
                        Exit For
                    End If
                End If
            End With
        Next

        'CHECK IF STILL NO KICK EXISTS - NO PUNTERS
        If glGame(glGlobal.RTSGame).Punt(sT) = 0 Then
            ' If no punter was chosen, the first injured one in PuntNos order is un-injured and
            ' takes the job.
            For i = 1 To glGame(glGlobal.RTSGame).Teams(sT).PuntNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).PuntNos(i))
                    If .InjNew_Inj Then
                        .InjNew_Inj = False
                        glGame(glGlobal.RTSGame).Punt(sT) = glGame(glGlobal.RTSGame).Teams(sT).PuntNos(i)
                        Exit For
                    End If
                End With
            Next
        End If

        If glGame(glGlobal.RTSGame).Punt(sT) = 0 Then glGame(glGlobal.RTSGame).Punt(sT) = 0

    End Sub


    ''' <summary>
    ''' Assigns a QB to each quarter for side sT. All quarters start with rank 1, then ranks 2 to 4
    ''' (QBNos(2) to QBNos(4)) claim quarters in proportion to their share of total attempts. QBRun
    ''' is rescaled for the quarters each rank plays, and ranks become player indexes.
    ''' </summary>
    Sub SetQBbyQtr(ByVal sT As Integer)


        With glGame(glGlobal.RTSGame)

            Dim i As Integer, mTot As Single, mTot2 As Integer

            For i = 1 To 4
                .QBByQtr(i, sT) = 1
            Next

            If sT = 0 Then sT = 0
            ' mTot is the season-long attempt total across all QBs, plus net carries in college
            ' mode; each rank's share below is measured against it.
            For i = 1 To .Teams(sT).QBNos.Count - 1
                mTot += .Players(sT).Players(.Teams(sT).QBNos(i)).QB.ATTS * glSeasonOpt.GamesPT
                If glUserOpt.College Then
                    mTot += .Players(sT).Players(.Teams(sT).QBNos(i)).RB.RPG * glSeasonOpt.GamesPT - .Players(sT).Players(.Teams(sT).QBNos(i)).RB.RPGAdd * glSeasonOpt.GamesPT
                End If
            Next

            Dim mQB1 As Integer = 0, mQB2 As Integer = 0, mQB3 As Integer = 0
            Dim mRem As Single, mFr As Integer, mMon As Integer, j As Integer, mCtr As Integer

            If .Teams(sT).QBNos.Count - 1 > 1 Then mQB1 = .Teams(sT).QBNos(2)
            If .Teams(sT).QBNos.Count - 1 > 2 Then mQB2 = .Teams(sT).QBNos(3)
            If .Teams(sT).QBNos.Count - 1 > 3 Then mQB3 = .Teams(sT).QBNos(4)

            mTot2 = 0

            If mQB1 > 0 Then
                With .Players(sT).Players(mQB1)
                    If .InjNew_Inj = False Then
                        mTot2 = .QB.ATTS * glSeasonOpt.GamesPT
                        If glUserOpt.College Then
                            mTot2 = mTot2 + (.RB.RPG * glSeasonOpt.GamesPT - .RB.RPGAdd * glSeasonOpt.GamesPT)
                        End If

                        ' mRem is the rank's share in tenths of a quarter. mFr is whole quarters
                        ' and mMon the leftover tenths, the chance of one more quarter. Example:
                        ' 1280 of 6400 gives 0.8 quarter, so mFr 0 and mMon 8; a draw of 8 or less
                        ' gives one quarter.
                        mRem = System.Math.Round((mTot2 * 4 / mTot) * 10, 0)

                        mFr = Int(mRem / 10) : mMon = System.Math.Round(mRem - (mFr * 10), 0)

                        j = fRand(10, 0)
                        If j <= mMon Then mFr += 1
                        ' Three quarters fill quarters 1 to 3 and leave quarter 4 to the lead QB.
                        ' Two or one pick random quarters still held by rank 1.
                        If mFr = 3 Then
                            glGame(glGlobal.RTSGame).QBByQtr(1, sT) = 2 : glGame(glGlobal.RTSGame).QBByQtr(2, sT) = 2 : glGame(glGlobal.RTSGame).QBByQtr(3, sT) = 2
                        ElseIf mFr = 2 Then
                            Do
                                j = fRand(3, 0)
                                If glGame(glGlobal.RTSGame).QBByQtr(j, sT) = 1 Then glGame(glGlobal.RTSGame).QBByQtr(j, sT) = 2 : mFr -= 1
                            Loop Until mFr = 0
                        ElseIf mFr = 1 Then
                            j = fRand(3, 0)
                            glGame(glGlobal.RTSGame).QBByQtr(j, sT) = 2
                        End If
                    End If
                End With
            End If

            If mQB2 > 0 Then
                With .Players(sT).Players(mQB2)
                    If .InjNew_Inj = False Then
                        mTot2 = .QB.ATTS * glSeasonOpt.GamesPT
                        If glUserOpt.College Then
                            mTot2 = mTot2 + (.RB.RPG * glSeasonOpt.GamesPT - .RB.RPGAdd * glSeasonOpt.GamesPT)
                        End If

                        mRem = System.Math.Round((mTot2 * 4 / mTot) * 10, 0)

                        mFr = Int(mRem / 10) : mMon = System.Math.Round(mRem - (mFr * 10), 0)

                        j = fRand(10, 0)
                        If j <= mMon Then mFr += 1
                        If mFr = 3 Then
                            glGame(glGlobal.RTSGame).QBByQtr(1, sT) = 3 : glGame(glGlobal.RTSGame).QBByQtr(2, sT) = 3 : glGame(glGlobal.RTSGame).QBByQtr(3, sT) = 3
                        ElseIf mFr = 2 Then
                            mCtr = 0
                            Do
                                mCtr += 1
                                j = fRand(3, 0)
                                ' The third and fourth ranks give up after 20 draws, so they may
                                ' get fewer quarters than earned.
                                If glGame(glGlobal.RTSGame).QBByQtr(j, sT) = 1 Then glGame(glGlobal.RTSGame).QBByQtr(j, sT) = 3 : mFr -= 1
                            Loop Until mFr = 0 Or mCtr = 20
                        ElseIf mFr = 1 Then
                            mCtr = 0
                            Do
                                mCtr += 1
                                j = fRand(3, 0)
                                If glGame(glGlobal.RTSGame).QBByQtr(j, sT) = 1 Then glGame(glGlobal.RTSGame).QBByQtr(j, sT) = 3 : mFr -= 1
                            Loop Until mFr = 0 Or mCtr = 20
                        End If
                    End If
                End With

            End If

            If mQB3 > 0 Then
                With .Players(sT).Players(mQB3)
                    If .InjNew_Inj = False Then
                        mTot2 = .QB.ATTS * glSeasonOpt.GamesPT
                        If glUserOpt.College Then
                            mTot2 = mTot2 + (.RB.RPG * glSeasonOpt.GamesPT - .RB.RPGAdd * glSeasonOpt.GamesPT)
                        End If

                        mRem = System.Math.Round((mTot2 * 4 / mTot) * 10, 0)

                        mFr = Int(mRem / 10) : mMon = System.Math.Round(mRem - (mFr * 10), 0)

                        j = fRand(10, 0)
                        If j <= mMon Then mFr += 1
                        If mFr = 4 Then
                            glGame(glGlobal.RTSGame).QBByQtr(1, sT) = 4 : glGame(glGlobal.RTSGame).QBByQtr(2, sT) = 4 : glGame(glGlobal.RTSGame).QBByQtr(3, sT) = 4
                        ElseIf mFr = 2 Then
                            mCtr = 0
                            Do
                                mCtr += 1
                                j = fRand(3, 0)
                                If glGame(glGlobal.RTSGame).QBByQtr(j, sT) = 1 Then glGame(glGlobal.RTSGame).QBByQtr(j, sT) = 4 : mFr -= 1
                            Loop Until mFr = 0 Or mCtr = 20
                        ElseIf mFr = 1 Then
                            mCtr = 0
                            Do
                                mCtr += 1
                                j = fRand(3, 0)
                                If glGame(glGlobal.RTSGame).QBByQtr(j, sT) = 1 Then glGame(glGlobal.RTSGame).QBByQtr(j, sT) = 4 : mFr -= 1
                            Loop Until mFr = 0 Or mCtr = 20
                        End If
                    End If
                End With
            End If

            ' mI counts quarters per rank. For ranks that exist and play one to three quarters
            ' with carries, QBRun is scaled by 4/quarters, so two quarters double it.
            Dim mI(4) As Integer
            For i = 1 To 4
                mI(.QBByQtr(i, sT)) = mI(.QBByQtr(i, sT)) + 1
            Next
            For i = 1 To 4
                If i <= .Teams(sT).QBNos.Count - 1 Then
                    If mI(i) > 0 And mI(i) < 4 Then
                        With .Players(sT).Players(.Teams(sT).QBNos(i))
                            If .RB.RPG > 0 Then .QBRun = (.QBRun * 4) / mI(i)
                        End With
                    End If
                End If
            Next
            ' Turns each quarter's rank into the player index at that QBNos position.
            For i = 1 To 4
                .QBByQtr(i, sT) = .Teams(sT).QBNos(.QBByQtr(i, sT))
            Next

        End With

    End Sub


    ''' <summary>
    ''' Chooses side sT's starting QB. It tries, in turn, a QB marked -1 in Injured for this game;
    ''' the first healthy QB under QBBest; then, if none, the playoff, override or weighted-backup
    ''' rules below. Under HTH without QBBest it re-draws from all QBs weighted by attempts.
    ''' SetQBNumbers runs last.
    ''' </summary>
    Sub SetQB(ByVal sT As Integer)

        Dim i As Integer, mTot As Integer, mTot2 As Integer, mMon As Integer, mMonAtts As Integer, mTotAtts As Integer
        Dim mInj() As Integer
        ReDim mInj(10)
        Dim mGame As Integer, mThisGame As Integer
        With glGame(glGlobal.RTSGame)
            mThisGame = fGetThisGameNumber(.Teams(sT).ID, glGA(glGlobal.RTSGame).id, mGame)
            If mGame > 20 Then mGame = 20

            Dim mQB1 As Integer = 0, mQB2 As Integer = 0, mQB3 As Integer = 0

            ' mQB1 to mQB3 hold QBNos(2) to QBNos(4), the QBs after the lead one.
            If .Teams(sT).QBNos.Count - 1 > 1 Then mQB1 = .Teams(sT).QBNos(2)
            If .Teams(sT).QBNos.Count - 1 > 2 Then mQB2 = .Teams(sT).QBNos(3)
            If .Teams(sT).QBNos.Count - 1 > 3 Then mQB3 = .Teams(sT).QBNos(4)

            .QB(sT) = 0
            For i = 1 To .Teams(sT).QBNos.Count - 1
                If .Players(sT).Players(.Teams(sT).QBNos(i)).Injured(mThisGame) = -1 Then
                    glGame(glGlobal.RTSGame).QB(sT) = glGame(glGlobal.RTSGame).Teams(sT).QBNos(i) : Exit For
                End If
            Next

            If glSeasonOpt.QBBest Then
                For i = 1 To .Teams(sT).QBNos.Count - 1
                    If .Players(sT).Players(.Teams(sT).QBNos(i)).InjNew_Inj = False Then glGame(glGlobal.RTSGame).QB(sT) = glGame(glGlobal.RTSGame).Teams(sT).QBNos(i) : Exit For
                Next
            End If

            If .QB(sT) = 0 Then
                If glSeasonOpt.Playoff Then
                    For i = 1 To .Teams(sT).QBNos.Count - 1
                        If .Players(sT).Players(.Teams(sT).QBNos(i)).InjNew_Inj = False Then
                            glGame(glGlobal.RTSGame).QB(sT) = glGame(glGlobal.RTSGame).Teams(sT).QBNos(i) : Exit For
                        End If

                    Next
                    ' In playoffs with every QB injured, QBNos(1) starts anyway, weakened by
                    ' HobbleQB.
                    If .QB(sT) = 0 Then .QB(sT) = glGame(glGlobal.RTSGame).Teams(sT).QBNos(1) : HobbleQB(.QB(sT), sT)
                ElseIf fOverrideInj() = True And glTeamDB(.Teams(sT).ID).StartingQB(0) = 0 Then
                    For i = 1 To .Teams(sT).QBNos.Count - 1
                        If .Players(sT).Players(.Teams(sT).QBNos(i)).InjNew_Inj = False Then
                            glGame(glGlobal.RTSGame).QB(sT) = glGame(glGlobal.RTSGame).Teams(sT).QBNos(i) : Exit For
                        End If
                    Next
                Else
                    .QB(sT) = 0
                    If glGame(glGlobal.RTSGame).QB(sT) = 0 Then

                        ' mInj lists candidate ranks, starting with rank 1. A backup is added when
                        ' its TeamAtts falls more than 20 short of attempts × GamesPT and it
                        ' averages over 2 per game. Example: 5 attempts over 16 games gives 80, so
                        ' TeamAtts 40 qualifies.
                        mInj(1) = 1

                        mTot2 = 0
                        With .Players(sT).Players(mQB1)
                            mTot2 = .TeamAtts
                            If glUserOpt.College Then mTot2 += .TeamRushes
                            mTotAtts = .QB.ATTS * glSeasonOpt.GamesPT
                            If glUserOpt.College Then
                                mTotAtts = mTotAtts + (.RB.RPG * glSeasonOpt.GamesPT - .RB.RPGAdd * glSeasonOpt.GamesPT)
                            End If
                        End With

                        If mTot2 < mTotAtts - 20 AndAlso mTotAtts / glSeasonOpt.GamesPT > 2 Then
                            mInj(2) = 2

                            mTot2 = 0
                            If mQB2 > 0 Then
                                With .Players(sT).Players(mQB2)
                                    If .QB.ATTS > 0 Then
                                        mTot2 = .TeamAtts
                                        If glUserOpt.College Then mTot2 += .TeamRushes
                                        mTotAtts = .QB.ATTS * glSeasonOpt.GamesPT
                                        If glUserOpt.College Then
                                            mTotAtts = mTotAtts + (.RB.RPG * glSeasonOpt.GamesPT - .RB.RPGAdd * glSeasonOpt.GamesPT)
                                        End If
                                        If mTot2 < mTotAtts - 20 AndAlso mTotAtts / glSeasonOpt.GamesPT > 2 Then
                                            mInj(3) = 3
                                        End If
                                    End If
                                End With
                            End If


                        Else
                            ' If the second QB fails that test, the third is checked instead and,
                            ' if it passes, is stored as the second candidate.
                            mTot2 = 0
                            If mQB2 > 0 Then
                                With .Players(sT).Players(mQB2)
                                    If .QB.ATTS > 0 Then
                                        mTot2 = .TeamAtts
                                        If glUserOpt.College Then mTot2 += .TeamRushes
                                        mTotAtts = .QB.ATTS * glSeasonOpt.GamesPT
                                        mTotAtts = .QB.ATTS * glSeasonOpt.GamesPT
                                        If glUserOpt.College Then
                                            mTotAtts = mTotAtts + (.RB.RPG * glSeasonOpt.GamesPT - .RB.RPGAdd * glSeasonOpt.GamesPT)
                                        End If
                                        If mTot2 < mTotAtts - 20 AndAlso mTotAtts / glSeasonOpt.GamesPT > 2 Then
                                            mInj(2) = 3
                                        End If
                                    End If
                                End With
                            End If
                        End If
                        ' Candidates are weighted by their attempts scaled through fAdjustAttVNew;
                        ' the draw picks the first whose running total reaches it.
                        For i = 1 To .Teams(sT).QBNos.Count - 1
                            If mInj(i) > 0 Then
                                With .Players(sT).Players(.Teams(sT).QBNos(mInj(i)))
                                    mMonAtts += fAdjustAttVNew(.QB.ATTS, .GIn, .GOut, sT, .Games, False, .Team, .OnRoster, False)
                                End With
                            End If
                        Next

                        mTot = fRand(mMonAtts, 0)

                        For i = 1 To .Teams(sT).QBNos.Count - 1
                            If mInj(i) > 0 Then
                                With .Players(sT).Players(.Teams(sT).QBNos(mInj(i)))
                                    mMon += fAdjustAttVNew(.QB.ATTS, .GIn, .GOut, sT, .Games, False, .Team, .OnRoster, False)
                                    If mTot <= mMon Then
                                        glGame(glGlobal.RTSGame).QB(sT) = glGame(glGlobal.RTSGame).Teams(sT).QBNos(mInj(i))
                                        Exit For
                                    End If
                                End With
                            End If
                        Next
                    End If
                End If
            End If


            'MAKE 1ST QB ITEM THE ONE IN THE GAME IF HTHING
            If glSeasonOpt.HTH And Not glSeasonOpt.QBBest Then
                ' Under HTH without QBBest, all QBs are re-weighted by attempts (plus net carries
                ' in college mode) and the draw overrides any earlier choice.
                Dim mBoth As Integer = 0
                ReDim mInj(10)
                For i = 1 To .Teams(sT).QBNos.Count - 1
                    With .Players(sT).Players(.Teams(sT).QBNos(i))
                        Debug.Print(.cName & " " & .sName & " - " & .QB.ATTS)
                        mInj(i) = .QB.ATTS
                        If glUserOpt.College Then mInj(i) += (.RB.RPG - .RB.RPGAdd)
                        mBoth += mInj(i)
                    End With
                Next
                mTot = fRand(mBoth, 0)
                mBoth = 0
                For i = 1 To .Teams(sT).QBNos.Count - 1
                    mBoth += mInj(i)
                    Debug.Print(.Players(sT).Players(.Teams(sT).QBNos(i)).cName & " " & .Players(sT).Players(.Teams(sT).QBNos(i)).sName & " - " & .Players(sT).Players(.Teams(sT).QBNos(i)).QB.ATTS)
                    If mTot <= mBoth Then
                        glGame(glGlobal.RTSGame).QB(sT) = .Teams(sT).QBNos(i) : Exit For

                    End If
                Next
            End If

        End With
        SetQBNumbers(sT, False)
    End Sub

    ''' <summary>
    ''' Weakens a QB forced to start while injured. It lowers all five PC ratings by 10, Intercept
    ''' by 2 and Sack by 10, and Runs by 3 with a floor of 1. LGR drops 2 with a floor of 0.
    ''' </summary>
    Sub HobbleQB(ByVal ID As Integer, iT As Integer)

        With glGame(glGlobal.RTSGame).Players(iT).Players(ID)

            .QB.PC(1) -= 10 : .QB.PC(2) -= 10 : .QB.PC(3) -= 10 : .QB.PC(4) -= 10 : .QB.PC(5) -= 10
            .QB.Intercept -= 2 : .QB.Sack -= 10 : .QBRB.Runs -= 3 : If .QBRB.Runs < 1 Then .QBRB.Runs = 1
            .RB.LGR -= 2 : If .RB.LGR < 0 Then .RB.LGR = 0

        End With


    End Sub

    ''' <summary>
    ''' Picks the field goal kicker, kickoff kicker and PAT kicker for side sT by draws weighted by
    ''' attempts among healthy kickers, restoring database attempts when none remain. It detects
    ''' teams whose extra points are not kicked by the main kicker, then snapshots all choices, and
    ''' the punter, into the O fields.
    ''' </summary>
    Sub SetKicker(ByVal sT As Integer)

        '2015 GEORGIA SOUTHERN
        'GET TOTAL ATTS FOR KICKER
        Dim mAtt As Integer = 0, i As Integer, mRnd As Integer, j As Integer
        Dim fgound As Single = 0.0
        Dim xpound As Single = 0.0
        Dim fgtaken As Single, xptaken As Single
        Dim is2point As Boolean

        With glGame(glGlobal.RTSGame)

            ' mAtt and fgound both sum healthy field goal attempts; xpound sums healthy extra
            ' point attempts.
            For i = 1 To .Teams(sT).KickNos.Count - 1
                With .Players(sT).Players(.Teams(sT).KickNos(i))
                    If .InjNew_Inj = False Then mAtt += .K.FG_Att : fgound += .K.FG_Att : xpound += .K.XP_Att
                End With
            Next

            ' If no healthy kicker has field goal or extra point attempts, their database base
            ' values are restored for healthy kickers only.
            If fgound = 0 Then
                For i = 1 To .Teams(sT).KickNos.Count - 1
                    With .Players(sT).Players(.Teams(sT).KickNos(i))
                        If .InjNew_Inj = False Then
                            .K.FG_Att = .K.BaseFG_Att
                            mAtt += .K.FG_Att : fgound += .K.FG_Att
                        End If
                    End With
                Next
            End If

            If xpound = 0.0 Then
                For i = 1 To .Teams(sT).KickNos.Count - 1
                    With .Players(sT).Players(.Teams(sT).KickNos(i))
                        If .InjNew_Inj = False Then
                            .K.XP_Att = .K.BaseXP_Att : xpound += .K.XP_Att
                        End If
                    End With
                Next
            End If

            ' The first kicker whose running field goal total reaches the draw is chosen.
            mRnd = fRand(mAtt, 0)

            For i = 1 To .Teams(sT).KickNos.Count - 1
                With .Players(sT).Players(.Teams(sT).KickNos(i))
                    If .InjNew_Inj = False Then
                        j += .K.FG_Att
                        If mRnd <= j Then
                            glGame(glGlobal.RTSGame).Kick(sT) = glGame(glGlobal.RTSGame).Teams(sT).KickNos(i)
                            Exit For
                        End If
                    End If
                End With
            Next

            'CHECK IF STILL NO KICK EXISTS
            If glGame(glGlobal.RTSGame).Kick(sT) = 0 Then
                ' If no kicker was chosen, the first injured one is un-injured and used.
                For i = 1 To .Teams(sT).KickNos.Count - 1
                    With .Players(sT).Players(.Teams(sT).KickNos(i))
                        If .InjNew_Inj Then
                            .InjNew_Inj = False
                            glGame(glGlobal.RTSGame).Kick(sT) = glGame(glGlobal.RTSGame).Teams(sT).KickNos(i)
                            Exit For
                        End If
                    End With
                Next
            End If
            ' Kickoffs and PATs default to the field goal kicker until the draws below change
            ' them.
            .KOKick(sT) = .Kick(sT)
            .PATKick(sT) = .Kick(sT)

            mAtt = 0 : j = 0 : mRnd = 0
            For i = 1 To .Teams(sT).KickNos.Count - 1
                With .Players(sT).Players(.Teams(sT).KickNos(i))
                    If .InjNew_Inj = False Then mAtt += .K.KO_Att
                End With
            Next
            ' A kickoff specialist is drawn only if some healthy kicker has kickoff attempts.
            If mAtt > 0 Then
                mRnd = fRand(mAtt, 0)
                For i = 1 To .Teams(sT).KickNos.Count - 1
                    With .Players(sT).Players(.Teams(sT).KickNos(i))
                        If .InjNew_Inj = False Then
                            j += .K.KO_Att
                            If mRnd <= j Then
                                glGame(glGlobal.RTSGame).KOKick(sT) = glGame(glGlobal.RTSGame).Teams(sT).KickNos(i)
                                Exit For
                            End If
                        End If
                    End With
                Next
            End If

            ' A field goal kicker with no extra point attempts triggers a separate PAT kicker.
            If .Players(sT).Players(.PATKick(sT)).K.XP_Att = 0 Then is2point = True

            'MUST GET AN ACTUAL GOOD PERCENTAGE
            If xpound > 0.0 Then
                For i = 1 To .Teams(sT).KickNos.Count - 1
                    With .Players(sT).Players(.Teams(sT).KickNos(i))
                        If .InjNew_Inj = False Then
                            ' A split is also flagged when a kicker with no field goals has more
                            ' than 5 extra points. Example: FG 30 with XP 2 of 42 gives shares 1.0
                            ' and 0.05, over 0.3 and under 0.1, so it is flagged.
                            If fgound > 0.0 Then fgtaken = .K.FG_Att / fgound
                            xptaken = .K.XP_Att / xpound
                            'FOR MISSING ONLY KICKER.
                            If fgtaken = 0.0 Then
                                If .K.XP_Att > 5 Then is2point = True : Exit For
                            End If

                            'WE HAVE A REAL ZERO PERCENT
                            If fgtaken > 0.3 Then If xptaken < 0.1 Then is2point = True : Exit For
                            If fgtaken < 0.2 Then If xptaken > 0.4 Then is2point = True : Exit For
                        End If
                    End With
                Next
            End If

            mAtt = 0 : j = 0
            ' The PAT kicker is then drawn weighted by extra point attempts; in the example, the
            ' kicker with 40 of 42 is far more likely.
            If is2point Then

                For i = 1 To .Teams(sT).KickNos.Count - 1
                    With .Players(sT).Players(.Teams(sT).KickNos(i))
                        If .InjNew_Inj = False Then mAtt += .K.XP_Att
                    End With
                Next

                mRnd = fRand(mAtt, 0)

                For i = 1 To .Teams(sT).KickNos.Count - 1
                    With .Players(sT).Players(.Teams(sT).KickNos(i))
                        If .InjNew_Inj = False Then
                            j += .K.XP_Att
                            If mRnd <= j Then
                                glGame(glGlobal.RTSGame).PATKick(sT) = glGame(glGlobal.RTSGame).Teams(sT).KickNos(i)
                                Exit For
                            End If
                        End If
                    End With
                Next
            End If

            ' Keeps the chosen kickers and punter, so SetPunter must run before this.
            .OKick(sT) = .Kick(sT)
            .OPATKick(sT) = .PATKick(sT)
            .OKOKick(sT) = .KOKick(sT)
            .OPunt(sT) = .Punt(sT)

            If glGame(glGlobal.RTSGame).KOKick(sT) = 0 Then glGame(glGlobal.RTSGame).KOKick(sT) = 0
            If glGame(glGlobal.RTSGame).PATKick(sT) = 0 Then glGame(glGlobal.RTSGame).PATKick(sT) = 0
            If glGame(glGlobal.RTSGame).Kick(sT) = 0 Then glGame(glGlobal.RTSGame).Kick(sT) = 0

        End With

    End Sub

    ''' <summary>
    ''' Keeps punt and kick returns covered without choosing a returner. When all healthy attempts
    ''' are zero, base attempts are restored. When no healthy returner has attempts, the first
    ''' injured one with attempts is un-injured.
    ''' </summary>
    Sub SetRet(ByVal sT As Integer)

        'SET INITIAL
        Dim i As Integer, mAtt As Integer, mRet As Integer
        For i = 1 To glGame(glGlobal.RTSGame).Teams(sT).PRNos.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).PRNos(i))
                If .InjNew_Inj = False Then If .PR.PR_Att > 0 Then mRet += 1 : mAtt += .PR.PR_Att
            End With
        Next

        ' For punt returns, base attempts are restored for every returner, injured or not; the
        ' kick return branch below restores only healthy ones.
        If mAtt = 0 Then
            For i = 1 To glGame(glGlobal.RTSGame).Teams(sT).PRNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).PRNos(i))
                    .PR.PR_Att = .PR.BasePR_Att
                End With
            Next
        End If

        ' mRet counted only healthy returners with attempts before any restore, so this runs
        ' whenever none was available then.
        If mRet = 0 Then
            For i = 1 To glGame(glGlobal.RTSGame).Teams(sT).PRNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).PRNos(i))
                    If .InjNew_Inj Then If .PR.PR_Att > 0 Then .InjNew_Inj = False : Exit For
                End With
            Next
        End If

        mRet = 0 : mAtt = 0
        For i = 1 To glGame(glGlobal.RTSGame).Teams(sT).KRNos.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).KRNos(i))
                If .InjNew_Inj = False Then If .KR.KR_Att > 0 Then mRet += 1 : mAtt += .KR.KR_Att
            End With
        Next

        ' Kick returns repeat the punt logic with their own counters, reset just above.
        If mAtt = 0 Then
            For i = 1 To glGame(glGlobal.RTSGame).Teams(sT).KRNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).KRNos(i))
                    If .InjNew_Inj = False Then
                        .KR.KR_Att = .KR.BaseKR_Att
                    End If
                End With
            Next
        End If

        If mRet = 0 Then
            For i = 1 To glGame(glGlobal.RTSGame).Teams(sT).KRNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).KRNos(i))
                    If .InjNew_Inj Then If .KR.KR_Att > 0 Then .InjNew_Inj = False : Exit For
                End With
            Next
        End If


    End Sub


End Module
