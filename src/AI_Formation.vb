''' <summary>
''' Picks the offensive personnel group the computer uses before a snap, and can swap in a backup
''' quarterback late in a lopsided game. AIFormation_V7 reads a weight row chosen by
''' fGetFormationLine and rolls a group code. It then adjusts that code for team flags, the play
''' call, field position and roster. Next it fills the RB count and the two receiver counts in
''' Formation through the GetRBForm_New, GetTEForm_New, GetWRForm_New and GetRecForm_New helpers,
''' retrying and topping up until fValidFormation accepts it or EmergencyFormation rebuilds it, and
''' it ends with FixSingleRB. Every routine works on glGame(glGlobal.RTSGame) for the side in .Poss,
''' and ClearFormation resets slots and picked flags before each build. CheckSUBQB decides when
''' SubQB should draw a weighted random backup quarterback.
''' </summary>
Module AI_Formation
    Dim mFirst As Boolean
    ''' <summary>
    ''' Runs SubQB only when every nested condition holds: fourth quarter, fewer than 600 seconds
    ''' left, GetSituation returning 6, a large lead for the side in possession, the current
    ''' quarterback index equal to 1, and a healthy second entry in the quarterback list.
    ''' </summary>
    Public Sub CheckSUBQB()
        With glGame(glGlobal.RTSGame)
            Dim FGSit As Integer = GetSituation()

            Select Case glGA(glGlobal.RTSGame).Quarter
                Case 4
                    Select Case .Seconds
                        Case Is < 600
                            If FGSit = 6 Then
                                ' The lead must be strictly more than three times TDValue. With a
                                ' TDValue of 7, a 22-point lead qualifies and a 21-point lead does
                                ' not.
                                If glGA(glGlobal.RTSGame).Pts(0, .Poss) - _
                                    glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) > (3 * .TDValue) Then
                                    If .QB(.Poss) = 1 Then
                                        ' The quarterback lists are read from index 1, so Count -
                                        ' 1 is the highest used index. Requiring it above 1 means
                                        ' at least two quarterbacks are listed, so QBNos(2)
                                        ' exists.
                                        If .Teams(.Poss).QBNos.Count - 1 > 1 Then
                                            If Not .Players(.Poss).Players(.Teams(.Poss).QBNos(2)).InjNew_Inj Then
                                                SubQB()
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                    End Select
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Draws one healthy quarterback from list entries 2 upward, weighted by passing attempts. It
    ''' writes the pick into .QB for the offense, records it as the play's original QB, posts the
    ''' injury commentary and refreshes the numbers through SetQBNumbers.
    ''' </summary>
    Public Sub SubQB()
        With glGame(glGlobal.RTSGame)
            Dim x As Integer
            Dim QBt As Integer
            Dim QBNo As Integer
            Dim QBFACtr(8) As Integer
            Dim TotalFact As Integer
            Dim Selected As Integer
            x = .Teams(.Poss).QBNos.Count - 1
            ' With only one listed quarterback there is nobody to bring in, so the current one
            ' stays and no commentary is shown.
            If x = 1 Then Exit Sub

            ' Builds one weight per healthy backup. Injured entries keep a weight of 0, so the
            ' second loop below can never land on them.
            For QBt = 2 To x
                QBNo = .Teams(.Poss).QBNos(QBt)
                With .Players(.Poss).Players(QBNo)
                    If Not .InjNew_Inj Then
                        QBFACtr(QBt) = .QB.ATTS * 100
                        ' A backup with zero attempts still gets weight 1, which gives him a small
                        ' chance instead of none.
                        If QBFACtr(QBt) = 0 Then QBFACtr(QBt) = 1
                        TotalFact += QBFACtr(QBt)
                    End If
                End With
            Next
            ' The second loop walks the same entries and adds up their weights. The first
            ' quarterback whose running total reaches Selected is chosen. Example: weights 500 and
            ' 1500 give a total of 2000, and a roll of 700 skips the first (500) and takes the
            ' second (2000). If every backup is injured, nothing is assigned and the current
            ' quarterback stays.
            Selected = fRand(TotalFact, 0)
            TotalFact = 0
            For QBt = 2 To x
                Dim BestQB As Integer
                BestQB = .Teams(.Poss).QBNos(QBt)
                With .Players(.Poss).Players(BestQB)
                    If Not .InjNew_Inj Then
                        TotalFact += QBFACtr(QBt)
                        If Selected <= TotalFact Then
                            glGame(glGlobal.RTSGame).QB(glGame(glGlobal.RTSGame).Poss) = BestQB
                            Exit For
                        End If
                    End If
                End With
            Next
            ' This and the two calls after it run even when no backup was assigned in the loop.
            .Play.OriginalQB = .QB(.Poss)
            ShowComm("Injury\Injury", "SubQB", "", False, False)
            SetQBNumbers(.Poss, True)
        End With
    End Sub

    ''' <summary>
    ''' Sets the offensive personnel for the coming play. It picks a group code Rec from weighted
    ''' table odds and overrides, turns Rec into target counts (RB, ST, TE, WR), and fills them
    ''' through the form helpers. It retries with other codes until fValidFormation passes, then
    ''' tops up, falls back to EmergencyFormation, sets the TE3 and PlayAction flags, and calls
    ''' FixSingleRB. It must be called with .Poss set to the offense, because every slot it touches
    ''' is indexed by .Poss.
    ''' </summary>
    Public Sub AIFormation_V7()
        With glGame(glGlobal.RTSGame)
            Dim ForLine As Integer
            Dim WildCat As Boolean
            Dim FTotal As Integer
            Dim FShift As Integer

            Dim x As Integer
            Dim BadOffense As Boolean
            Dim FMarker As Integer
            Dim qh As Integer
            Dim AA As Boolean
            Dim FormSide As Integer
            Dim Tries As Integer

            Dim FForm(4) As Integer
            Dim Rec As Integer
            Dim WR As Integer
            Dim TE As Integer
            Dim RB As Integer
            Dim ST As Integer
            Dim Shift1 As Boolean
            Dim SetRecBase As Integer
            Dim NewForm(3, 3) As Integer
            Dim NoTE3 As Boolean
            qh = .ToGo
            If 100 - .YardLine < qh Then qh = 100 - .YardLine
            ForLine = fGetFormationLine()
            ClearFormation()
            ' FShift is a single roll that is used twice: to pick from the four table weights
            ' below, and again as the threshold in the Y50 branch.
            FShift = fRand(100, 0)
            FTotal = 0
            FMarker = 1
            While FMarker <= 4
                ' Each table row holds four three-digit weights laid end to end, read into
                ' FForm(1) to FForm(4). For example, a row of "040030020010" would give 40, 30,
                ' 20, 10.
                FForm(FMarker) = Val(Mid(glTables.AIFormation(ForLine), 1 + ((FMarker - 1) * 3), 3))
                FMarker += 1
            End While
            ' Teams that qualify here also get their weights shifted by team Type. The local
            ' WildCat flag set here only gates the later Type 1 tweak. fValidFormation reads the
            ' game's own .WildCat field instead.
            If glUserOpt.College Or .Teams(.Poss).Year > 1977 Or .Teams(.Poss).Year = 0 Or glTeamDB(.Teams(.Poss).ID).Draft Then
                WildCat = True
                If .Down < 3 Then
                    ' Moves weight from the third group to the second, by 10 points per Type level
                    ' above 2 on downs 1 and 2. If the third group is too small, the rest is taken
                    ' from the second and given to the fourth, so the four weights keep the same
                    ' total. Example: Type 4 gives x = 20. With FForm(3) = 30 it becomes 10 and
                    ' FForm(2) gains 20.
                    x = .Teams(.Poss).Type - 2
                    If x < 0 Then x = 0
                    x *= 10
                    If FForm(3) >= x Then
                        FForm(3) -= x
                        FForm(2) += x
                    Else
                        x -= FForm(3)
                        FForm(2) += FForm(3)
                        FForm(3) = 0
                        FForm(2) -= x
                        FForm(4) += x
                    End If
                End If

                ' And binds tighter than Or, so this 40-point shift applies on third or later down
                ' with qh = 2, or on any down with qh = 3. On downs 1 and 2 it stacks on top of
                ' the 10-point shift above.
                If .Down > 2 And qh = 2 Or qh = 3 Then
                    x = .Teams(.Poss).Type - 2
                    If x < 0 Then x = 0
                    x *= 40
                    If FForm(3) >= x Then
                        FForm(3) -= x
                        FForm(2) += x
                    Else
                        x -= FForm(3)
                        FForm(2) += FForm(3)
                        FForm(3) = 0
                        FForm(2) -= x
                        FForm(4) += x
                    End If
                End If

                ' On third or later down with 4 to 7 yards needed, the same shift uses 20 points
                ' per Type level.
                If .Down > 2 And qh > 3 And qh < 8 Then
                    x = .Teams(.Poss).Type - 2
                    If x < 0 Then x = 0
                    x *= 20
                    If FForm(3) >= x Then
                        FForm(3) -= x
                        FForm(2) += x
                    Else
                        x -= FForm(3)
                        FForm(2) += FForm(3)
                        FForm(3) = 0
                        FForm(2) -= x
                        FForm(4) += x
                    End If
                End If
            End If

            ' Takes the first group whose cumulative weight reaches FShift. Example: weights 40,
            ' 30, 20, 10 with FShift = 65 give running totals 40 then 70, so Rec = 2. If the four
            ' weights add up to less than FShift, Rec stays 0.
            FMarker = 1
            While FMarker <= 4
                FTotal += FForm(FMarker)
                If FShift <= FTotal Then
                    Rec = FMarker
                    Exit While
                End If
                FMarker += 1
            End While

            ' The overrides from here on run in order, so a later one wins over an earlier one.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary Then Rec = 1

            ' Inside either 4-yard line Rec is forced to 4. The ZeroTE, Y50 and Navy rules below
            ' can still change it.
            If .YardLine > 97 Then
                Rec = 4
            End If
            If .YardLine < 4 Then
                Rec = 4
            End If
            If .SDOffense Then
                If .Play.ThisPlay = 1 Then
                    IRN("AI Formation SDOffense")
                    ' Only on play type 1 under SDOffense. A roll above 80 forces group 4.
                    If fRand(100, 0) > 80 Then
                        Rec = 4
                    End If
                End If
            End If
            ' Teams flagged ZeroTE, unless they are also Y50 or Navy, end up in group 6 when group
            ' 4 was chosen and in group 7 for every other code.
            If .Teams(.Poss).ZeroTE And Not .Teams(.Poss).Y50 And Not .Teams(.Poss).Navy Then
                If Rec = 4 Then
                    Rec = 6
                Else
                    Rec = 7
                End If
            End If

            ' For play types 1, 4 and 19, group 1 becomes group 3. For play type 11, every group
            ' except 4 becomes group 2.
            If Not .Teams(.Poss).Y50 And Not .Teams(.Poss).Navy Then
                Select Case .Play.ThisPlay
                    Case 4, 19
                        If Rec = 1 Then
                            Rec = 3
                        End If
                    Case 1
                        If Rec = 1 Then
                            Rec = 3
                        End If

                    Case 11
                        If Not Rec = 4 Then
                            Rec = 2
                        End If
                End Select
            End If

            ' Y50 teams discard the rolled group and choose only between 4 and 9. The threshold
            ' comes from a fixed string of 16 three-digit fields indexed by ForLine. Without FL50
            ' it is moved by 10 per Type level away from 3.
            If .Teams(.Poss).Y50 Then
                If .Teams(.Poss).FL50 Then
                    ' The Mod 16 makes the shifted rows 17 to 32 from fGetFormationLine reuse the
                    ' same 16 fields as rows 1 to 16.
                    FTotal = Val(Mid("050040020100100040020000100080100100040000000040", 1 + (((ForLine - 1) Mod 16) * 3), 3))
                Else
                    FTotal = Val(Mid("080060020080080080060020100080100100060020000060", 1 + (((ForLine - 1) Mod 16) * 3), 3))
                    FTotal += (.Teams(.Poss).Type - 3) * 10
                End If
                Rec = 4
                If FShift <= FTotal Then Rec = 9
                ' Inside the 5-yard line, group 9 is forced. The pass check below can still turn
                ' it back to 4.
                If .YardLine < 5 Then Rec = 9
                If .Play.ThisPlay = 3 Then
                    ' On play type 3 to a player whose receiving position is 6, group 9 is turned
                    ' back into 4.
                    If .Players(.Poss).Players(.Play.Player).Rec.Pos = 6 Then
                        If Rec = 9 Then
                            Rec = 4
                        End If
                    End If
                End If
            End If

            ' BadOffense marks a running play (types 1, 4, 19) to a ball carrier whose RB position
            ' is 1 while BBInGame is set, or 2 while FBInGame is set. It only changes Rec inside
            ' the FBInGame block, and only from group 3 to group 2.
            If .Teams(.Poss).BBInGame Then
                BadOffense = False
                If .Play.ThisPlay = 1 Then
                    If .Players(.Poss).Players(.Play.Player).RB.Pos = 1 Then BadOffense = True
                End If
                If .Play.ThisPlay = 4 Then
                    If .Players(.Poss).Players(.Play.Player).RB.Pos = 1 Then BadOffense = True
                End If
                If .Play.ThisPlay = 19 Then
                    If .Players(.Poss).Players(.Play.Player).RB.Pos = 1 Then BadOffense = True
                End If
            End If
            If .Teams(.Poss).FBInGame Then
                If .Play.ThisPlay = 1 Then
                    If .Players(.Poss).Players(.Play.Player).RB.Pos = 2 Then BadOffense = True
                End If
                If .Play.ThisPlay = 4 Then
                    If .Players(.Poss).Players(.Play.Player).RB.Pos = 2 Then BadOffense = True
                End If
                If .Play.ThisPlay = 19 Then
                    If .Players(.Poss).Players(.Play.Player).RB.Pos = 2 Then BadOffense = True
                End If
                If BadOffense Then
                    If Rec <> 3 Then
                    Else
                        Rec = 2
                    End If
                End If
            End If

            ' Y50 teams never keep groups 1, 3 or 7.
            If .Teams(.Poss).Y50 Then
                Select Case Rec
                    Case 1, 3, 7
                        Rec = 4
                End Select
            End If

            ' Navy teams end in group 5 or 7. Codes 2 to 6 and 8 to 11 map to 5, and everything
            ' else, including 0 and 1, maps to 7.
            If .Teams(.Poss).Navy Then
                Select Case Rec
                    Case 2 To 6, 8 To 11
                        Rec = 5
                    Case Else
                        Rec = 7
                End Select
            End If

            ' For Type 1 teams on downs 1 and 2 outside the opponent's 20, group 2 becomes group 3
            ' when the roll is 20 or less.
            If WildCat And Not .Teams(.Poss).Y50 Then
                If .Down < 3 Then
                    If .YardLine < 80 Then
                        If .Teams(.Poss).Type = 1 Then
                            If Rec = 2 Then
                                If fRand(100, 0) <= 20 Then
                                    Rec = 3
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            FMarker = 1
            FormSide = 0
            ' SingleRB teams not under SlowDown usually trade group 2 for group 3 (roll of 90 or
            ' less). The jump to 501 skips this for formation rows 5, 10, 11 and 12 only. The
            ' shifted rows above 16 are not skipped.
            If glTeamDB(.Teams(.Poss).ID).SingleRB And .SlowDown(.Poss) = 0 Then
                Select Case ForLine
                    Case 5, 10, 11, 12
                        GoTo 501
                End Select
                If Rec = 2 Then
                    If fRand(100, 0) <= 90 Then
                        Rec = 3
                        BadOffense = False
                    End If
                End If
501:
            End If
            ' In a hurry-up, every group other than 1 and 7 becomes 3, or 4 for Y50 teams.
            If Rec <> 7 Then
                If Rec <> 1 Then
                    If .sHurry(.Poss) Then
                        If .Teams(.Poss).Y50 Then
                            Rec = 4
                        Else
                            Rec = 3
                        End If
                    End If
                End If
            End If
            ' When fNoBBFB finds no healthy back at RB position 1 or 2, the two-back groups 2 and
            ' 4 become the one-back groups 3 and 8.
            If glTeamDB(.Teams(.Poss).ID).SingleRB Then
                If fNoBBFB() Then
                    Select Case Rec
                        Case 2
                            Rec = 3
                        Case 4
                            Rec = 8
                    End Select
                End If
            End If

            ' Check2TE returns either 3 or 8. It swaps the three-TE group for group 8 when the
            ' receivers outclass the third TE.
            If Rec = 3 Then
                Rec = Check2TE()
            End If
            ' SetRecBase keeps the chosen group so that attempts 3 and 5 of the retry loop can
            ' return to it.
            SetRecBase = Rec
            Do
                ClearFormation()

                WR = 0
                TE = 0
                RB = 0
                ST = 0
                ' FormSide starts at 0 and becomes 2 from the third attempt on. It is only read
                ' after the loop, by the Y50 top-up.
                If FMarker > 2 Then FormSide = 2
                ' Targets per group, always five players: 1 = 5 WR; 2 = 2 TE, 1 ST, 2 RB; 3 = 3
                ' TE, 1 ST, 1 RB; 4 = 1 TE, 2 ST, 2 RB; 6 = 3 WR, 2 RB; 7 = 4 TE, 1 RB; 8 = 2 TE,
                ' 2 ST, 1 RB; 9 = 2 ST, 3 RB. Codes with no case here, such as 0 and 5, leave
                ' every count at zero, so only the top-ups later fill the group.
                Select Case Rec
                    Case 1
                        WR = 5
                    Case 2
                        TE = 2
                        ST = 1
                        RB = 2
                    Case 3
                        TE = 3
                        ST = 1
                        RB = 1
                    Case 4
                        TE = 1
                        ST = 2
                        RB = 2
                    Case 6
                        TE = 0
                        ST = 0
                        RB = 2
                        WR = 3
                    Case 7
                        TE = 4
                        ST = 0
                        RB = 1
                    Case 8
                        TE = 2
                        ST = 2
                        RB = 1
                    Case 9
                        TE = 0
                        ST = 2
                        RB = 3
                End Select

                ' The called ball carrier or pass target is placed before anyone else, unless he
                ' is the quarterback. This puts him in the group no matter which helpers run next.
                If Not .Play.Player = .QB(.Poss) Then
                    Select Case .Play.ThisPlay
                        Case 1, 4, 11, 19
                            AddRB(.Play.Player)
                        Case 3, 9
                            AddWR(.Play.Player)
                    End Select
                End If

                ' The TE count is filled through GetWRForm_New and is compared with Formation slot
                ' 3. ST is filled through GetTEForm_New and compared with slot 2. RB uses slot 1,
                ' and WR counts against slots 2 and 3 together. Y50 teams without FL50 fill the TE
                ' count before the backs. All others fill it last.
                If .Teams(.Poss).Y50 Then
                    If Not .Teams(.Poss).FL50 Then
                        If TE > 0 Then
                            GetWRForm_New(TE, 0, True)
                        End If
                    End If
                End If

                If RB > 0 Then GetRBForm_New(RB, 0, True)
                If WR > 0 Then GetRecForm_New(WR, 0, True)
                If ST > 0 Then
                    GetTEForm_New(ST, 0, True)
                    ' If the first ST call came up short, one more call asks only for the missing
                    ' number with second argument 1.
                    If ST > .Formation(.Poss, 2) Then
                        GetTEForm_New(ST - .Formation(.Poss, 2), 1, False)
                    End If
                End If

                If .Teams(.Poss).Y50 Then
                    If .Teams(.Poss).FL50 Then
                        If TE > 0 Then
                            GetWRForm_New(TE, 0, True)
                        End If
                    End If
                Else
                    If TE > 0 Then
                        GetWRForm_New(TE, 0, True)
                    End If
                End If

                ' Attempts 3 and 4 top up every shortfall with second argument 1, and attempts 5
                ' and 6 with argument 2. The first two attempts use only the argument-0 calls
                ' above.
                If FMarker = 3 Or FMarker = 4 Then
                    If RB > .Formation(.Poss, 1) Then GetRBForm_New(RB - .Formation(.Poss, 1), 1, False)
                    If TE > .Formation(.Poss, 3) Then GetWRForm_New(TE - .Formation(.Poss, 3), 1, False)
                    If WR > .Formation(.Poss, 2) + .Formation(.Poss, 3) Then GetRecForm_New(WR - (.Formation(.Poss, 2) + .Formation(.Poss, 3)), 1, False)

                End If
                If FMarker = 5 Or FMarker = 6 Then
                    If RB > .Formation(.Poss, 1) Then GetRBForm_New(RB - .Formation(.Poss, 1), 2, False)
                    If TE > .Formation(.Poss, 3) Then GetWRForm_New(TE - .Formation(.Poss, 3), 2, False)
                    If ST > .Formation(.Poss, 2) Then GetTEForm_New(ST - .Formation(.Poss, 2), 2, False)
                    If WR > .Formation(.Poss, 2) + .Formation(.Poss, 3) Then GetRecForm_New(WR - (.Formation(.Poss, 2) + .Formation(.Poss, 3)), 2, False)
                End If
                ' Retry schedule: a failed build moves FMarker on. Even markers switch to an
                ' alternate group, and 3 and 5 go back to SetRecBase. The loop stops at marker 6,
                ' so at most five builds run. The alternate chosen for marker 6 is never built.
                ' Example, base group 2: attempts use 2, 3, 2, 3, 2.
                If Not fValidFormation() Then
                    FMarker += 1
                    Select Case FMarker
                        Case 2, 4, 6
                            If .Teams(.Poss).Y50 Then
                                If Rec = 4 Then
                                    Rec = 9
                                Else
                                    Rec = 4
                                End If
                            Else
                                ' Non-Y50 alternates: 1 goes to 7, 2 and 3 swap, 4 and 9 go to 2,
                                ' 6 goes to 4, 7 goes to 3. Codes 8 and 0 keep their value.
                                Select Case Rec
                                    Case 1
                                        Rec = 7
                                    Case 2
                                        Rec = 3
                                    Case 3
                                        Rec = 2
                                    Case 4
                                        If .Teams(.Poss).Y50 Then
                                            Rec = 6
                                        Else
                                            Rec = 2
                                        End If
                                    Case 6
                                        Rec = 4
                                    Case 7
                                        Rec = 3
                                    Case 9
                                        Rec = 2
                                End Select
                                ' Only the marker-4 line can take effect here, because this branch
                                ' runs only for markers 2, 4 and 6. The third attempt always takes
                                ' group 3 before the play-type rules below.
                                If FMarker = 3 Then Rec = 2
                                If FMarker = 4 Then Rec = 3
                                If Not .Teams(.Poss).Y50 And Not .Teams(.Poss).Navy Then
                                    Select Case .Play.ThisPlay
                                        Case 4
                                            If Rec = 1 Then
                                                Rec = 3
                                            End If
                                        Case 1, 19
                                            If Rec = 1 Then
                                                Rec = 3
                                            End If
                                        Case 11
                                            If Not Rec = 4 Then
                                                Rec = 2
                                            End If
                                        ' On play types 3 and 9, a target at receiving position 5
                                        ' turns groups 6 and 7 into 3. Any other target turns
                                        ' group 9 into 4.
                                        Case 3, 9
                                            If .Players(.Poss).Players(.Play.Player).Rec.Pos = 5 Then
                                                If Rec = 6 Or Rec = 7 Then
                                                    Rec = 3
                                                End If
                                            Else
                                                If Rec = 9 Then
                                                    Rec = 4
                                                End If
                                            End If
                                    End Select
                                Else
                                    Select Case .Play.ThisPlay
                                        Case 3, 9
                                            If .Players(.Poss).Players(.Play.Player).Rec.Pos = 6 Then
                                                If Rec = 9 Then
                                                    Rec = 4
                                                End If
                                            End If
                                    End Select
                                End If
                            End If
                        ' Markers 3 and 5 go back to the original choice, so each alternate is
                        ' tried between plain retries.
                        Case 1, 3, 5
                            Rec = SetRecBase
                    End Select
                Else
                    AA = True
                End If
            Loop Until AA Or FMarker = 6
            ' AA is set to True and then recomputed from fValidFormation, so the loop's exit
            ' reason is not carried over.
            AA = True
            ' For Y50 teams whose slot 3 fell short while slot 2 holds 2, backs replace the
            ' missing players. Example: TE = 1 with slot 3 still 0 asks for 3 - 1 = 2 backs.
            If .Formation(.Poss, 3) < TE Then
                If .Teams(.Poss).Y50 Then
                    If .Formation(.Poss, 2) = 2 Then
                        GetRBForm_New(3 - (TE - .Formation(.Poss, 3)), FormSide, False)
                    End If
                End If
            End If

            If Not fValidFormation() Then AA = False

            If WR > 0 Then
                If .Formation(.Poss, 2) + .Formation(.Poss, 3) = WR Then
                    NoTE3 = (FMarker = 1)
                End If
            Else
                If .Formation(.Poss, 2) = ST Then
                    If .Formation(.Poss, 1) = RB Then
                        If .Formation(.Poss, 3) = TE Then NoTE3 = (FMarker = 1)
                    End If
                End If
            End If

            mFirst = False

            ' If the group is still invalid, fill toward the target of the last build. With WR > 0
            ' and no RB target, the receiver gap is covered by backs. Example: 3 receivers placed
            ' gives 5 - 3 = 2 backs.
            If Not AA Then 'Last ditch effort.
                If WR > 0 Then
                    If .Formation(.Poss, 2) + .Formation(.Poss, 3) < WR Then
                        If RB = 0 Then
                            GetRBForm_New(5 - (.Formation(.Poss, 2) + .Formation(.Poss, 3)), 1, False)
                        End If
                    End If
                Else
                    If .Formation(.Poss, 2) < ST Then
                        If .Formation(.Poss, 3) < 2 Then
                            GetWRForm_New(1, 1, False)
                        End If
                        If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                            If .Formation(.Poss, 1) < 2 Then
                                GetRBForm_New(1, 1, False)
                            End If
                        End If
                    End If
                    If .Formation(.Poss, 3) < TE Then
                        If .Teams(.Poss).Y50 Then
                            If .Formation(.Poss, 2) = 2 Then
                                GetRBForm_New(3 - (TE - .Formation(.Poss, 3)), 1, False)
                            End If
                        Else
                            If .Formation(.Poss, 1) = 1 Then
                                GetRBForm_New(1, 1, False)
                            End If
                        End If
                    End If
                End If
            End If

            ' Single-player top-ups follow, each only while fewer than five are placed. First
            ' backs, slot-3 and slot-2 players under small caps with second argument 1. Then the
            ' same with argument 2. Then the same without caps, and finally one GetRecForm_New
            ' call.
            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                If .Formation(.Poss, 1) < 2 Then
                    GetRBForm_New(1, 1, False)
                End If
            End If

            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                If .Formation(.Poss, 3) < 3 Then
                    GetWRForm_New(1, 1, False)
                End If
            End If

            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                If .Formation(.Poss, 2) < 2 Then
                    GetTEForm_New(1, 1, False)
                End If
            End If

            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                If .Formation(.Poss, 1) < 2 Then
                    GetRBForm_New(1, 2, False)
                End If
            End If

            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                If .Formation(.Poss, 3) < 3 Then
                    GetWRForm_New(1, 2, False)
                End If
            End If

            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                If .Formation(.Poss, 2) < 2 Then
                    GetTEForm_New(1, 2, False)
                End If
            End If

            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                GetRBForm_New(1, 2, False)
            End If

            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                GetWRForm_New(1, 2, False)
            End If

            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                GetTEForm_New(1, 2, False)
            End If

            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                GetRecForm_New(1, 2, False)
            End If

            ' Up to five more rounds. Tries is still 0 here, because it is first used in this
            ' loop. Each round adds a receiver for non-Y50 teams while slot 3 is under 4, a back
            ' while under 3 backs, and a slot-2 player while under 2. From the fourth round on it
            ' adds one more slot-2 player with no cap.
            While .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 And Tries < 5
                Tries += 1
                If .Formation(.Poss, 3) < 4 Then
                    If Not .Teams(.Poss).Y50 Then
                        GetRecForm_New(1, 2, False)
                    End If
                End If

                If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                    If .Formation(.Poss, 1) < 3 Then
                        GetRBForm_New(1, 2, False)
                    End If

                    If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                        If .Formation(.Poss, 2) < 2 Then
                            GetTEForm_New(1, 2, False)
                        End If
                    End If

                    If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 And Tries > 3 Then
                        GetTEForm_New(1, 2, False)
                    End If
                End If
            End While

            ' Backs who were already picked as receivers but not as backs get AddWR then AddRB,
            ' until five are placed. The pass target on play types 3 and 9 is left as he is.
            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                If .Formation(.Poss, 1) < 2 Then

                    For x = 1 To .Teams(.Poss).RBNos.Count - 1
                        Dim r As Integer
                        r = .Teams(.Poss).RBNos(x)
                        With .Players(.Poss).Players(r)
                            If Not .PickedRB Then
                                If .PickedRec Then
                                    If Not ((glGame(glGlobal.RTSGame).Play.ThisPlay = 9 Or glGame(glGlobal.RTSGame).Play.ThisPlay = 3) And r = glGame(glGlobal.RTSGame).Play.Player) Then
                                        AddWR(r)
                                        AddRB(r)
                                    End If
                                End If
                            End If
                        End With
                        If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) = 5 Then
                            Exit For
                        End If
                    Next
                End If
            End If

            ' The same idea for receivers who were picked only as backs. The run-play ball carrier
            ' on types 1, 4 and 11 is left alone. Position 5 is skipped while slot 2 holds 2, and
            ' position 6 while slot 2 holds 5.
            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                For x = 1 To .Teams(.Poss).RecNos.Count - 1
                    Dim r As Integer
                    r = .Teams(.Poss).RecNos(x)

                    With .Players(.Poss).Players(r)
                        If Not (.Rec.Pos = 5 And glGame(glGlobal.RTSGame).Formation(glGame(glGlobal.RTSGame).Poss, 2) = 2) And Not (.Rec.Pos = 6 And glGame(glGlobal.RTSGame).Formation(glGame(glGlobal.RTSGame).Poss, 2) = 5) Then
                            If Not .PickedRec Then
                                If .PickedRB Then
                                    If Not ((glGame(glGlobal.RTSGame).Play.ThisPlay = 4 Or glGame(glGlobal.RTSGame).Play.ThisPlay = 1 Or glGame(glGlobal.RTSGame).Play.ThisPlay = 11) And r = glGame(glGlobal.RTSGame).Play.Player) Then
                                        AddRB(r)
                                        AddWR(r)
                                    End If
                                End If
                            End If
                        End If
                    End With
                    If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) = 5 Then
                        Exit For
                    End If
                Next
            End If

            ' Two passes over the receiver list add any healthy position-5 player who has not been
            ' picked in either role, stopping once five are placed.
            If Not fValidFormation() Then
                For Tries = 1 To 2
                    For x = 1 To .Teams(.Poss).RecNos.Count - 1
                        Dim qi As Integer
                        qi = .Teams(.Poss).RecNos(x)

                        With .Players(.Poss).Players(qi)
                            If .Rec.Pos = 5 Then
                                If Not .InjNew_Inj Then
                                    If Not .PickedRec Then
                                        If Not .PickedRB Then
                                            AddWR(qi)
                                        End If
                                    End If
                                End If
                            End If
                        End With
                        If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) = 5 Then
                            Exit For
                        End If
                    Next
                    If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) = 5 Then Exit For
                Next
            End If

            ' Tries is reset so this second copy of the top-up loop gets its own five rounds.
            Tries = 0
            While .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 And Tries < 5
                Tries += 1

                If .Formation(.Poss, 3) < 4 Then
                    If Not .Teams(.Poss).Y50 Then
                        GetRecForm_New(1, 2, False)
                    End If
                End If

                If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                    If .Formation(.Poss, 1) < 3 Then
                        GetRBForm_New(1, 2, False)
                    End If

                    If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                        If .Formation(.Poss, 2) < 2 Then
                            GetTEForm_New(1, 2, False)
                        End If
                    End If

                    If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 And Tries > 3 Then
                        GetTEForm_New(1, 2, False)
                    End If
                End If
            End While

            'Does the Formation Make Sense and is it valid?
            Shift1 = False
            ' For Y50 teams more than one player in slot 3 or more than two in slot 2 counts as a
            ' bad shape. That, or a group that still fails fValidFormation, throws the build away
            ' for EmergencyFormation.
            If .Teams(.Poss).Y50 Then
                If .Formation(.Poss, 3) > 1 Then Shift1 = True
            End If
            If .Teams(.Poss).Y50 Then
                If .Formation(.Poss, 2) > 2 Then Shift1 = True
            End If
            If Shift1 Or Not fValidFormation() Then
                EmergencyFormation()
            End If

            Shift1 = False
            If .Teams(.Poss).Y50 Then
                If .Formation(.Poss, 3) > 1 Then Shift1 = True
            End If
            If .Teams(.Poss).Y50 Then
                If .Formation(.Poss, 2) > 2 Then Shift1 = True
            End If
            ' TE3 is cleared on every call. Only the block below can set it, and fValidFormation
            ' then accepts a two-back, two-in-slot-2 group as valid whatever the total.
            .TE3(.Poss) = False
            If Not .Teams(.Poss).Y50 Then
                If glSeasonOpt.TE3 Then
                    If .Formation(.Poss, 1) = 2 Then
                        If .Formation(.Poss, 2) = 2 Then
                            If .Formation(.Poss, 3) = 1 Then
                                ' Applies only to a non-Y50 2-2-1 group with the season TE3 option
                                ' on. The first healthy position-6 receiver already picked as a
                                ' receiver and not also picked as a back may be used once more.
                                For x = 1 To .Teams(.Poss).RecNos.Count - 1
                                    Dim r As Integer
                                    r = .Teams(.Poss).RecNos(x)
                                    With .Players(.Poss).Players(r)
                                        If .Rec.Pos = 6 Then
                                            If Not .InjNew_Inj Then
                                                If .PickedRec Then
                                                    If .RB.Pos = 0 Or Not .PickedRB Then
                                                        ' This needs 1 yard to go or a spot inside the 3,
                                                        ' plus a run-type call (1, 2, 4, 10, 11) or a type 3
                                                        ' pass to someone else. Each candidate gets its own
                                                        ' roll of fRand(10, 0) below 3, and the scan stops
                                                        ' at the first success.
                                                        If glGame(glGlobal.RTSGame).ToGo = 1 Or glGame(glGlobal.RTSGame).YardLine > 97 Then
                                                            If glGame(glGlobal.RTSGame).Play.ThisPlay = 1 Or glGame(glGlobal.RTSGame).Play.ThisPlay = 4 Or glGame(glGlobal.RTSGame).Play.ThisPlay = 10 Or glGame(glGlobal.RTSGame).Play.ThisPlay = 2 Or glGame(glGlobal.RTSGame).Play.ThisPlay = 11 Then
                                                                If fRand(10, 0) < 3 Then
                                                                    AddWR(r)
                                                                    glGame(glGlobal.RTSGame).TE3(glGame(glGlobal.RTSGame).Poss) = True
                                                                    Exit For
                                                                End If
                                                            Else
                                                                If glGame(glGlobal.RTSGame).Play.ThisPlay = 3 And Not glGame(glGlobal.RTSGame).Play.Player = r Then
                                                                    If fRand(10, 0) < 3 Then
                                                                        AddWR(r)
                                                                        glGame(glGlobal.RTSGame).TE3(glGame(glGlobal.RTSGame).Poss) = True
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End With
                                Next
                            End If
                        End If
                    End If
                End If
            End If
            ' For play types 3 and 4 on third or later down: with 2 or 3 yards needed, no hurry
            ' and two in slot 2, PlayAction is set. With 1 yard needed and slot 2 not at two, it
            ' is cleared. Otherwise PlayAction keeps its earlier value.
            Select Case .Play.ThisPlay
                Case 3, 4
                    If .Down > 2 Then
                        If qh = 2 Or qh = 3 Then
                            If Not .Hurry(.Poss) Then
                                If .Formation(.Poss, 2) = 2 Then
                                    .PlayAction = True
                                End If
                            End If
                        End If
                        If .Down > 2 And qh = 1 Then
                            If Not .Formation(.Poss, 2) = 2 Then
                                .PlayAction = False
                            End If
                        End If
                    End If
            End Select
            If .Poss = 0 Then
                .Poss = 0
            End If
            ' Runs last so it sees the final backfield, including anything EmergencyFormation
            ' placed.
            FixSingleRB()
        End With
    End Sub

    ''' <summary>
    ''' For SingleRB teams it replaces one of two backs when neither has RB position 0 or 1. It
    ''' swaps in the first selectable listed back who does have position 0 or 1, and clears and sets
    ''' the PickedRB flags to match.
    ''' </summary>
    Public Sub FixSingleRB()
        With glGame(glGlobal.RTSGame)
            If Not glTeamDB(.Teams(.Poss).ID).SingleRB Then Exit Sub
            ' Exits unless exactly two backs are placed and both RB(.Poss, 1) and RB(.Poss, 2)
            ' have RB positions other than 0 and 1.
            If Not .Formation(.Poss, 1) = 2 Then Exit Sub
            If .Players(.Poss).Players(.RB(.Poss, 1)).RB.Pos = 0 Then Exit Sub
            If .Players(.Poss).Players(.RB(.Poss, 1)).RB.Pos = 1 Then Exit Sub
            If .Players(.Poss).Players(.RB(.Poss, 2)).RB.Pos = 0 Then Exit Sub
            If .Players(.Poss).Players(.RB(.Poss, 2)).RB.Pos = 1 Then Exit Sub
            Dim PWR As Integer = 1
            Dim RPlayers As String = glTeamDB(.Teams(.Poss).ID).Name
            RPlayers &= ": " & .Players(.Poss).Players(.RB(.Poss, 1)).sName & " and " & .Players(.Poss).Players(.RB(.Poss, 2)).sName

            ' Slot 1 is normally replaced. When slot 1 holds the ball carrier on play types 1, 4
            ' or 11, slot 2 is replaced so the called runner stays.
            Select Case .Play.ThisPlay
                Case 1, 4, 11
                    If .RB(.Poss, 1) = .Play.Player Then PWR = 2
            End Select

            ' Candidates must pass fCanSelectRB(t, 0, 0) and be at RB position 0 or 1. Only the
            ' first match in list order is used.
            For x As Integer = 1 To .Teams(.Poss).RBNos.Count - 1
                Dim t As Integer
                t = .Teams(.Poss).RBNos(x)
                If fCanSelectRB(t, 0, 0) Then
                    If .Players(.Poss).Players(t).RB.Pos = 0 Or _
                        .Players(.Poss).Players(t).RB.Pos = 1 Then
                        .Players(.Poss).Players(.RB(.Poss, PWR)).PickedRB = False
                        RPlayers &= ". Replace " & .Players(.Poss).Players(.RB(.Poss, PWR)).sName & " with "
                        .RB(.Poss, PWR) = t
                        .Players(.Poss).Players(.RB(.Poss, PWR)).PickedRB = True
                        RPlayers &= .Players(.Poss).Players(.RB(.Poss, PWR)).sName & "."
                        Exit For
                    End If
                End If
            Next
            ' The log line is printed only if a replacement happened, which is seen as either slot
            ' now holding position 0 or 1.
            If .Players(.Poss).Players(.RB(.Poss, 1)).RB.Pos = 0 Then
                Debug.Print(RPlayers)
            ElseIf .Players(.Poss).Players(.RB(.Poss, 1)).RB.Pos = 1 Then
                Debug.Print(RPlayers)
            ElseIf .Players(.Poss).Players(.RB(.Poss, 2)).RB.Pos = 0 Then
                Debug.Print(RPlayers)
            ElseIf .Players(.Poss).Players(.RB(.Poss, 2)).RB.Pos = 1 Then
                Debug.Print(RPlayers)
            Else
                RPlayers &= ". No replacement found"
                PWR = PWR
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when no healthy back in the RB list with UID above 0 is at RB position 1
    ''' or 2. An empty list also gives True.
    ''' </summary>
    Public Function fNoBBFB() As Boolean
        With glGame(glGlobal.RTSGame)
            Dim x As Integer
            Dim t As Integer
            Dim QB As Integer
            QB = .Players(.Poss).Players(.QB(.Poss)).UID

            For x = 1 To .Teams(.Poss).RBNos.Count - 1
                t = .Teams(.Poss).RBNos(x)
                With .Players(.Poss).Players(t)
                    If Not .InjNew_Inj Then
                        If .UID > 0 Then
                            If .RB.Pos = 1 Or _
                                .RB.Pos = 2 Then
                                Return False
                            End If
                        End If
                    End If
                End With
            Next
        End With
        Return True
    End Function
    ''' <summary>
    ''' Maps down, distance and field position to a row number in glTables.AIFormation, 1 to 16.
    ''' Teams from 1978 or earlier get 16 added, giving rows 17 to 32, unless the team is a draft
    ''' team or the college option is on. Example: third and 5 at the 40 gives 13, or 29 for a 1975
    ''' team.
    ''' </summary>
    Public Function fGetFormationLine() As Integer
        With glGame(glGlobal.RTSGame)
            Dim ToGo As Integer
            Dim FGLine As Integer

            fGetFormationLine = 0

            ' Distance is capped by the distance to the goal line, the same way as qh in
            ' AIFormation_V7, so goal-to-go situations fall into the short-distance rows.
            ToGo = .ToGo
            If 100 - .YardLine < ToGo Then
                ToGo = 100 - .YardLine
            End If
            Select Case .Down
                Case 1
                    ' On first and second down the spot inside the 10 decides the row before
                    ' distance does: beyond the 95 gives rows 4 or 9, and beyond the 90 gives rows
                    ' 5 or 10.
                    If .YardLine > 95 Then
                        FGLine = 4
                    ElseIf .YardLine > 90 Then
                        FGLine = 5
                    Else
                        Select Case ToGo
                            Case Is < 10
                                FGLine = 1
                            Case Is < 20
                                FGLine = 2
                            Case Else
                                FGLine = 3
                        End Select

                    End If

                Case 2
                    If .YardLine > 95 Then
                        FGLine = 9
                    ElseIf .YardLine > 90 Then
                        FGLine = 10
                    Else
                        Select Case ToGo
                            Case Is < 6
                                FGLine = 6
                            Case Is < 11
                                FGLine = 7
                            Case Else
                                FGLine = 8
                        End Select
                    End If
                Case Else
                    ' From third down on, 4 to 9 yards needed inside the 10 gives row 16.
                    ' Otherwise the distance bands 0-1, 2-3, 4-7, 8-19 and 20 or more give rows 11
                    ' to 15.
                    If .YardLine > 90 And (ToGo > 3 And ToGo < 10) Then
                        FGLine = 16
                    Else
                        Select Case ToGo
                            Case Is < 2
                                FGLine = 11
                            Case Is < 4
                                FGLine = 12
                            Case Is < 8
                                FGLine = 13
                            Case Is < 20
                                FGLine = 14
                            Case Else
                                FGLine = 15
                        End Select
                    End If
            End Select

            ' An extra-point attempt always uses row 11, before the era offset is added.
            If .Play.NeedXP Then
                FGLine = 11
            End If
            ' Year 0 is excluded, and draft and college games are excluded. A 1978 team is shifted
            ' here even though AIFormation_V7 also gives it the Year > 1977 weight shift.
            If .Teams(.Poss).Year <= 1978 And .Teams(.Poss).Year > 0 Then
                If Not glTeamDB(.Teams(.Poss).ID).Draft Then
                    If Not glUserOpt.College Then
                        FGLine += 16
                    End If
                End If
            End If
            fGetFormationLine = FGLine
        End With
    End Function

    ''' <summary>
    ''' Valid means the three Formation counts add up to exactly five. There are two exceptions: two
    ''' backs plus two in slot 2 with the TE3 flag set, and three backs plus three receivers in
    ''' slots 2 and 3 while the game's WildCat field is set. Example: 3 + 2 + 1 = 6 is accepted only
    ''' under WildCat.
    ''' </summary>
    Public Function fValidFormation() As Boolean
        With glGame(glGlobal.RTSGame)
            fValidFormation = True
            If Not .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) = 5 Then
                fValidFormation = False
            End If

            If .Formation(.Poss, 1) = 2 Then
                If .Formation(.Poss, 2) = 2 Then
                    If .TE3(.Poss) Then
                        fValidFormation = True
                    End If
                End If
            End If

            If .Formation(.Poss, 1) = 3 Then
                If .Formation(.Poss, 2) + .Formation(.Poss, 3) = 3 Then
                    If .WildCat Then
                        fValidFormation = True
                    End If
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Rebuilds the group from scratch when the normal path fails. It places the called player
    ''' first, then asks for a fixed base shape and tops up for at most five rounds. Y50 teams aim
    ''' at backs plus two in slot 2. Others aim at 2 backs, 1 in slot 2 and 2 in slot 3 with second
    ''' argument 0, then top-ups with argument 2.
    ''' </summary>
    Public Sub EmergencyFormation()
        With glGame(glGlobal.RTSGame)
            Dim t As Integer
            Dim RB As Integer
            Dim WR As Integer
            Dim TE As Integer
            Dim TE3 As Integer
            Dim WR3 As Integer
            Dim Tries As Integer

            ClearFormation()
            RB = 0
            WR = 0
            TE = 0
            TE3 = 0
            WR3 = 0

            For t = 1 To .Teams(.Poss).RBNos.Count - 1
                If fCanSelectRB(.Teams(.Poss).RBNos(t), 0, 2) Then
                    RB += 1
                End If
            Next
            For t = 1 To .Teams(.Poss).RecNos.Count - 1
                Dim PNo As Integer
                Dim PS As c_PlayerStats
                PNo = .Teams(.Poss).RecNos(t)
                PS = .Players(.Poss).Players(PNo)
                If fCanSelectWR(PNo, 0, 2) Then
                    If PS.Rec.Pos = 5 Then
                        WR += 1
                        If PS.RB.Pos > 0 Then WR3 += 1
                    End If

                    If PS.Rec.Pos = 6 Then
                        TE += 1
                        If PS.RB.Pos > 0 Then TE3 += 1
                    End If
                End If
            Next

            ' The called runner or pass target is placed first, so the base counts below are
            ' reduced by whatever he already fills.
            Select Case glGame(glGlobal.RTSGame).Play.ThisPlay
                Case 1, 4, 11, 19
                    AddRB(.Play.Player)
                Case 3, 9
                    AddWR(.Play.Player)
            End Select

            If .Teams(.Poss).Y50 Then
                ' With one player already in slot 3, two backs are requested in total, otherwise
                ' three, each minus the backs already placed. Example: slot 3 = 1 and no backs
                ' gives 2 backs, plus 2 in slot 2, for five.
                If .Formation(.Poss, 3) = 1 Then
                    GetRBForm_New(2 - .Formation(.Poss, 1), 2, False)
                Else
                    GetRBForm_New(3 - .Formation(.Poss, 1), 2, False)
                End If
                GetTEForm_New(2 - .Formation(.Poss, 2), 2, False)
                While .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 And Tries < 5
                    Tries += 1
                    If .Formation(.Poss, 3) < 1 Then
                        GetWRForm_New(1, 2, False)
                    End If

                    If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                        If .Formation(.Poss, 1) < 4 Then
                            GetRBForm_New(1, 2, False)
                        End If

                        If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                            If .Formation(.Poss, 2) < 2 Then
                                GetTEForm_New(1, 2, False)
                            End If
                        End If
                    End If
                End While
            Else
                GetRBForm_New(2 - .Formation(.Poss, 1), 0, True)
                GetTEForm_New(1 - .Formation(.Poss, 2), 0, True)
                GetWRForm_New(2 - .Formation(.Poss, 3), 0, True)

                Tries = 0

                ' The same top-up rounds as in AIFormation_V7: a receiver while slot 3 is under 4,
                ' a back while under 3 backs, a slot-2 player while under 2.
                While .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 And Tries < 5
                    Tries += 1
                    If .Formation(.Poss, 3) < 4 Then
                        GetRecForm_New(1, 2, False)
                    End If

                    If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                        If .Formation(.Poss, 1) < 3 Then
                            GetRBForm_New(1, 2, False)
                        End If

                        If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) < 5 Then
                            If .Formation(.Poss, 2) < 2 Then
                                GetTEForm_New(1, 2, False)
                            End If
                        End If
                    End If
                End While
            End If
            If Not fValidFormation() Then
                .Poss = .Poss
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns 8 instead of the three-TE group 3 when the second-best receiver clearly outranks the
    ''' third-best TE. Only healthy, rested, unfatigued players are compared who are not the
    ''' quarterback, not already picked as a back, and not named "Blocking TE".
    ''' </summary>
    Public Function Check2TE() As Integer
        With glGame(glGlobal.RTSGame)
            Dim x As Integer
            Dim WRCount As Integer
            Dim TE(0) As Integer
            Dim WRs(0) As Integer
            Dim TEt As Integer
            Dim Swap As Integer
            Dim Sorted As Boolean
            Dim QB As Integer

            ' The default of 3 stands unless there are at least two qualifying position-5 players
            ' and three position-6 players.
            Check2TE = 3

            QB = .Players(.Poss).Players(.QB(.Poss)).UID
            For x = 1 To .Teams(.Poss).RecNos.Count - 1
                Dim PNo As Integer
                Dim PS As c_PlayerStats
                PNo = .Teams(.Poss).RecNos(x)
                PS = .Players(.Poss).Players(PNo)

                If Not PS.InjNew_Inj Then
                    If PS.UID > 0 Then
                        If Not fIsFatigued(glGame(glGlobal.RTSGame).Poss, PNo) Then
                            If PS.Resting <= 0 Then
                                If Not Trim(PS.sName) = "Blocking TE" Then
                                    If Not PS.UID = QB Then
                                        If Not PS.PickedRB Then
                                            If PS.Rec.Pos = 6 Then
                                                TEt += 1
                                                ' The arrays grow from index 1 upward, so index 0 is
                                                ' never used. After sorting, index 2 of WRs is the
                                                ' second-best receiver and index 3 of TE the
                                                ' third-best TE.
                                                ReDim Preserve TE(TEt)
                                                TE(TEt) = PS.Rec.CPG
                                            End If

                                            If PS.Rec.Pos = 5 Then
                                                WRCount += 1
                                                ReDim Preserve WRs(WRCount)
                                                WRs(WRCount) = PS.Rec.CPG
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' A simple descending bubble sort on each list, repeated until a pass makes no swap.
            If WRCount > 1 And TEt > 2 Then
                Do
                    Sorted = True
                    For x = 1 To WRCount - 1
                        If WRs(x) < WRs(x + 1) Then
                            Swap = WRs(x)
                            WRs(x) = WRs(x + 1)
                            WRs(x + 1) = Swap
                            Sorted = False
                        End If
                    Next
                Loop Until Sorted
                Do
                    Sorted = True
                    For x = 1 To TEt - 1
                        If TE(x) < TE(x + 1) Then
                            Swap = TE(x)
                            TE(x) = TE(x + 1)
                            TE(x + 1) = Swap
                            Sorted = False
                        End If
                    Next
                Loop Until Sorted
                ' The receiver value must beat the TE value by more than 1, and then a roll on the
                ' combined range picks 8 in proportion. Example: 30 against 10 rolls fRand(41, 0),
                ' and a result of 30 or less gives group 8.
                If WRs(2) > TE(3) + 1 Then
                    If fRand(WRs(2) + TE(3) + 1, 0) <= WRs(2) Then
                        Check2TE = 8
                    End If
                End If
            End If
        End With



    End Function
    ''' <summary>
    ''' Resets the possessing side's RB, WR and TE slots, its three Formation counts, and the
    ''' PickedRec and PickedRB flags of each of its players from index 1. Each build attempt starts
    ''' with it, so picks from a failed attempt do not block players in the next.
    ''' </summary>
    Public Sub ClearFormation()
        With glGame(glGlobal.RTSGame)
            Dim x As Integer
            For x = 1 To 3
                .RB(.Poss, x) = 0
            Next
            For x = 1 To 5
                .WR(.Poss, x) = 0
            Next
            For x = 1 To 2
                .TE(.Poss, x) = 0
            Next
            For x = 1 To 3
                .Formation(.Poss, x) = 0
            Next
            For x = 1 To .Players(.Poss).Players.Count - 1
                .Players(.Poss).Players(x).PickedRec = False
                .Players(.Poss).Players(x).PickedRB = False
            Next
        End With
    End Sub

End Module
