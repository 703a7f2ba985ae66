''' <summary>
''' Resolves an intercepted pass: it picks the defender who caught the ball, places the catch spot,
''' rolls the return and writes the outcome into the live play state and the current play-by-play
''' entry. Interception picks the interceptor by a weighted draw and sets the catch spot. It then
''' reads return yards from digit tables indexed by the return rating and banded by the dice, and
''' settles touchbacks, safeties, scores, out of bounds, laterals and fumbles before calling
''' FinishPlay. InterceptionDL handles a lineman catching the ball at the line and calls
''' GetIntDefLine to choose that lineman. All three work on glGame(glGlobal.RTSGame) and
''' glGA(glGlobal.RTSGame) and hand the chosen interceptor on through Play.PlayerInt.
''' </summary>
Module Engine_Pass_Interception
    ''' <summary>
    ''' Full interception path. Passing sNoPen = True stops a return penalty from being flagged, and
    ''' a conversion attempt (Play.NeedXP) forces the same. Until ChangePossession runs, the
    ''' intercepting side is Players(1 - Game.Poss); after it, the code reads the interceptor from
    ''' Players(Game.Poss).
    ''' </summary>
    Sub Interception(Optional ByVal sNoPen As Boolean = False)
        Dim Game = glGame(glGlobal.RTSGame)
        Dim X, k, NumSkillPlayers, RandDL, RNCount As Integer
        Dim sQB As String = ""
        Dim IntYards, IntYards2, IntRoll, TD, ID, FuYards As Integer
        Dim FirstCheck As Boolean = False
        Dim PenRn As Integer
        Dim sPen As Boolean
        Dim AutoTD As Boolean
        Dim DefInt1 As Integer
        Dim xPlayer As c_PlayerStats

        Game.Play.ChooseOBP = False
        ' sQB is appended to the throw commentary keys below: "O" for an outside pass, "I" for a
        ' hurried inside pass, and empty otherwise.
        If Game.Play.PassOutside Then sQB = "O"
        If Game.sHurry(Game.Poss) And Not Game.Play.PassOutside Then sQB = "I"
        '*************************************************
        '* Int Dice
        '*************************************************
        Do
            ' The weight total and eligible count restart on each pass of the Do loop, so a second
            ' draw does not add onto the first.
            DefInt1 = 0
            NumSkillPlayers = 0
            ' A defender is eligible if he has a positive DefPos, is not newly injured and is
            ' neither of the commentary sack UIDs. On a Hail Mary he also needs DefPos 18 or
            ' above. His draw weight is IntNum, and slot 0 of the list is skipped.
            For x = 1 To Game.Players(1 - Game.Poss).Players.Count - 1
                xPlayer = Game.Players(1 - Game.Poss).Players(x)
                If xPlayer.Def.DefPos > 0 Then
                    If Not xPlayer.InjNew_Inj Then
                        If Not xPlayer.UID = glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                            If Not xPlayer.UID = glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                                If Not (glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).HailMary And xPlayer.Def.DefPos < 18) Then
                                    If xPlayer.Def.IntNum > 0 Then
                                        DefInt1 += xPlayer.Def.IntNum
                                        NumSkillPlayers += 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                xPlayer = Nothing
            Next
            ' If no eligible defender has an IntNum, FirstCheck switches every later sum and walk,
            ' including the second draw, to PCDef weights instead.
            If NumSkillPlayers = 0 Then FirstCheck = True
            If FirstCheck Then
                For x = 1 To Game.Players(1 - Game.Poss).Players.Count - 1
                    xPlayer = Game.Players(1 - Game.Poss).Players(x)
                    If xPlayer.Def.DefPos > 0 Then
                        If Not xPlayer.InjNew_Inj Then
                            If Not xPlayer.UID = glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                                If Not xPlayer.UID = glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                                    If Not (glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).HailMary And xPlayer.Def.DefPos < 18) Then
                                        If xPlayer.Def.PCDef > 0 Then
                                            DefInt1 += xPlayer.Def.PCDef
                                            NumSkillPlayers += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    xPlayer = Nothing
                Next
            End If
            ' RNCount limits the draw to two tries; the Loop Until ends after the second try
            ' whatever the stat value is.
            RNCount += 1
            IRN(("Interceptor"))
            ' RandDL is compared against running weight totals in the walk below, so each
            ' defender's chance follows his share of DefInt1.
            RandDL = fRand(DefInt1, 1)
            DefInt1 = 0
            ' This walk must repeat the exact filters and weight field used in the summing pass,
            ' or the running totals would not line up with DefInt1. Example: weights 3, 5 and 2
            ' give totals 3, 8 and 10, so RandDL = 6 first reaches a total at the second defender.
            If FirstCheck Then
                For x = 1 To Game.Players(1 - Game.Poss).Players.Count - 1
                    xPlayer = Game.Players(1 - Game.Poss).Players(x)
                    If xPlayer.Def.DefPos > 0 Then
                        If Not xPlayer.InjNew_Inj Then
                            If Not xPlayer.UID = glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                                If Not xPlayer.UID = glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                                    If Not (glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).HailMary And xPlayer.Def.DefPos < 18) Then
                                        If xPlayer.Def.PCDef > 0 Then
                                            DefInt1 += xPlayer.Def.PCDef
                                            If RandDL <= DefInt1 Then glGame(glGlobal.RTSGame).Play.PlayerInt = x : Exit For
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    xPlayer = Nothing
                Next
            Else
                For x = 1 To Game.Players(1 - Game.Poss).Players.Count - 1
                    xPlayer = Game.Players(1 - Game.Poss).Players(x)
                    If xPlayer.Def.DefPos > 0 Then
                        If Not xPlayer.InjNew_Inj Then
                            If Not xPlayer.UID = glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                                If Not xPlayer.UID = glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                                    If Not (glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).HailMary And xPlayer.Def.DefPos < 18) Then
                                        If xPlayer.Def.IntNum > 0 Then
                                            DefInt1 += xPlayer.Def.IntNum
                                            If RandDL <= DefInt1 Then glGame(glGlobal.RTSGame).Play.PlayerInt = x : Exit For
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    xPlayer = Nothing
                Next
            End If
            ' The chosen defender's StatID selects a GAStats row. A nonzero Data(20) there sends
            ' the loop round for one more draw, and StatID 0 leaves IntRoll at 0 and ends it.
            k = Game.Players(1 - Game.Poss).Players(Game.Play.PlayerInt).StatID
            IntRoll = 0
            If k > 0 Then IntRoll = glGA(glGlobal.RTSGame).GAStats(k).Data(20)
        Loop Until RNCount = 2 Or IntRoll = 0
        If Game.Play.PlayerInt = 0 Then Game.Play.PlayerInt = 0
        ' The interceptor's UID is logged. The Play code starts at 4 and is overwritten with 31
        ' for PlayType 13 and with 35 for a fake field goal, with the later test taking
        ' precedence.
        glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).InterceptedBy = Game.Players(1 - Game.Poss).Players(Game.Play.PlayerInt).UID
        glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).Play = 4
        If Game.Play.PlayType = 13 Then glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).Play = 31
        If glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).FakeFG Then glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).Play = 35
        ' At this stage ReturnYds is the distance from the line to the catch spot, taken from
        ' PassCatch, not the runback.
        GetPassCatch()
        Game.Play.ReturnYds = Game.PassCatch

        ' For a lineman on a short-band pass (PassLength below 5), the catch distance is rerolled
        ' as -3 + fRand(5, 1). Penalty codes 5 and 6 are remapped to 3 and 4.
        If fAmIDL(Game.Play.PlayerInt, 1 - Game.Poss) And Game.Play.PassLength < 5 Then
            IRN(("Int Def Line Yds"))
            Game.Play.ReturnYds = -3 + fRand(5, 1)
            If Game.Play.PenNo = 5 Then Game.Play.PenNo = 3
            If Game.Play.PenNo = 6 Then Game.Play.PenNo = 4
        End If
        '*************************************************
        '* Interception by Linebacker who Covered
        '*************************************************
        If fAmILB(Game.Play.PlayerInt, 1 - Game.Poss) And Game.Play.PassLength = 1 Then
            ' For a linebacker on PassLength 1, the catch distance becomes 4 + fRand(11, 1), with
            ' the same penalty code remap.
            IRN(("Int LB Yds"))
            Game.Play.ReturnYds = 4 + fRand(11, 1)
            If Game.Play.PenNo = 5 Then Game.Play.PenNo = 3
            If Game.Play.PenNo = 6 Then Game.Play.PenNo = 4
        End If
        ' A Hail Mary is caught near the goal line. From YardLine 60 with Dice(3) = 2, ReturnYds =
        ' 100 - 60 + 4 - 2 = 42, a catch spot of 102.
        If glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).HailMary Then Game.Play.ReturnYds = 100 - Game.YardLine + 4 - Game.Dice(3)
        ' The catch spot is capped at 109. From YardLine 95 with a 20-yard catch, ReturnYds
        ' becomes 109 - 95 = 14.
        If Game.Play.ReturnYds + Game.YardLine > 100 + 9 Then Game.Play.ReturnYds = 100 + 9 - Game.YardLine
        ' PassCatch is written back so it matches the capped catch distance.
        Game.PassCatch = Game.Play.ReturnYds
        If glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).HailMary Then
            ShowComm(("Pass\HailMary"), ("HailMary"), "", False, False)
            ' Catch spots past 99 lie in the end zone and get the end-zone Hail Mary line.
            If Game.Play.ReturnYds + Game.YardLine > 99 Then
                ShowComm(("Pass\HailMary-Int"), ("InterceptedHMEZ"), "", False, False)
            Else
                ShowComm(("Pass\HailMary-Int"), ("InterceptedHM"), "", False, False)
            End If
        Else
            ' The throw commentary key depends on the pass length band plus the sQB suffix. In
            ' band 5, PlayNumber 4 and 5 get their own keys, and the PlayNumber 4 key takes no
            ' suffix.
            Select Case Game.Play.PassLength
                Case 1
                    ShowComm(("Pass\Throw"), ("ThrowL" & sQB), "", False, False)
                Case 2
                    ShowComm(("Pass\Throw"), ("ThrowML" & sQB), "", False, False)
                Case 3
                    ShowComm(("Pass\Throw"), ("ThrowM" & sQB), "", False, False)
                Case 4
                    ShowComm(("Pass\Throw"), ("ThrowMS" & sQB), "", False, False)
                Case 5
                    If Game.Play.PlayNumber = 4 Then
                        ShowComm(("Pass\Throw"), ("ThrowSC"), "", False, False)
                    ElseIf Game.Play.PlayNumber = 5 Then
                        ShowComm(("Pass\Throw"), ("ThrowSRB" & sQB), "", False, False)
                    Else
                        ShowComm(("Pass\Throw"), ("ThrowS" & sQB), "", False, False)
                    End If

            End Select
        End If

        glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).Yards = Game.Play.ReturnYds
        glGlobal.RollDiceTitle = ("Int")
        RollDice()
        ' The three dice of this roll are kept in locals for later checks: FuYards for out of
        ' bounds and lateral drops, and IntYards and IntYards2 for lateral yards and the fumble
        ' chance.
        FuYards = Game.Dice(1)
        IntYards = Game.Dice(2)
        IntYards2 = Game.Dice(3)
        ShowDice("Int", False)
        ' A return penalty is flagged only if there is no lateral, Dice(2) is 1, the last digit of
        ' Dice(1) is at most PenCheck, and Dice(3) is odd.
        If glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).LateralInt = 0 And Game.Dice(2) = 1 And Game.Dice(1) Mod 10 <= Game.PenCheck And Game.Dice(3) Mod 2 = 1 Then sPen = True
        If glUserOpt.Test_PenReturn Then sPen = True
        If Game.Play.NeedXP Then sNoPen = True
        ' sNoPen is applied last, so it overrides both the dice check and the Test_PenReturn
        ' option.
        If sNoPen Then sPen = False
        ' PenRn saves the catch spot before it moves. If the return later ends at or behind the
        ' goal line, this value decides touchback versus safety.
        PenRn = Game.YardLine + Game.Play.ReturnYds
        '*************************************************
        '* Return Rating of Interceptor
        '*************************************************
        TD = Game.Players(1 - Game.Poss).Players(Game.Play.PlayerInt).Def.IntRat
        ' TD here is the interceptor's return rating, not a score flag; 0 defaults to 8. The
        ' tables below favour lower values: ratings 1–2 can auto-score and the breakaway threshold
        ' ID grows as the rating drops.
        If TD = 0 Then TD = 8
        ' On PlayType 13 or a fake field goal the rating improves by 3. The floor of 1 keeps table
        ' positions such as (TD - 1) * 2 from going below the start of the strings.
        If Game.Play.PlayType = 13 Or glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).FakeFG Then
            TD -= 3
            If TD < 1 Then TD = 1
        End If

        ' The ball was caught in the end zone.
        If Game.YardLine + Game.Play.ReturnYds > 99 Then
            If Game.Play.NeedXP Then
                ShowComm(("Pass\Int"), ("InterceptedEZXP"), "", False, False)
            Else
                ShowComm(("Pass\Int"), ("InterceptedEZ"), "", False, False)
            End If
            ' A rating above 4 downs the ball for a touchback at the 20 and ends the play here.
            ' Ratings 1–4, and all conversion attempts, go on to a runback.
            If TD > 4 And Not Game.Play.NeedXP Then
                If Not Game.Play.NeedXP Then ShowComm(("Pass\PassGeneral"), ("TB"), "", False, False)

                ChangePossession(False, True)
                Game.Play.TB = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).TB = True
                Game.YardLine = 20
                If glSeasonRules.TB25 Then
                End If
                Game.Play.PlayType = 4
                If Not Game.Play.FlagDown Then FinishPlay(False)
                Exit Sub
            End If
        End If
        ' This second roll's Dice values drive the return tables and the breakaway check below.
        glGlobal.RollDiceTitle = ("IR")
        RollDice()
        ShowDice("IR", False)
        ' YardLine moves to the catch spot before possession changes hands.
        Game.YardLine = Game.YardLine + Game.Play.ReturnYds
        Dim IntercPlayer As String = fGetNameP(Game.Players(1 - Game.Poss).Players(Game.Play.PlayerInt).UID)
        ' Catch commentary is shown only when the catch spot is short of 100. It picks the
        ' lineman, linebacker or pass-band variant, and the lineman and linebacker cases repeat
        ' the 5→3 and 6→4 penalty code remap.
        If Game.YardLine < 100 Then
            If fAmIDL(Game.Play.PlayerInt, 1 - Game.Poss) And Game.Play.PassLength < 5 Then
                ShowComm(("Pass\Int"), ("InterceptedDLNormal"), IntercPlayer, False, False)
                If Game.Play.PenNo = 5 Then Game.Play.PenNo = 3
                If Game.Play.PenNo = 6 Then Game.Play.PenNo = 4
            ElseIf fAmILB(Game.Play.PlayerInt, 1 - Game.Poss) And Game.Play.PassLength = 1 Then
                ShowComm(("Pass\Int"), ("InterceptedLBLong"), IntercPlayer, False, False)
                If Game.Play.PenNo = 5 Then Game.Play.PenNo = 3
                If Game.Play.PenNo = 6 Then Game.Play.PenNo = 4
            Else
                Select Case Game.Play.PassLength
                    Case 1, 2
                        ShowComm(("Pass\Int"), ("InterceptedMLL"), IntercPlayer, False, False)
                    Case Else
                        ShowComm(("Pass\Int"), ("InterceptedSMSM"), IntercPlayer, False, False)
                End Select
            End If


        End If
        ' TOYL takes the original line of scrimmage and RetYL records where the runback starts
        ' once possession has changed.
        Game.Play.TOYL = Game.Play.OriginalYardLine
        ChangePossession(True, False)
        Game.Play.RetYL = Game.YardLine
        '*************************************************
        '* Determine Return Yards
        '*************************************************
        Select Case Game.Dice(1)
            ' Each table string holds one slot per rating. For TD = 4, the base is Mid$ from
            ' position 1 + (4 - 3) * 2 = 3, two characters long, and the Dice(3) multiplier is the
            ' single character at position 4 - 2 = 2. Ratings 1–2 skip the table and run the ball
            ' to the goal line.
            Case Is < 6
                If TD < 3 Then
                    Game.Play.ReturnYds = 100 - Game.YardLine
                    AutoTD = True
                Else
                    Game.Play.ReturnYds = Val(Mid$("504030201010", 1 + (TD - 3) * 2, 2))
                    Game.Play.ReturnYds = Game.Play.ReturnYds + Val(Mid$("666664", TD - 2, 1)) * Game.Dice(3)
                    If Val(Mid$("666664", TD - 2, 1)) Mod 2 = 0 Then
                        If glInternet.Connected Then IRN("Int Yds +")
                        Game.Play.ReturnYds = Game.Play.ReturnYds
                    End If
                End If
            ' Only rating 1 auto-scores in this band. The other ratings read two-character bases
            ' from position 1 + (TD - 2) * 2 and multipliers from position TD - 1.
            Case Is < 21
                If TD = 1 Then
                    Game.Play.ReturnYds = 100 - Game.YardLine
                    AutoTD = True
                Else
                    Game.Play.ReturnYds = Val(Mid$("60504030201000", 1 + (TD - 2) * 2, 2))
                    Game.Play.ReturnYds = Game.Play.ReturnYds + Val(Mid$("4211111", TD - 1, 1)) * Game.Dice(3)
                    If Val(Mid$("4211111", TD - 1, 1)) Mod 2 = 0 Then
                        If glInternet.Connected Then IRN("Int Yds +")
                        Game.Play.ReturnYds = Game.Play.ReturnYds
                    End If
                End If
            ' From this band on, every rating uses the tables: bases from position 1 + (TD - 1) *
            ' 2, and here a multiplier on Dice(3) from position TD.
            Case Is < 41
                Game.Play.ReturnYds = Val(Mid$("4040303020150500", 1 + (TD - 1) * 2, 2))
                Game.Play.ReturnYds = Game.Play.ReturnYds + Val(Mid$("62211111", TD, 1)) * Game.Dice(3)
                If Val(Mid$("62211111", TD, 1)) Mod 2 = 0 Then
                    If glInternet.Connected Then IRN("Int Yds +")
                    Game.Play.ReturnYds = Game.Play.ReturnYds
                End If
            ' These two bands add Dice(3) once to the rating's base instead of using a multiplier.
            Case Is < 61
                Game.Play.ReturnYds = Val(Mid$("4030231813080300", 1 + (TD - 1) * 2, 2))
                Game.Play.ReturnYds = Game.Play.ReturnYds + Game.Dice(3)
            Case Is < 81
                Game.Play.ReturnYds = Val(Mid$("3020131007030000", 1 + (TD - 1) * 2, 2))
                Game.Play.ReturnYds = Game.Play.ReturnYds + Game.Dice(3)
            ' In this band the yards come from the multiplier string times Dice(3).
            Case Is < 96
                Game.Play.ReturnYds = Val(Mid$("0000000000000000", 1 + (TD - 1) * 2, 2))
                Game.Play.ReturnYds = Game.Play.ReturnYds + Val(Mid$("32111100", TD, 1)) * Game.Dice(3)
            ' The top band's slots include a leading minus sign, which Val reads as part of the
            ' number, so these returns lose ground before Dice(3) is added.
            Case Else
                Game.Play.ReturnYds = Val(Mid$("-5-5-5-7-7-7-7-9", 1 + (TD - 1) * 2, 2))
                Game.Play.ReturnYds = Game.Play.ReturnYds + Game.Dice(3)
        End Select

        ' ID is the breakaway threshold on Dice(1), higher for stronger (lower) ratings.
        Select Case TD
            Case Is = 1
                ID = 20
            Case Is = 2
                ID = 5
            Case Is = 3
                ID = 4
            Case Is = 4
                ID = 3
            Case Is = 5
                ID = 2
            Case Else
                ID = 1
        End Select
        ' Breakaways apply only to PassLength bands 4 and 5 when no auto-score was set. With TD =
        ' 3, ID goes 4 → 8, and to 16 on an outside pass, so Dice(1) ≤ 16 runs the ball to the
        ' goal line.
        If Game.Play.PassLength > 3 And Not AutoTD Then
            ID = ID * 2
            If Game.Play.PassOutside Then ID = ID * 2
            If Game.Dice(1) <= ID Then
                Game.Play.ReturnYds = 100 - Game.YardLine
                ' If fAmIDL is true for PlayerInt on side Game.Poss, the full-length run is
                ' replaced by (fRand(3, 1) - 1) * 10 + Dice(3).
                If fAmIDL(Game.Play.PlayerInt, Game.Poss) Then
                    IRN(("Int New AutoTD"))
                    Game.Play.ReturnYds = (fRand(3, 1) - 1) * 10 + Game.Dice(3)
                End If
            End If
        End If
        ' Under the College option in overtime, the return is wiped to 0 when the side now in
        ' possession leads in Pts(0, …).
        If glUserOpt.College Then
            If glGA(glGlobal.RTSGame).OT Then
                If glGA(glGlobal.RTSGame).Pts(0, Game.Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - Game.Poss) Then
                    Game.Play.ReturnYds = 0
                End If

            End If
        End If
        If Game.Play.NeedXP Then

        End If
        ' On a conversion attempt, a return under 10 yards has a fRand(2, 1) = 1 chance to become
        ' 5 + fRand(9, 1).
        If Game.Play.ReturnYds < 10 And Game.Play.NeedXP And fRand(2, 1) = 1 Then Game.Play.ReturnYds = 5 + fRand(9, 1)

        ' These two clamps keep the end spot between 0 and 100 before it is applied.
        If (Game.Play.ReturnYds + Game.YardLine) > 99 Then Game.Play.ReturnYds = 100 - Game.YardLine
        If Game.YardLine + Game.Play.ReturnYds < 0 Then Game.Play.ReturnYds = -Game.YardLine
        ' Only a return of 10 or more from a spot past the goal line can draw the rolled return
        ' penalty. Codes 11, 12, 15 and 16 are then marked with PenReturn = -1.
        If Game.Play.ReturnYds >= 10 And Game.YardLine > 0 Then
            If sPen Then GetPenalty(3)
            Select Case Game.Play.PenNo
                Case 11, 12, 15, 16
                    Game.Play.PenReturn = -1
            End Select

        Else
            ' On shorter returns, any penalty with codes 11, 12, 15 or 16 is wiped entirely, flag
            ' included.
            Select Case Game.Play.PenNo
                Case 11, 12, 15, 16
                    Game.Play.PenNo = 0
                    Game.Play.FlagDown = False
                    Game.Play.PenLength = 0
                    Game.Play.PenReturn = 0
                    Game.Play.PenTeam = 0
            End Select
        End If
        glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).InterceptedYds = Game.Play.ReturnYds
        Game.YardLine = Game.Play.ReturnYds + Game.YardLine
        ' A return into the end zone scores. On a conversion attempt the interceptor is credited
        ' with the conversion through PT2Player and Good; otherwise the touchdown flags are set,
        ' and CheckExcessive runs only with no flag down.
        If Game.YardLine > 99 Then
            If Game.Play.NeedXP Then
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).PT2Player = Game.Players(Game.Poss).Players(Game.Play.PlayerInt).UID
                Game.Play.Good = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).Good = True
            Else
                Game.Play.TD = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).TD = True
                Game.Play.RushTD = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).IntTD = True
                Game.Play.IntTD = True
                If Not Game.Play.FlagDown Then CheckExcessive()
            End If
        ElseIf Game.YardLine < 1 Then
            ' A ball caught in the end zone and not brought out is a touchback at the 20; one
            ' caught in the field and carried back behind the goal line is a safety.
            If PenRn > 99 Then
                Game.YardLine = 20
                If glSeasonRules.TB25 Then
                End If

                Game.Play.TB = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).TB = True

            Else
                Game.Play.SAF = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).SAF = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).IntSaf = True
            End If
        Else
            ' A last FuYards digit of 7 or 9 puts the runner out of bounds, unless a lateral is
            ' pending.
            If (FuYards Mod 10 = 7 Or FuYards Mod 10 = 9) And glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).LateralInt = 0 Then
                Game.Play.OB = True
                Game.Play.PlayOB = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).OB = True
            End If
        End If
        'Changes If Ball is lateraled back to LB
        If glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).LateralInt > 0 And Not Game.Play.TD And Not Game.Play.SAF And Not Game.Play.TB Then
            If Not Game.Play.TD And Not Game.Play.SAF And Not Game.Play.TB Then
                ' The lateral goes to the first other eligible defender with an IntNum, in roster
                ' order. This search has no weighting and no Hail Mary filter. If nobody
                ' qualifies, LateralPlayer keeps whatever value it held.
                For X = 1 To Game.Players(Game.Poss).Players.Count - 1
                    xPlayer = Game.Players(Game.Poss).Players(X)
                    If xPlayer.Def.DefPos > 0 Then
                        If Not xPlayer.InjNew_Inj Then
                            If Not xPlayer.UID = glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                                If Not xPlayer.UID = glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                                    If xPlayer.Def.IntNum > 0 Then
                                        If Not X = glGame(glGlobal.RTSGame).Play.PlayerInt Then
                                            glGame(glGlobal.RTSGame).Play.LateralPlayer = X
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    xPlayer = Nothing
                Next
                ' The out-of-bounds flags set above are cleared because the play continues with
                ' the lateral.
                Game.Play.OB = False
                Game.Play.PlayOB = False
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).OB = False

                CommReturnLateral(Game.Players(Game.Poss).Players(Game.Play.PlayerInt).sName, Game.Players(Game.Poss).Players(Game.Play.LateralPlayer).sName)
                ' An odd FuYards means the lateral is dropped; the fumble is charged to the
                ' interceptor and FumbleIt is called with its third argument True.
                If FuYards Mod 2 = 1 Then
                    ShowComm(("Lateral\LateralInt"), ("LateralDropped"), Trim$(Game.Players(Game.Poss).Players(Game.Play.LateralPlayer).sName), False, False)
                    glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).FumblePlayer = Game.Players(Game.Poss).Players(Game.Play.PlayerInt).UID
                    Game.Play.NoShowFumble = True
                    FumbleIt(False, False, True, False, False, False, False)
                Else
                    ' A caught lateral gains IntYards * 6 + IntYards2, so dice of 3 and 4 give 22
                    ' yards. The gain is capped at the goal line, and reaching 100 scores the same
                    ' way as the runback above.
                    glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).LateralYds = IntYards * 6 + IntYards2
                    If (Game.YardLine + glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).LateralYds) > 99 Then glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).LateralYds = 100 - Game.YardLine
                    Game.YardLine = Game.YardLine + glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).LateralYds
                    If Game.YardLine >= 100 Then
                        If Game.Play.NeedXP Then
                            glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).PT2Player = Game.Players(Game.Poss).Players(Game.Play.PlayerInt).UID
                            Game.Play.Good = True
                            glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).Good = True
                        Else
                            Game.Play.TD = True
                            glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).TD = True
                            Game.Play.RushTD = True
                            glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).IntTD = True
                            Game.Play.IntTD = True
                            If Not Game.Play.FlagDown Then CheckExcessive()
                        End If
                    End If

                    CommLateralYards()
                    ' LateralInt served only as a nonzero trigger until now; from here it holds
                    ' the lateral receiver's UID.
                    glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).LateralInt = Game.Players(Game.Poss).Players(Game.Play.LateralPlayer).UID
                End If
            End If
        Else
            ' Returns over 10 yards, outside PlayType 13 and with penalties allowed, fumble when
            ' IntYards is 0 unless the play already ended in a safety, touchdown or out of bounds.
            ' Return commentary is skipped once the play record shows a fumble.
            If Game.Play.ReturnYds > 10 And Not Game.Play.PlayType = 13 And Not sNoPen Then
                If IntYards = 0 Then
                    If Not Game.Play.SAF And Not Game.Play.TD And Not Game.Play.OB Then
                        glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).FumblePlayer = Game.Players(Game.Poss).Players(Game.Play.PlayerInt).UID
                        FumbleIt(False, False, False, False, False, False, False)
                    End If
                End If
                If Not glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).Fumble Then CommReturn(Trim$(Game.Players(Game.Poss).Players(Game.Play.PlayerInt).sName), False)
            Else
                CommReturn(Trim$(Game.Players(Game.Poss).Players(Game.Play.PlayerInt).sName), False)
            End If
        End If
        Game.Play.PlayType = 4
        If Game.PassCatch >= 40 Then Game.Play.PlayType = 4
        ' FinishPlay is left for the penalty handling whenever a flag is down.
        If Not Game.Play.FlagDown Then FinishPlay(False)

        Game = Nothing
    End Sub
    ''' <summary>
    ''' Path for a lineman catching the ball at the line. The catch distance is -5 + fRand(2, 1),
    ''' the interceptor comes from GetIntDefLine, and the runback is 9 + fRand(90, 1). Return
    ''' penalties with codes 11, 12, 15 or 16 are always cleared here, and no new one is rolled.
    ''' </summary>
    Sub InterceptionDL()
        Dim Game = glGame(glGlobal.RTSGame), sQB As String = ""
        If Game.Play.PassOutside Then sQB = "O"
        If Game.sHurry(Game.Poss) And Not Game.Play.PassOutside Then sQB = "I"
        Game.Play.TOYL = Game.Play.OriginalYardLine
        If Game.Play.NeedXP Then Game.Play.NeedXP = Game.Play.NeedXP
        glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).Play = 4

        IRN(("Int DL"))
        Game.Play.ReturnYds = -5 + fRand(2, 1)
        Game.PassCatch = Game.Play.ReturnYds
        If glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).HailMary Then
            ShowComm(("Pass\HailMary"), ("HailMary"), "", False, False)
        Else
            Select Case Game.Play.PassLength
                Case 1
                    ShowComm(("Pass\Throw"), ("ThrowL" & sQB), "", False, False)
                Case 2
                    ShowComm(("Pass\Throw"), ("ThrowML" & sQB), "", False, False)
                Case 3
                    ShowComm(("Pass\Throw"), ("ThrowM" & sQB), "", False, False)
                Case 4
                    ShowComm(("Pass\Throw"), ("ThrowMS" & sQB), "", False, False)
                Case 5
                    If Game.Play.PlayNumber = 4 Then
                        ShowComm(("Pass\Throw"), ("ThrowSC"), "", False, False)
                    ElseIf Game.Play.PlayNumber = 5 Then
                        ShowComm(("Pass\Throw"), ("ThrowSRB" & sQB), "", False, False)
                    Else
                        ShowComm(("Pass\Throw"), ("ThrowS" & sQB), "", False, False)
                    End If
            End Select
        End If
        glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).Yards = Game.Play.ReturnYds
        glGlobal.RollDiceTitle = ("Int DL")
        RollDice()
        ' GetIntDefLine must run before the interceptor's name is read for the commentary, since
        ' it sets PlayerInt.
        GetIntDefLine()
        ' TD here is the catch spot, not a rating; like PenRn in Interception, it decides
        ' touchback versus safety if the return ends behind the goal line.
        Dim TD As Integer = Game.YardLine + Game.Play.ReturnYds
        RollDice()
        glGlobal.RollDiceTitle = ("IR DL")
        Game.YardLine = Game.YardLine + Game.Play.ReturnYds
        If Game.Play.PlayerInt = 0 Then Game.Play.PlayerInt = 0
        ShowComm(("Pass\Int"), ("InterceptedDLUP"), fGetNameP(Game.Players(1 - Game.Poss).Players(Game.Play.PlayerInt).UID), False, False)
        ' The same 5→3 and 6→4 penalty code remap as in the other lineman cases.
        If Game.Play.PenNo = 5 Then Game.Play.PenNo = 3
        If Game.Play.PenNo = 6 Then Game.Play.PenNo = 4
        Game.Play.TOYL = Game.Play.OriginalYardLine
        ChangePossession(True, False)
        Game.Play.RetYL = Game.YardLine

        IRN(("Int DL Yds"))
        Game.Play.ReturnYds = 9 + fRand(90, 1)
        ' The runback is capped so the ball stops at the goal line.
        If (Game.Play.ReturnYds + Game.YardLine) > 99 Then Game.Play.ReturnYds = 100 - Game.YardLine


        '*************************************************
        '* Check for Penalty
        '*************************************************
        Select Case (Game.Play.PenNo)
            Case 11, 12, 15, 16
                Game.Play.PenNo = 0
                Game.Play.FlagDown = False
                Game.Play.PenLength = 0
                Game.Play.PenReturn = 0
                Game.Play.PenTeam = 0
        End Select
        glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).InterceptedYds = Game.Play.ReturnYds
        Game.YardLine = Game.Play.ReturnYds + Game.YardLine
        ' Past 99 is a touchdown, below 1 is a touchback or safety depending on the catch spot,
        ' and otherwise a Dice(1) ending in 7 or 9 puts the runner out of bounds.
        If Game.YardLine > 99 Then
            Game.Play.TD = True
            glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).TD = True
            glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).IntTD = True
            Game.Play.IntTD = True
        ElseIf Game.YardLine < 1 Then
            If TD > 99 Then
                Game.YardLine = 20
                If glSeasonRules.TB25 Then
                End If
                Game.Play.TB = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).TB = True
            Else
                Game.Play.SAF = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).SAF = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).IntSaf = True
            End If
        Else
            If (Game.Dice(1) Mod 10 = 7 Or Game.Dice(1) Mod 10 = 9) And glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).LateralInt = 0 Then
                Game.Play.OB = True
                Game.Play.PlayOB = True
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).OB = True
            End If
        End If

        ' A return over 10 yards fumbles when Dice(2) is 0, unless it already ended in a safety,
        ' touchdown or out of bounds; return commentary is skipped once a fumble is recorded.
        If Game.Play.ReturnYds > 10 Then
            If Game.Dice(2) = 0 Then
                If Not Game.Play.SAF And Not Game.Play.TD And Not Game.Play.OB Then
                    glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).FumblePlayer = Game.Players(Game.Poss).Players(Game.Play.PlayerInt).UID
                    FumbleIt(False, False, False, False, False, False, False)
                End If
            End If
            If Not glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).Fumble Then CommReturn(fGetNameP(Game.Players(Game.Poss).Players(Game.Play.PlayerInt).UID), False)
        Else
            CommReturn(fGetNameP(Game.Players(Game.Poss).Players(Game.Play.PlayerInt).UID), False)
        End If
        Game.Play.PlayType = 4
        If Not Game.Play.FlagDown Then FinishPlay(False)
        Game = Nothing
    End Sub
    ''' <summary>
    ''' Weighted pick of the intercepting lineman, written to Play.PlayerInt and the play-by-play
    ''' InterceptedBy.
    ''' </summary>
    Sub GetIntDefLine()
        Dim Game = glGame(glGlobal.RTSGame), X As Integer, Select_Array(80, 2) As Integer, TotalSelect As Integer, RollDL As Integer, CurNum As Integer, NumDL As Integer
        Game.Play.TOYL = Game.Play.OriginalYardLine
        For X = 1 To Game.Players(1 - Game.Poss).Players.Count - 1
            With Game.Players(1 - Game.Poss).Players(X)
                If fAmIDL(X, 1 - Game.Poss) Then
                    If Not .InjNew_Inj Then
                        If Not .UID = glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                            If Not .UID = glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                                ' Only uninjured linemen with IntNum = 0 who are not the
                                ' commentary sack players enter the draw, stored from row 1 of
                                ' Select_Array.
                                If .Def.IntNum = 0 Then
                                    NumDL += 1
                                    Select_Array(NumDL, 1) = X
                                    ' Weight is 16 - InjRat + 50 * Starter(1). With InjRat 4,
                                    ' Starter(1) = 1 gives 62 and Starter(1) = 0 gives 12, so a
                                    ' lineman with Starter(1) set is far more likely to be picked.
                                    Select_Array(NumDL, 2) = 16 - .InjRat + (50 * .Def.Starter(1))
                                    TotalSelect += Select_Array(NumDL, 2)
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Next X
        IRN(("Int Get DL"))
        RollDL = fRand(TotalSelect, 1)
        ' The first lineman whose running weight total reaches RollDL is chosen. With no
        ' qualifying lineman the loop does not run and PlayerInt keeps its earlier value.
        For X = 1 To NumDL
            CurNum += Select_Array(X, 2)
            If RollDL <= CurNum Then
                Game.Play.PlayerInt = Select_Array(X, 1)
                glGA(glGlobal.RTSGame).GAPBP(Game.PBPNo).InterceptedBy = Game.Players(1 - Game.Poss).Players(Select_Array(X, 1)).UID
                Exit For
            End If
        Next X
        Game = Nothing
    End Sub
End Module
