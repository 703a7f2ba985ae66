''' <summary>
''' Picks which offensive players fill the tight end, running back, wide receiver and general
''' receiver slots for the team in possession in glGame(glGlobal.RTSGame). Each Get*Form_New routine
''' follows the same path. On the very first call it counts the player already used by the chosen
''' play. Outside plain auto play it then adds key players, walking the roster in order or, at
''' random, in reverse. Finally it fills the remaining slots by weighted random draws over eligible
''' players. Eligibility comes from fCanSelectWR and fCanSelectRB, whose sFirst argument loosens the
''' rules from 0 to 2. fGetBBForm and fGetFBForm fill the specialist back slots for GetRBForm_New,
''' and fGetBBForm keeps its choice across calls in the team's BB and BBCount fields.
''' </summary>
Module AI_Formation_Get

    ''' <summary>
    ''' Places up to sNo players with Rec.Pos 5, counting the play's own player and key players
    ''' first when sVeryFirst is True, then drawing the rest by weight. A weight is 100 times
    ''' Rec.CPG, so CPG 3 gives 300. On third down a PRR below 3 doubles that to 600, and on fourth
    ''' down it triples it to 900.
    ''' </summary>
    Public Sub GetTEForm_New(ByVal sNo As Integer, ByVal sFirst As Integer, ByVal sVeryFirst As Boolean)
        '============================================================================
        'Date       Version     Tag         Description
        '============================================================================
        '           1.01f                   TE's and WR's share the
        '                                   same numbering so can be
        '                                   dealt with together.
        '============================================================================

        Dim TEAdded As Integer = 0
        Dim AddNo As Integer = 0
        ' Weights and roster indexes share positions 1 to 20 in these two arrays; slot 0 is left
        ' unused.
        Dim PassWeighting(20) As Integer
        Dim CumWeight As Integer = 0
        Dim WR_ID(20) As Integer
        Dim Val As Integer = 0
        Dim Weight As Integer = 0
        Dim DownPassCnt As Integer = 0
        Dim WRCnt As Integer = 0
        Dim BBInSet As Boolean = True
        Dim GamesPerTeam As Integer = glSeasonOpt.GamesPT
        Dim WR As c_PlayerStats
        Dim p_Index As Integer, k As Integer

        Dim g As c_Game = glGame(glGlobal.RTSGame)
        If GamesPerTeam < 14 Then GamesPerTeam = 14

        If sVeryFirst = True Then

            ' Counts eligible Rec.Pos 5 players who are not named Blocking TE; this DownPassCnt
            ' later decides whether blocking TEs may join the weighted pool. RecNos is read from
            ' index 1, so its entry 0 never takes part.
            For k = 1 To g.Teams(g.Poss).RecNos.Count - 1
                p_Index = g.Teams(g.Poss).RecNos(k)
                If fCanSelectWR(g.Teams(g.Poss).RecNos(k), 5, sFirst) = True Then
                    If g.Players(g.Poss).Players(p_Index).sName <> "Blocking TE" Then
                        DownPassCnt += 1
                    End If
                End If
            Next

            ' On plays 9 and 3, the player in g.Play.Player already fills one slot when his
            ' Rec.Pos is 5, so he is counted both as added and as a non-blocking TE.
            Select Case g.Play.ThisPlay
                Case Is = 9
                    If g.Players(g.Poss).Players(g.Play.Player).Rec.Pos = 5 Then
                        TEAdded = 1
                        DownPassCnt += 1
                    End If
                Case Is = 3
                    If g.Players(g.Poss).Players(g.Play.Player).Rec.Pos = 5 Then
                        TEAdded = 1
                        DownPassCnt += 1
                    End If
            End Select

            ' TEAdded is at most 1 at this point, so this exit is taken only when a single TE was
            ' wanted and the play's player supplies him.
            If TEAdded = sNo Then
                Exit Sub
            End If

            ' Key players are forced in only when the game is not on auto play, when
            ' glRTS.InProgress is True, or when ForceAutoPlay is set.
            If g.AutoPlay = False Or glRTS.InProgress = True Or g.ForceAutoPlay = True Then
                Dim StartFrom As Integer = 1
                Dim [goTo] As Integer = g.Teams(g.Poss).RecNos.Count - 1
                Dim stepBy As Integer = 1
                ' When fRand(2, 0) returns 1 and the team's TEKey is 2, the roster is walked from
                ' its last index back to 1. This lets a different key player be taken first when
                ' more are keyed than slots remain.
                If fRand(2, 0) = 1 And g.Teams(g.Poss).TEKey = 2 Then
                    [goTo] = 1
                    StartFrom = g.Teams(g.Poss).RecNos.Count - 1
                    stepBy = -1
                End If

                ' Like the WR and receiver forms, this loop stops once sNo TEs are placed, so
                ' selectable key TEs are added only up to that count.
                For k = StartFrom To [goTo] Step stepBy
                    p_Index = g.Teams(g.Poss).RecNos(k)
                    WR = g.Players(g.Poss).Players(p_Index)
                    If fCanSelectWR(p_Index, 5, sFirst) = True Then
                        If WR.Key = True Then
                            AddWR(p_Index)
                            TEAdded += 1
                            If TEAdded = sNo Then Exit For
                        End If
                    End If
                    WR = Nothing

                Next
            End If

            ' Any shortfall left after the key players falls through to the weighted draw, with
            ' TEAdded already counting those placed.
            If TEAdded = sNo Then
                Exit Sub
            End If
        End If

        BBInSet = True
        ' Blocking TEs stay in the pool unless the non-blocking TEs counted above can fill all sNo
        ' slots and sFirst is 0 (compared against False). DownPassCnt is only counted when
        ' sVeryFirst is True, so on later calls it stays 0 and blocking TEs stay eligible.
        If DownPassCnt >= sNo And sFirst = False Then
            BBInSet = False
        End If

        ' One weighted draw is made per remaining slot. The pool is rebuilt every round, so the
        ' PickedRec and PickedRB checks in fCanSelectWR see the state left by the previous pick,
        ' and a round with no candidates adds nobody.
        For AddNo = 1 To sNo - TEAdded

            WRCnt = 0
            CumWeight = 0

            For k = 1 To g.Teams(g.Poss).RecNos.Count - 1

                p_Index = g.Teams(g.Poss).RecNos(k)
                WR = g.Players(g.Poss).Players(p_Index)

                ' With BBInSet True, a player named Blocking TE is pooled on his name alone,
                ' without fCanSelectWR having to accept him.
                If fCanSelectWR(p_Index, 5, sFirst) = True Or (BBInSet = True And Trim(WR.sName) = "Blocking TE") Then

                    WRCnt += 1
                    WR_ID(WRCnt) = p_Index

                    Weight = WR.Rec.CPG * 100

                    If glGame(glGlobal.RTSGame).Down = 3 Then
                        If WR.Rec.PRR < 3 Then
                            Weight *= 2
                        End If
                    End If

                    If glGame(glGlobal.RTSGame).Down = 4 Then
                        If WR.Rec.PRR < 3 Then
                            Weight *= 3
                        End If
                    End If

                    ' A zero CPG still gets weight 1 so the player stays drawable; only the
                    ' key-resting rule below can set the weight back to 0.
                    If Weight = 0 Then
                        Weight = 1
                    End If

                    ' For sFirst 0 or 1 outside plain auto play, a resting key player keeps his
                    ' place in the list but gets weight 0, so he adds nothing to the running
                    ' total.
                    If (g.AutoPlay = False Or g.ForceAutoPlay = True Or glRTS.InProgress = True) And sFirst < 2 Then
                        If WR.Key = True Then
                            If WR.Resting > 0 Then
                                Weight = 0
                            End If
                        End If
                    End If

                    PassWeighting(WRCnt) = Weight
                    CumWeight += PassWeighting(WRCnt)
                End If
                WR = Nothing
            Next

            Val = 0
            ' The first candidate whose running total reaches the drawn value is added. Weights
            ' 300, 0 and 100 give totals 300, 300 and 400, so a draw of 350 passes over the
            ' zero-weight second candidate and picks the third.
            Weight = fRand(CumWeight, 0)

            For k = 1 To WRCnt
                Val += PassWeighting(k)
                If Weight <= Val Then
                    AddWR(WR_ID(k))
                    Exit For
                End If
            Next

        Next

        g = Nothing

    End Sub

    ''' <summary>
    ''' Reports whether sP is a back the team fills through its own specialist slot: RB.Pos 1 when
    ''' BBInGame is set, or RB.Pos 2 when FBInGame is set. With sFirst 2 it always returns False, so
    ''' at the loosest level such players may be used as ordinary backs.
    ''' </summary>
    Public Function fIsFBBB(ByVal sP As Integer, ByVal sFirst As Integer) As Boolean
        '============================================================================
        'Date       Version     Tag         Description
        '============================================================================
        '06/12/14   1.03A      1.03A        fIsFBBB - Added to try and
        '                                   find an answer to why
        '                                   there are all blockers
        '                                   in the set for no good
        '                                   reason.
        '============================================================================

        Dim OK As Boolean = False
        Dim g As c_Game = glGame(glGlobal.RTSGame)

        If g.Teams(g.Poss).BBInGame = True Then
            If g.Players(g.Poss).Players(sP).RB.Pos = 1 Then
                OK = True
            End If
        End If

        If g.Teams(g.Poss).FBInGame = True Then
            If g.Players(g.Poss).Players(sP).RB.Pos = 2 Then
                OK = True
            End If
        End If

        If sFirst = 2 Then
            OK = False
        End If

        g = Nothing

        Return OK
    End Function

    ''' <summary>
    ''' Decides whether roster index sPlayer of the team in possession may be placed as a back in
    ''' position sPos, where 0 accepts any RB.Pos. The tests are nested, so every one must pass: the
    ''' player is not already picked as back or receiver, has no new injury, has a UID above 0, is
    ''' not fatigued or resting, and is not the team's QB.
    ''' </summary>
    Public Function fCanSelectRB(ByVal sPlayer As Integer, ByVal sPos As Integer, ByVal sFirst As Integer) As Boolean
        '============================================================================
        'Date       Version     Tag         Description
        '============================================================================
        '           1.01f
        '17/03/18   1.04H      1.04H       Reversing code from 1.04E
        '06/04/18   1.04I      1.04I       The injury code needs to
        '                                  take precedence over sFirst.
        '============================================================================
        Dim OK As Boolean = False
        Dim g As c_Game = glGame(glGlobal.RTSGame)
        ' The quarterback is matched by UID rather than by roster index.
        Dim IDQB As Integer = g.Players(g.Poss).Players(g.QB(g.Poss)).UID

        Dim PS As c_PlayerStats = g.Players(g.Poss).Players(sPlayer)

        '1.04I Code to prevent injured players playing.
        If PS.PickedRB = False Then
            ' The injury test sits outside the sFirst tests, so no sFirst value lets an injured
            ' player through.
            If PS.InjNew_Inj = False Then
                If PS.UID > 0 Then
                    ' sFirst sets the level: 0 applies every test, 1 lets resting players through,
                    ' and 2 also lets fatigued players through.
                    If fIsFatigued(glGame(glGlobal.RTSGame).Poss, sPlayer) = False Or sFirst = 2 Then
                        If PS.Resting <= 0 Or sFirst > 0 Then
                            If (PS.UID <> IDQB) Then
                                If PS.RB.Pos = sPos Or sPos = 0 Then
                                    ' PickedRec stops a player already placed as a receiver from
                                    ' also taking a back slot.
                                    If PS.PickedRec = False Then
                                        OK = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        PS = Nothing
        g = Nothing

        Return OK
    End Function

    ''' <summary>
    ''' Draws one back with RB.Pos 2 for the fullback slot, weighted by RB.RPG plus 1 so that a
    ''' player with no rushes still has weight 1. RPG values of 0 and 4 give running totals of 1 and
    ''' 6. Returns True only when a player was added.
    ''' </summary>
    Function fGetFBForm(ByVal sFirst As Integer) As Boolean

        Dim PassWeighting(20) As Integer
        Dim CumWeight As Integer
        Dim RB_ID(20) As Integer
        Dim Val As Integer
        Dim Weight As Integer
        Dim RBCnt As Integer
        fGetFBForm = False

        Dim p_Index As Integer, k As Integer, s As Integer
        Dim g As c_Game = glGame(glGlobal.RTSGame)

        For k = 1 To g.Teams(g.Poss).RBNos.Count - 1
            p_Index = g.Teams(g.Poss).RBNos(k)
            Dim RB As c_PlayerStats = g.Players(g.Poss).Players(p_Index)

            If fCanSelectRB(p_Index, 2, sFirst) = True Then

                s = RB.RB.RPG + 1

                RBCnt += 1
                RB_ID(RBCnt) = p_Index

                PassWeighting(RBCnt) = s
                CumWeight += PassWeighting(RBCnt)
            End If
            RB = Nothing


        Next

        ' With no eligible back it returns False without adding anyone, and GetRBForm_New leaves
        ' the slot to its general draw.
        If CumWeight = 0 Then
            Exit Function
        End If

        Val = 0
        Weight = fRand(CumWeight, 0)

        For k = 1 To RBCnt
            Val += PassWeighting(k)
            If Weight <= Val Then
                AddRB(RB_ID(k))
                fGetFBForm = True
                Exit For
            End If
        Next

        g = Nothing

    End Function

    ''' <summary>
    ''' Fills the RB.Pos 1 slot and returns True when a player was added. It reuses the team's
    ''' stored BB for a stretch of calls before choosing again.
    ''' </summary>
    Function fGetBBForm(ByVal sFirst As Integer) As Boolean

        fGetBBForm = False
        Dim PassWeighting(10) As Integer
        Dim CumWeight As Integer
        Dim RB_ID(10) As Integer
        Dim Val As Integer
        Dim Weight As Integer
        Dim RBCnt As Integer
        Dim All_ID As Integer

        Dim p_Index As Integer, k As Integer, s As Integer
        Dim g As c_Game = glGame(glGlobal.RTSGame)
        ' The counter is decremented before the test. Once BBCount is set to 12, the next 11 calls
        ' reuse the stored player when fCanSelectRB accepts him, and the 12th chooses afresh. A
        ' stored player who is rejected also leads to a fresh choice.
        g.Teams(g.Poss).BBCount -= 1

        If g.Teams(g.Poss).BBCount > 0 Then
            If fCanSelectRB(g.Teams(g.Poss).BB, 1, sFirst) = True Then
                AddRB(g.Teams(g.Poss).BB)
                fGetBBForm = True
                Exit Function
            End If
        End If

        ' Candidates are weighted by RB.RPG plus 1, and at most 10 fit because slot 0 of each
        ' array is unused. While scanning, All_ID remembers the last roster entry named Blocking
        ' Back.
        For k = 1 To g.Teams(g.Poss).RBNos.Count - 1
            p_Index = g.Teams(g.Poss).RBNos(k)
            Dim RB As c_PlayerStats = g.Players(g.Poss).Players(p_Index)
            If Trim(RB.sName) = "Blocking Back" Then
                All_ID = p_Index
            End If

            If fCanSelectRB(p_Index, 1, sFirst) = True Then

                s = RB.RB.RPG + 1

                RBCnt += 1
                RB_ID(RBCnt) = p_Index

                PassWeighting(RBCnt) = s
                CumWeight += PassWeighting(RBCnt)
            End If
            RB = Nothing


        Next

        If CumWeight = 0 Then
            ' With no eligible back, that named Blocking Back is added without passing
            ' fCanSelectRB and becomes the stored BB. If no player has that name, nothing is added
            ' and False is returned.
            If All_ID > 0 Then
                AddRB(All_ID)
                g.Teams(g.Poss).BB = All_ID
                g.Teams(g.Poss).BBCount = 10 + fRand(4, 0)
                fGetBBForm = True
            End If
            Exit Function
        End If

        Val = 0
        Weight = fRand(CumWeight, 0)

        For k = 1 To RBCnt
            Val += PassWeighting(k)
            If Weight <= Val Then
                AddRB(RB_ID(k))
                ' The winner is stored with a fresh BBCount of 10 plus fRand(4, 0), which drives
                ' the reuse counted down above.
                g.Teams(g.Poss).BB = RB_ID(k)
                g.Teams(g.Poss).BBCount = 10 + fRand(4, 0)
                fGetBBForm = True
                Exit For
            End If
        Next

        g = Nothing


    End Function


    ''' <summary>
    ''' Places up to sNo backs. On the very first call it counts the play's own player, then fills
    ''' the blocking back and fullback slots, then adds key backs. Finally it draws the rest by
    ''' weight, with the weight rule chosen by play type and down.
    ''' </summary>
    Public Sub GetRBForm_New(ByVal sNo As Integer, ByVal sFirst As Integer, ByVal sVeryFirst As Boolean)

        Dim RBAdded As Integer = 0
        Dim AddNo As Integer = 0
        Dim PassWeighting(20) As Integer
        Dim CumWeight As Integer = 0
        Dim RB_ID(20) As Integer
        Dim Val As Integer = 0
        Dim Weight As Integer = 0
        Dim DownPassCnt As Integer = 0
        Dim FirstDown As Boolean = False
        Dim RBCnt As Integer = 0
        Dim TESCnt As Integer = 0
        Dim BBInSet As Boolean = False
        Dim FBInSet As Boolean = False
        Dim GamesPerTeam As Integer = glSeasonOpt.GamesPT
        Dim p_Index As Integer, k As Integer, s As Integer

        Dim g As c_Game = glGame(glGlobal.RTSGame)
        If GamesPerTeam < 14 Then GamesPerTeam = 14

        If sVeryFirst = True Then

            ' On plays 1, 4 and 11 the player in g.Play.Player already fills one back slot, and
            ' his RB.Pos shows whether the blocking back or fullback slot is taken.
            Select Case g.Play.ThisPlay
                Case 1, 4, 11
                    RBAdded = 1
                    If g.Players(g.Poss).Players(g.Play.Player).RB.Pos = 1 Then
                        BBInSet = True
                    End If
                    If g.Players(g.Poss).Players(g.Play.Player).RB.Pos = 2 Then
                        FBInSet = True
                    End If
            End Select

            If RBAdded = sNo Then
                Exit Sub
            End If

            ' The specialist slots are filled only when more than one back is wanted. A successful
            ' blocking back also marks the fullback slot as taken unless the team's glTeamDB entry
            ' has SingleWing set, so only those teams go on to add a fullback here.
            If sNo > 1 And g.Teams(g.Poss).BBInGame = True And BBInSet = False Then
                If fGetBBForm(sFirst) = True Then
                    RBAdded += 1
                    BBInSet = True
                    If glTeamDB(g.Teams(g.Poss).ID).SingleWing = False Then
                        FBInSet = True
                    End If
                End If
            End If

            If BBInSet = False And sNo > 1 Then
                BBInSet = False
            End If

            If RBAdded = sNo Then
                Exit Sub
            End If

            If sNo > 1 And g.Teams(g.Poss).FBInGame = True And FBInSet = False Then
                If fGetFBForm(sFirst) = True Then
                    RBAdded += 1
                End If
            End If

            If RBAdded = sNo Then
                Exit Sub
            End If

            ' Key backs are added here only when the game is not on auto play or when
            ' glRTS.InProgress is True.
            If g.AutoPlay = False Or glRTS.InProgress = True Then
                Dim StartFrom As Integer = 1
                Dim [goTo] As Integer = g.Teams(g.Poss).RBNos.Count - 1
                Dim stepBy As Integer = 1
                If fRand(2, 0) = 1 And g.Teams(g.Poss).RBKey = 2 Then
                    [goTo] = 1
                    StartFrom = g.Teams(g.Poss).RBNos.Count - 1
                    stepBy = -1
                End If

                For k = StartFrom To [goTo] Step stepBy
                    p_Index = g.Teams(g.Poss).RBNos(k)
                    Dim RB As c_PlayerStats = g.Players(g.Poss).Players(p_Index)

                    ' The count is checked before each player, so the loop stops as soon as sNo is
                    ' reached.
                    If RBAdded = sNo Then Exit For


                    ' Eligibility is tested with position 0 and sFirst 0, so key backs must pass
                    ' every fatigue and resting test whatever the caller's sFirst. fIsFBBB keeps
                    ' the specialist backs out of this path.
                    If fCanSelectRB(p_Index, 0, 0) = True Then
                        If RB.Key = True Then
                            If fIsFBBB(p_Index, sFirst) = False Then
                                AddRB(p_Index)
                                RBAdded += 1
                            End If
                        End If
                    End If
                    RB = Nothing

                Next
            End If

        End If

        If RBAdded = sNo Then
            Exit Sub
        End If

        ' On third down with 8 or more yards to go, FirstDown switches the weighting from rushing
        ' figures to receiving figures.
        If g.Down = 3 And g.ToGo >= 8 Then
            FirstDown = True
        End If

        RBCnt = 0
        CumWeight = 0
        DownPassCnt = 0

        For AddNo = 1 To sNo - RBAdded

            RBCnt = 0
            CumWeight = 0
            ' TESCnt is the number of slots still to fill, counting this round. With sNo 3 and one
            ' back already added, rounds 1 and 2 see 2 and 1.
            TESCnt = sNo - RBAdded - AddNo + 1

            For k = 1 To g.Teams(g.Poss).RBNos.Count - 1

                p_Index = g.Teams(g.Poss).RBNos(k)
                Dim RB As c_PlayerStats = g.Players(g.Poss).Players(p_Index)

                If fCanSelectRB(p_Index, 0, sFirst) = True Then
                    If fIsFBBB(p_Index, sFirst) = False Then
                        ' On play 11 the weight comes from RB.RatTD: 1 gives 80, each step roughly
                        ' halves it, and 7 gives 1. A rating of 2 is therefore four times as
                        ' likely to be drawn as a rating of 4.
                        If glGame(glGlobal.RTSGame).Play.ThisPlay = 11 Then
                            Select Case RB.RB.RatTD
                                Case 1
                                    s = 80
                                Case 2
                                    s = 40
                                Case 3
                                    s = 20
                                Case 4
                                    s = 10
                                Case 5
                                    s = 5
                                Case 6
                                    s = 3
                                Case 7
                                    s = 1
                            End Select
                        Else
                            ' Otherwise the base is Rec.CPG when FirstDown is set, or RB.RPG when
                            ' it is not. The receiving base is doubled on third down and tripled
                            ' on fourth when PRR is below 3; the rushing base is scaled the same
                            ' way when RB.WH is 1. For example, RPG 6 with WH 1 on fourth down
                            ' gives 18.
                            If FirstDown = True Then
                                s = RB.Rec.CPG
                                If glGame(glGlobal.RTSGame).Down = 3 And RB.Rec.PRR < 3 Then
                                    s *= 2
                                End If
                                If glGame(glGlobal.RTSGame).Down = 4 And RB.Rec.PRR < 3 Then
                                    s *= 3
                                End If
                            Else
                                s = RB.RB.RPG
                                If glGame(glGlobal.RTSGame).Down = 3 And RB.RB.WH = 1 Then
                                    s *= 2
                                End If
                                If glGame(glGlobal.RTSGame).Down = 4 And RB.RB.WH = 1 Then
                                    s *= 3
                                End If
                            End If
                            ' When a single back is wanted at sFirst 0, a player with CPG below 2
                            ' and RPG below 3 gets weight 0 and is left out. At sFirst 2 a zero
                            ' weight is raised to 1.
                            If sNo = 1 And sFirst = 0 Then
                                If RB.Rec.CPG < 2 And RB.RB.RPG < 3 Then
                                    s = 0
                                End If
                            End If
                            If sFirst = 2 And s = 0 Then
                                s = 1
                            End If
                        End If

                        ' Outside plain auto play, a resting key back gets weight 0 at sFirst 0 or
                        ' 1.
                        If (g.AutoPlay = False Or glRTS.InProgress = True) And sFirst < 2 Then
                            If RB.Key = True And sFirst <> 2 Then
                                If RB.Resting > 0 Then
                                    s = 0
                                End If
                            End If
                        End If

                        ' Only backs with a positive weight enter the list, so here, unlike in the
                        ' receiver routines, zero-weight players never take up a slot in the draw.
                        If s > 0 Then

                            RBCnt += 1
                            RB_ID(RBCnt) = p_Index

                            PassWeighting(RBCnt) = s
                            CumWeight += PassWeighting(RBCnt)

                        End If
                    End If
                End If

                RB = Nothing

            Next

            ' This applies in the fourth quarter when GetSituation reports above 4 and there are
            ' more candidates than slots left. If g.Play.RBRest is set, the first candidate who is
            ' the team's first listed back with RPG above 15 is dropped by zeroing his weight. He
            ' is kept if his weight is the whole total.
            If glGA(glGlobal.RTSGame).Quarter = 4 And GetSituation() > 4 Then
                If RBCnt > TESCnt Then
                    For k = 1 To RBCnt
                        Dim p_ID As Integer = RB_ID(k)
                        Dim RB As c_PlayerStats = g.Players(g.Poss).Players(p_ID)
                        If RB.RB.RPG > 15 And p_ID = g.Teams(g.Poss).RBNos(1) And g.Play.RBRest Then 'games would be ridiculous using BB
                            If PassWeighting(k) <> CumWeight Then
                                RB_ID(k) = 0
                                CumWeight = CumWeight - PassWeighting(k)
                                PassWeighting(k) = 0
                                Exit For
                            End If
                        End If
                        RB = Nothing
                    Next

                End If
            End If

            Val = 0
            ' The draw uses running totals, as in the other routines. Weights 80, 20 and 10 give
            ' totals 80, 100 and 110, so a draw of 90 picks the second back.
            Weight = fRand(CumWeight, 0)

            For k = 1 To RBCnt
                Val += PassWeighting(k)
                If Weight <= Val Then
                    AddRB(RB_ID(k))
                    Exit For
                End If
            Next

        Next

        g = Nothing
    End Sub

    ''' <summary>
    ''' Works as the receiver counterpart of fCanSelectRB, with the same nested tests and sFirst
    ''' levels, but checks the position on Rec.Pos. GetTEForm_New asks for 5, GetWRForm_New for 6,
    ''' and GetRecForm_New for 0, which accepts any position.
    ''' </summary>
    Public Function fCanSelectWR(ByVal sPlayer As Integer, ByVal sPos As Integer, ByVal sFirst As Integer) As Boolean
        '============================================================================
        'Date       Version     Tag         Description
        '============================================================================
        '17/03/18   1.04H      1.04H       Reversing 1.04B
        '06/04/18   1.04I      1.04i       Bug fixing injured and
        '                                  resting players playing.
        '============================================================================


        Dim OK As Boolean = False
        Dim g As c_Game = glGame(glGlobal.RTSGame)
        Dim IDQB As Integer = g.Players(g.Poss).Players(g.QB(g.Poss)).UID

        Dim PS As c_PlayerStats = g.Players(g.Poss).Players(sPlayer)


        '1.04I Code to prevent injured players playing
        If PS.PickedRec = False Then
            If PS.InjNew_Inj = False Then
                If PS.UID > 0 Then
                    If fIsFatigued(glGame(glGlobal.RTSGame).Poss, sPlayer) = False Or sFirst = 2 Then
                        If PS.Resting <= 0 Or sFirst > 0 Then
                            If (PS.UID <> IDQB) Then
                                If PS.Rec.Pos = sPos Or sPos = 0 Then
                                    If PS.PickedRB = False Then
                                        OK = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        PS = Nothing
        g = Nothing

        Return OK
    End Function

    ''' <summary>
    ''' Places up to sNo receivers with Rec.Pos 6, using the same three stages as the TE and back
    ''' routines. Only players with Rec.CPG above 0 enter the weighted pool.
    ''' </summary>
    Public Sub GetWRForm_New(ByVal sNo As Integer, ByVal sFirst As Integer, ByVal sVeryFirst As Boolean)
        Dim WRAdded As Integer = 0
        Dim AddNo As Integer = 0
        Dim PassWeighting(20) As Integer
        Dim CumWeight As Integer = 0
        Dim WR_ID(20) As Integer
        Dim Val As Integer = 0
        Dim Weight As Integer = 0
        Dim WRCnt As Integer = 0
        Dim p_Index As Integer, k As Integer, s As Integer

        Dim g As c_Game = glGame(glGlobal.RTSGame)
        '===============Loop through all players to see which can play================='

        If sVeryFirst = True Then

            ' On plays 3 and 9, the play's own player fills one slot only if his Rec.Pos is 6.
            Select Case g.Play.ThisPlay
                Case 3, 9
                    If g.Players(g.Poss).Players(g.Play.Player).Rec.Pos = 6 Then
                        WRAdded = 1
                    End If
            End Select

            If WRAdded = sNo Then
                Exit Sub
            End If

            If g.AutoPlay = False Or glRTS.InProgress = True Or g.ForceAutoPlay = True Then
                Dim StartFrom As Integer = 1
                Dim [goTo] As Integer = g.Teams(g.Poss).RecNos.Count - 1
                Dim stepBy As Integer = 1
                ' Key receivers are walked in reverse when fRand(2, 0) is 1 and WRKey is 2;
                ' GetRecForm_New reads the same WRKey.
                If fRand(2, 0) = 1 And g.Teams(g.Poss).WRKey = 2 Then
                    [goTo] = 1
                    StartFrom = g.Teams(g.Poss).RecNos.Count - 1
                    stepBy = -1
                End If

                For k = StartFrom To [goTo] Step stepBy
                    p_Index = g.Teams(g.Poss).RecNos(k)
                    Dim WR As c_PlayerStats = g.Players(g.Poss).Players(p_Index)
                    If fCanSelectWR(p_Index, 6, sFirst) = True Then
                        If WR.Key = True Then
                            AddWR(p_Index)
                            WRAdded += 1
                            If WRAdded = sNo Then Exit For
                        End If
                    End If
                    WR = Nothing
                Next
            End If

            If WRAdded = sNo Then
                Exit Sub
            End If
        End If

        For AddNo = 1 To sNo - WRAdded

            WRCnt = 0
            CumWeight = 0

            For k = 1 To g.Teams(g.Poss).RecNos.Count - 1

                p_Index = g.Teams(g.Poss).RecNos(k)
                Dim WR As c_PlayerStats = g.Players(g.Poss).Players(p_Index)

                If fCanSelectWR(p_Index, 6, sFirst) = True Then
                    ' Players without catches are never pooled here, so a round whose pool is
                    ' empty adds nobody.
                    If WR.Rec.CPG > 0 Then

                        WRCnt += 1
                        WR_ID(WRCnt) = p_Index

                        ' The third- and fourth-down bonuses apply only when PRR equals 1: CPG 4
                        ' becomes 8 on third down or 12 on fourth.
                        s = WR.Rec.CPG
                        'spreads passing over more y:ards
                        If glGame(glGlobal.RTSGame).Down = 3 And WR.Rec.PRR = 1 Then s *= 2
                        If glGame(glGlobal.RTSGame).Down = 4 And WR.Rec.PRR = 1 Then s *= 3

                        If s = 0 Then s = 1

                        If (g.AutoPlay = False Or glRTS.InProgress = True Or g.ForceAutoPlay = True) And sFirst < 2 Then
                            If WR.Key = True Then
                                If WR.Resting > 0 Then
                                    s = 0
                                End If
                            End If
                        End If

                        PassWeighting(WRCnt) = s
                        CumWeight += PassWeighting(WRCnt)
                    End If
                End If

                WR = Nothing


            Next

            Val = 0
            ' The running-total draw works as in GetTEForm_New; zero-weight resting key players
            ' stay listed but add nothing to the totals.
            Weight = fRand(CumWeight, 0)

            For k = 1 To WRCnt
                Val += PassWeighting(k)
                If Weight <= Val Then
                    AddWR(WR_ID(k))
                    Exit For
                End If
            Next

        Next

        g = Nothing

    End Sub

    ''' <summary>
    ''' Places up to sNo receivers of any Rec.Pos, following the same first-call, key-player and
    ''' weighted stages as GetWRForm_New.
    ''' </summary>
    Public Sub GetRecForm_New(ByVal sNo As Integer, ByVal sFirst As Integer, ByVal sVeryFirst As Boolean)
        '============================================================================
        'Date       Version     Tag         Description
        '============================================================================
        '13/01/17   1.04A      1.04A       Block Blocking TE's as
        '                                  receivers until all
        '                                  others are exhausted.
        '============================================================================

        Dim RecAdded As Integer = 0
        Dim AddNo As Integer = 0
        Dim PassWeighting(20) As Integer
        Dim CumWeight As Integer = 0
        Dim WR_ID(20) As Integer
        Dim Val As Integer = 0
        Dim Weight As Integer = 0
        Dim WRCnt As Integer = 0
        Dim p_Index As Integer, k As Integer, s As Integer

        Dim g As c_Game = glGame(glGlobal.RTSGame)

        If sVeryFirst = True Then

            ' On plays 3 and 9 one slot is counted as taken without checking the position of the
            ' play's player.
            Select Case g.Play.ThisPlay
                Case 3, 9
                    RecAdded = 1
            End Select

            If RecAdded = sNo Then
                Exit Sub
            End If

            If g.AutoPlay = False Or glRTS.InProgress = True Or g.ForceAutoPlay = True Then
                Dim StartFrom As Integer = 1
                Dim [goTo] As Integer = g.Teams(g.Poss).RecNos.Count - 1
                Dim stepBy As Integer = 1
                If fRand(2, 0) = 1 And g.Teams(g.Poss).WRKey = 2 Then
                    [goTo] = 1
                    StartFrom = g.Teams(g.Poss).RecNos.Count - 1
                    stepBy = -1
                End If

                For k = StartFrom To [goTo] Step stepBy
                    p_Index = g.Teams(g.Poss).RecNos(k)
                    Dim WR As c_PlayerStats = g.Players(g.Poss).Players(p_Index)

                    If fCanSelectWR(p_Index, 0, sFirst) = True Then
                        If WR.Key = True Then
                            AddWR(p_Index)
                            RecAdded += 1
                            If RecAdded = sNo Then Exit For
                        End If
                    End If
                    WR = Nothing
                Next
            End If

            If RecAdded = sNo Then
                Exit Sub
            End If

        End If

        ' Each round rebuilds the pool and makes one draw, so the number of rounds is fixed by the
        ' slots still missing after the first stage.
        For AddNo = 1 To sNo - RecAdded

            WRCnt = 0
            CumWeight = 0

            For k = 1 To g.Teams(g.Poss).RecNos.Count - 1

                p_Index = g.Teams(g.Poss).RecNos(k)
                Dim WR As c_PlayerStats = g.Players(g.Poss).Players(p_Index)

                If fCanSelectWR(p_Index, 0, sFirst) = True Then
                    ' At sFirst 0, players named Blocking TE are skipped; any higher sFirst admits
                    ' them, and sFirst 2 also admits players with no catches.
                    If sFirst > 0 Or Trim(WR.sName) <> "Blocking TE" Then
                        If WR.Rec.CPG > 0 Or sFirst = 2 Then

                            WRCnt += 1
                            WR_ID(WRCnt) = p_Index

                            s = WR.Rec.CPG
                            'spreads passing over more y:ards
                            If glGame(glGlobal.RTSGame).Down = 3 And WR.Rec.PRR = 1 Then s *= 2
                            If glGame(glGlobal.RTSGame).Down = 4 And WR.Rec.PRR = 1 Then s *= 3

                            ' The floor to 1 gives the CPG 0 players admitted at sFirst 2 a
                            ' weight, and the resting rule below does not apply at that level.
                            If s = 0 Then s = 1

                            If (g.AutoPlay = False Or g.ForceAutoPlay = True Or glRTS.InProgress = True) And sFirst < 2 Then
                                If WR.Key = True Then
                                    If WR.Resting > 0 Then
                                        s = 0
                                    End If
                                End If
                            End If

                            PassWeighting(WRCnt) = s
                            CumWeight += PassWeighting(WRCnt)

                        End If
                    End If
                End If

                WR = Nothing


            Next

            Val = 0
            Weight = fRand(CumWeight, 0)

            For k = 1 To WRCnt
                Val += PassWeighting(k)
                If Weight <= Val Then
                    AddWR(WR_ID(k))
                    Exit For
                End If
            Next

        Next

        g = Nothing


    End Sub

End Module
