''' <summary>
''' Simulates the option pass, a play where a running back or receiver takes the handoff and either
''' runs or throws. SwaptoOptionPass decides whether an already-called play becomes an option pass
''' and which eligible player carries it. OptionPass later resolves that play by running or by an
''' interception, incomplete or complete throw. OptionCompletePass reads the completion dice that
''' OptionPass saved in Play.CompDice. AdjustOption raises the carrier's OptionPass count on every
''' outcome and, once a per-game quota is reached, pushes his OptionY and OptionP to their limits.
''' </summary>
Module Engine_Pass_Option
    Public Sub SwaptoOptionPass()
        Dim i As Integer, ChoosePasser As Integer
        Dim PasserNum(10) As Integer, TotalPasser As Integer, RBAtt(10) As Integer, TotalRBAtt As Integer
        Dim RND As Integer, RBRunChoose As Integer
        Dim Temp As String
        Dim RunChance As Integer
        Dim TargetOption As Single
        Dim InOPSit As Boolean
        Dim ToGo As Integer
        Dim TeamRunY As Integer, InOP As Integer
        Dim OptionPassPercent As Integer
        Dim RunCheck As Integer

        With glGame(glGlobal.RTSGame)

            Dim t As Integer
            ' With no runs recorded yet, the team's run count is estimated from its run frequency
            ' RF (a percentage) times 70 plays per game for college or 60 otherwise. For example,
            ' RF 50 over 16 pro games gives 50/100*60*16 = 480.
            If .Teams(.Poss).Runs = 0 Then
                If glUserOpt.College Then
                    TeamRunY = .Teams(.Poss).RF / 100 * 70 * .Teams(.Poss).Games
                Else
                    TeamRunY = .Teams(.Poss).RF / 100 * 60 * .Teams(.Poss).Games
                End If
            Else
                TeamRunY = .Teams(.Poss).Runs + .Teams(.Poss).OptionPlays
            End If

            ' About 12% of the team's runs are treated as option-situation plays. Assigning to an
            ' Integer rounds, so 480 * 0.12 = 57.6 becomes 58.
            InOP = TeamRunY * 0.12

            OptionPassPercent = .Teams(.Poss).OptionPlays

            ToGo = .ToGo
            ' ToGo is capped at the distance to the goal line, so goal-to-go downs are judged on
            ' the real distance.
            If (ToGo + .YardLine) > 100 Then ToGo = 100 - .YardLine

            ' Short yardage on third or fourth down, second and 7 or less, or first or second down
            ' inside the 5 all count as option situations. Being at or inside the offense's own 20
            ' cancels all of them.
            If .Down > 2 And ToGo <= 3 Then InOPSit = True
            If .Down = 2 And ToGo <= 7 Then InOPSit = True
            If .Down < 3 And .YardLine > 95 Then InOPSit = True
            If .YardLine <= 20 Then InOPSit = False

            ' Outside an option situation no candidates are gathered, so TotalRBAtt stays 0 and
            ' the sub exits below.
            If InOPSit Then 'see if target 12% of RPG plays
                ' Loops start at 1, so entry 0 of RBNos and RecNos is never considered.
                For i = 1 To .Teams(.Poss).RBNos.Count - 1

                    Dim pNo As Integer = .Teams(.Poss).RBNos(i)
                    With .Players(.Poss).Players(pNo)
                        If .InjNew_Inj = False Then
                            If .RB.OptionF > 0 Then
                                ' Only players with an OptionP rating above 2 qualify.
                                ' AdjustOption lowers OptionP as a player reaches his quota, so
                                ' heavily used players can drop out of this list.
                                If .RB.OptionP > 2 Then 'that can pass
                                    If (.OptionPass + .OptionPassS) <= Math.Round(.RB.OptionF * 1.25) Then 'fewer OPs than they should
                                        ' The per-game quota is OptionF spread over the games he
                                        ' was available, rounded to an Integer. The player stays
                                        ' eligible only while this game's OptionPass count has not
                                        ' passed that quota.
                                        RunChance = (.RB.OptionF / (.Games - .InjRat))
                                        RunChance = RunChance - .OptionPass
                                        If RunChance >= 0 Then
                                            ' Each candidate's OptionF becomes his weight in the
                                            ' draw below, and TotalRBAtt holds the sum of the
                                            ' weights.
                                            TotalPasser = TotalPasser + 1
                                            PasserNum(TotalPasser) = pNo
                                            RBAtt(TotalPasser) = .RB.OptionF
                                            TotalRBAtt = TotalRBAtt + .RB.OptionF
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                ' Receivers are screened with the same tests as backs and added to the same
                ' candidate arrays.
                For i = 1 To .Teams(.Poss).RecNos.Count - 1

                    Dim pNo As Integer = .Teams(.Poss).RecNos(i)
                    With .Players(.Poss).Players(pNo)
                        If .InjNew_Inj = False Then
                            If .RB.OptionF > 0 Then
                                If .RB.OptionP > 2 Then 'that can pass
                                    If (.OptionPass + .OptionPassS) <= Math.Round(.RB.OptionF * 1.25) Then 'fewer OPs than they should
                                        RunChance = (.RB.OptionF / (.Games - .InjRat))
                                        RunChance = RunChance - .OptionPass
                                        If RunChance >= 0 Then
                                            TotalPasser = TotalPasser + 1
                                            PasserNum(TotalPasser) = pNo
                                            RBAtt(TotalPasser) = .RB.OptionF
                                            TotalRBAtt = TotalRBAtt + .RB.OptionF
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
            End If

            If TotalRBAtt = 0 Then Exit Sub

            ' The weighted draw walks the running total until the roll is at or below it. With
            ' weights 3 and 5 (total 8), a roll of 4 passes the first total of 3 and stops at 8,
            ' so the second candidate is chosen.
            RND = fRand(TotalRBAtt, 0)
            t = TotalRBAtt
            TotalRBAtt = 0
            For i = 1 To TotalPasser
                TotalRBAtt = TotalRBAtt + RBAtt(i)
                If RND <= TotalRBAtt Then
                    ChoosePasser = PasserNum(i)
                    Exit For
                End If
            Next

            ' The team's run frequency plus 20, clamped to 5..95, scales the option-situation
            ' count into a target. For example, RF 50 gives 70, and 70/100*58 = 40.6.
            RunCheck = .Teams(.Poss).RF + 20
            If RunCheck < 5 Then RunCheck = 5
            If RunCheck > 95 Then RunCheck = 95
            TargetOption = RunCheck / 100 * InOP
            Temp = "RPG=" + Format(TeamRunY) + ", In OP situation= " + Format(InOP)
            Temp = Temp + " RunC(+20)=" + Format(RunCheck) + ", Tgt= " + Format(TargetOption, "0.0")

            ' OptionPassPercent holds the team's OptionPlays count and is floored at 1 so the
            ' ratio is never zero.
            If OptionPassPercent = 0 Then OptionPassPercent = 1
            ' The chance in percent is OptionPlays divided by the target. For example, 4/40.6*100
            ' = 9.85 rounds to 10, so a roll of 10 or less converts the play. The whole
            ' calculation is written to the offense trace.
            If TargetOption > 0 Then TargetOption = Math.Round((OptionPassPercent / TargetOption) * 100, 0)
            RND = fRand(100, 0)
            Temp = Temp + ", OPAtt=" + Format(OptionPassPercent) + ", Rn Tgt= " + Format(TargetOption, "0") + ", RN=" + Format(RND)
            TrackOffense(Temp)
            If RND <= TargetOption Then
                TrackOffense("OPTION PASS")
                ' Setting ThisPlay to 19 and Player to the chosen carrier turns the current call
                ' into an option pass.
                .Play.ThisPlay = 19
                .Play.Player = ChoosePasser
            End If

        End With

    End Sub
    ''' <summary>
    ''' Counts one more option play for the given carrier on the team in possession. When the count
    ''' reaches the rounded quota OptionF/(Games-InjRat), OptionY rises by 2 and OptionP falls by 2.
    ''' Past the quota, OptionY is forced to 5 and OptionP to 1. Both are then clamped, OptionY to
    ''' at most 5 and OptionP to at least 1. OptionPass uses OptionY as pass length and OptionP*10
    ''' as the completion rating, so overused carriers throw long with a 10% base rating.
    ''' </summary>
    Public Sub AdjustOption(ByVal sRB As Integer)
        With glGame(glGlobal.RTSGame).Players(glGame(glGlobal.RTSGame).Poss).Players(sRB)
            Dim RunChance As Integer = (.RB.OptionF / (.Games - .InjRat))
            .OptionPass = .OptionPass + 1
            If .OptionPass = RunChance Then
                .RB.OptionY = .RB.OptionY + 2
                .RB.OptionP = .RB.OptionP - 2
            End If
            If .OptionPass > RunChance Then
                .RB.OptionY = 5
                .RB.OptionP = 1
            End If
            If .RB.OptionY > 5 Then .RB.OptionY = 5
            If .RB.OptionP < 1 Then .RB.OptionP = 1
        End With
    End Sub
    ''' <summary>
    ''' Resolves an option pass for the carrier in Play.Player. One roll decides between running and
    ''' throwing, and the throw is then checked for an interception, then for completion, with the
    ''' same defensive adjustment applied to both.
    ''' </summary>
    Public Sub OptionPass()
        Dim i As Integer, Adjust As Integer, AdjustBonus As Boolean, PlayerNum As Integer
        Dim Rating As Integer, Line As Integer
        Dim HoldPlayer As Integer

        With glGame(glGlobal.RTSGame)

            ShowDD()

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 37
            HoldPlayer = .Play.Player

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Flea = -1 ' can't be a service pass
            ' The carrier's OptionY sets the pass length and the logged play number as 11 minus
            ' OptionY. Near the goal the length is capped: inside the 10 any length other than 5
            ' becomes 4 (play 7), and inside the 20 lengths 1 and 2 become 3 (play 8). For
            ' example, OptionY 2 at the 85 logs play 8 with length 3.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 11 - .Players(.Poss).Players(.Play.Player).RB.OptionY
            Dim IsRecB As Boolean = False
            If .Players(.Poss).Players(.Play.Player).Rec.Pos > 0 Then IsRecB = True
            .Play.PassLength = .Players(.Poss).Players(.Play.Player).RB.OptionY
            If .YardLine > 90 And .Play.PassLength <> 5 Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 7
                .Play.PassLength = 4
            Else
                If .YardLine > 80 And .Play.PassLength < 3 Then
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 8
                    .Play.PassLength = 3
                End If
            End If
            ' A carrier with OptionY 0 throws at length 5.
            If .Play.PassLength = 0 Then .Play.PassLength = 5

            .Play.PlayNumber = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber
            glGlobal.RollDiceTitle = "Comp Dice"
            ' The first roll is saved as the completion dice for OptionCompletePass. The second
            ' roll drives the rest of this sub.
            RollDice()
            .Play.CompDice(1) = .Dice(1) : .Play.CompDice(2) = .Dice(2) : .Play.CompDice(3) = .Dice(3)

            RollDice()
            ShowDice("Pass", False)

            GetDefense()
            CommDefense()

            ' The team's quarterback is logged as passer for now. The throwing branch overwrites
            ' this with the carrier.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
            .Play.OriginalQB = .QB(.Poss)
            .Play.VeryOriginalQB = .QB(.Poss)
            If .WildCat Then
                ShowComm("Snap\Snap_Wildcat", "OptionPass", "", False, False)
            Else
                If IsRecB Then
                    ShowComm("Snap\Snap", "OptionPassRec", "", False, False)
                Else
                    ShowComm("Snap\Snap", "OptionPass", "", False, False)
                End If
            End If
            ' When Dice(2) is 0 the carrier keeps the ball. He gains or loses half of Dice(3)+1,
            ' using banker's rounding, with the sign set by the parity of Dice(1). For example,
            ' Dice(3) 4 gives 2.5, which rounds to 2, and an odd Dice(1) makes it a 2-yard loss.
            If .Dice(2) = 0 Then ' normal option pass - running
                If .Dice(1) Mod 2 = 0 Then
                    .Play.ReturnYds = Math.Round((.Dice(3) + 1) / 2, 0)
                Else
                    .Play.ReturnYds = -Math.Round((.Dice(3) + 1) / 2, 0)
                End If

                If (.Play.ReturnYds + .YardLine) > 99 Then .Play.ReturnYds = 100 - .YardLine
                If (.Play.ReturnYds + .YardLine) < 1 Then .Play.ReturnYds = -.YardLine

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                .YardLine = .YardLine + .Play.ReturnYds
                If .YardLine < 1 Then
                    .Play.SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                End If
                If .YardLine >= 100 Then
                    .Play.TD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                    .Play.RushTD = True
                End If
                .Play.Player_Stuff = 1
                GetTackle(False)
                .Play.Player_Stuff = 0
                ' The play is logged as an ordinary run (play 1, PlayType 1) credited to the
                ' carrier, not as an option pass.
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 1
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 1
                .Play.PlayType = 1
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Flea = 0
                .Play.Player = HoldPlayer
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                If .Play.ReturnYds <= 0 Then
                    If .WildCat Then
                        ShowComm("Snap\Snap_Wildcat", "OptionRunNG", "", False, False)
                    Else
                        ShowComm("Snap\Snap", "OptionRunNG", "", False, False)
                    End If
                Else
                    If .WildCat Then
                        ShowComm("Snap\Snap_Wildcat", "OptionRun", "", False, False)
                    Else
                        ShowComm("Snap\Snap", "OptionRun", "", False, False)
                    End If
                End If
                AdjustOption(HoldPlayer)
                FinishPlay(False)
            Else
                ' The carrier becomes the logged passer and both original-QB fields, and
                ' Play.Player is cleared so that a target can be chosen.
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.Play.Player).UID
                .Play.OriginalQB = .Play.Player
                .Play.VeryOriginalQB = .Play.Player
                .Play.Player = 0
                ' The target is the first picked receiver other than the carrier (ThisPlay 3), or
                ' else the first picked back other than the carrier (ThisPlay 4). If neither
                ' exists, Play.Player stays 0.
                For i = 1 To .Teams(.Poss).RecNos.Count - 1
                    Dim pNo As Integer = .Teams(.Poss).RecNos(i)
                    With .Players(.Poss).Players(pNo)
                        If .PickedRec = True And pNo <> HoldPlayer Then
                            glGame(glGlobal.RTSGame).Play.Player = pNo
                            glGame(glGlobal.RTSGame).Play.ThisPlay = 3
                            glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).Player = .UID
                            Exit For
                        End If
                    End With
                Next
                If .Play.Player = 0 Then
                    For i = 1 To .Teams(.Poss).RBNos.Count - 1
                        Dim pNo As Integer = .Teams(.Poss).RBNos(i)
                        With .Players(.Poss).Players(pNo)
                            If .PickedRB = True And pNo <> HoldPlayer Then
                                glGame(glGlobal.RTSGame).Play.Player = pNo
                                glGame(glGlobal.RTSGame).Play.ThisPlay = 4
                                glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).Player = .UID
                                Exit For
                            End If
                        End With
                    Next
                End If


                ' The interception line starts at 93, and a throw is picked off when Dice(1)
                ' reaches it. A higher line therefore means fewer interceptions.
                Line = 93
                glGlobal.DiceLines(1) = "Int: " & Format(Line)
                ' For defenses 3 and 5, keying the carrier (RunKey, DC(1) or DC(2)) raises the
                ' line by 1. Otherwise a run key lowers it by 1, and a first DC or pass key lowers
                ' it by 3. With no keys at all, Adjust stays 0.
                Select Case .Defense.DDefense
                    Case Is = 3, 5
                        If .Defense.RunKey = HoldPlayer Or .Defense.DC(1) = HoldPlayer Or .Defense.DC(2) = HoldPlayer Then
                            glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +1 (Def)"
                            Adjust = 1
                            AdjustBonus = True
                            Line = Line + Adjust
                        Else
                            If .Defense.RunKey > 0 Then
                                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -1 (Def)"
                                Adjust = -1
                                AdjustBonus = True
                                Line = Line + Adjust
                            Else
                                If .Defense.DC(1) > 0 Or .Defense.PassKey > 0 Then
                                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -3 (def)"
                                    Adjust = -3
                                    AdjustBonus = True
                                    Line = Line + Adjust
                                End If
                            End If
                        End If
                    ' Defenses 1, 2, 12, 13 and 14 raise the line by 5 if they key the carrier and
                    ' by 3 if not. Every other defense lowers it by 5.
                    Case Is = 1, 2, 12, 13, 14
                        If .Defense.RunKey = HoldPlayer Or .Defense.DC(1) = HoldPlayer Or .Defense.DC(2) = HoldPlayer Then
                            glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +5 (Def)"
                            Adjust = 5
                            AdjustBonus = True
                            Line = Line + Adjust
                        Else
                            glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +3 (Def)"
                            Adjust = 3
                            AdjustBonus = True
                            Line = Line + Adjust
                        End If
                    Case Else
                        glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -5 (Def)"
                        Adjust = -5
                        AdjustBonus = True
                        Line = Line + Adjust
                End Select

                If AdjustBonus Then glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " = " & Format(Line)

                If .Dice(1) >= Line Then
                    ' AdjustOption runs on each throwing outcome before the result routine
                    ' finishes the play.
                    AdjustOption(HoldPlayer)
                    Interception(True) ' finish play and get out
                Else
                    Rating = (.Players(.Poss).Players(HoldPlayer).RB.OptionP * 10)
                    glGlobal.DiceLines(2) = "Comp: " & Format(Rating)
                    If Adjust <> 0 Then
                        Rating = Rating + (Adjust * 10)
                        If Adjust > 0 Then
                            glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format(Adjust * 10) & " (Def)"
                        Else
                            glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " " & Format(Adjust * 10) & " (Def)"
                        End If
                    End If
                    If Rating > 90 Then Rating = 90
                    If Rating < 10 Then Rating = 10
                    If .Players(.Poss).Players(HoldPlayer).RB.OptionP * 10 <> Rating Then glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " = " & Format(Rating)
                    If .Dice(1) > Rating Then
                        AdjustOption(HoldPlayer)
                        IncompletePass(False) ' Incomplete - put at end of routine
                    Else
                        AdjustOption(HoldPlayer)
                        OptionCompletePass(HoldPlayer)
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Resolves a completed option throw to the receiver in Play.Player, with the carrier's number
    ''' passed in for the defensive key checks. The saved completion dice are restored, and the
    ''' receiver's Rec.LGR combined with the pass length sets a floor on the dice and a minimum
    ''' table line. The PComp table is then read for yardage and a result code.
    ''' </summary>
    Public Sub OptionCompletePass(ByVal sRB As Integer)
        With glGame(glGlobal.RTSGame)
            Dim i As Integer, FirstLine As Integer, RangeLine As Integer, TempReturnYds As Integer
            Dim Temp As String, LineHol As Integer
            Dim BreakList As String, Rating As Integer, Line As Integer, Measure As Integer
            Dim Adjust As Integer
            .Table = 1
            ' Rating is the pass length (1..5) and selects a column of the PComp table.
            Rating = .Play.PassLength
            .Play.Complete = True
            .TableRes.OrigDR = .Play.CompDice(1)
            .Dice(1) = .Play.CompDice(1)
            .Dice(2) = .Play.CompDice(2)
            .Dice(3) = .Play.CompDice(3)
            ShowDice("Comp", False)
            FirstLine = .Players(.Poss).Players(.Play.Player).Rec.LGR
            ' A fatigued receiver's LGR above 2 is halved, rounding up, with 2 as the floor. For
            ' example, 5 becomes Int(6/2) = 3.
            If fIsFatigued(.Poss, .Play.Player) And FirstLine > 2 Then
                FirstLine = Int((FirstLine + 1) / 2) : If FirstLine < 2 Then FirstLine = 2
                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & "LG / 2 (FAT). "
            End If
            ' Depending on pass length and LGR, the completion roll is raised to a minimum value
            ' and Measure records the lowest table line allowed. Combinations not listed leave the
            ' roll as is and Measure at 0.
            LineHol = .Dice(1)
            Select Case Rating
                Case Is = 1
                    If FirstLine < 5 Then
                        If LineHol < 45 Then LineHol = 45
                        Measure = 9
                    End If
                Case Is = 2
                    If FirstLine = 2 Then
                        If LineHol < 35 Then LineHol = 35
                        Measure = 8
                    End If
                    If FirstLine = 3 Then
                        If LineHol < 9 Then LineHol = 9
                        Measure = 6
                    End If
                    If FirstLine = 4 Then
                        If LineHol < 7 Then LineHol = 7
                        Measure = 4
                    End If
                Case Is = 3
                    If FirstLine = 1 Then
                        If LineHol < 35 Then LineHol = 35
                        Measure = 8
                    End If
                    If FirstLine = 2 Then
                        If LineHol < 9 Then LineHol = 9
                        Measure = 6
                    End If
                    If FirstLine = 3 Then
                        If LineHol < 7 Then LineHol = 7
                        Measure = 4
                    End If
                    If FirstLine = 4 Then
                        If LineHol < 5 Then LineHol = 5
                        Measure = 2
                    End If
                Case Is = 4
                    If FirstLine = 1 Then
                        If LineHol < 9 Then LineHol = 9
                        Measure = 6
                    End If
                    If FirstLine = 2 Then
                        If LineHol < 7 Then LineHol = 7
                        Measure = 4
                    End If
                    If FirstLine = 3 Then
                        If LineHol < 5 Then LineHol = 5
                        Measure = 2
                    End If
                Case Is = 5
                    If FirstLine = 0 Then
                        If LineHol < 35 Then LineHol = 35
                        Measure = 8
                    End If
                    If FirstLine = 1 Then
                        If LineHol < 8 Then LineHol = 8
                        Measure = 5
                    End If
                    If FirstLine = 2 Then
                        If LineHol < 6 Then LineHol = 6
                        Measure = 3
                    End If
            End Select
            ' The line is the first of rows 1..11 whose leading three-character number is at least
            ' the roll. If no row qualifies, Line keeps its starting value of 0 before the
            ' adjustments.
            i = 1
            Do
                If LineHol <= Val(Left(glTables.PComp(i), 3)) Then
                    Line = i
                    Exit Do
                End If
                i = i + 1
                If i > 11 Then
                    Exit Do
                End If
            Loop
            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & "Line=" & Format(Line)
            ' Defensive adjustments here run the opposite way to the interception line: keying the
            ' carrier lowers the table line and the other cases raise it. Measure is applied only
            ' afterwards, so it also limits how far these adjustments can lower the line.
            Select Case .Defense.DDefense
                Case Is = 3, 5
                    If .Defense.RunKey = sRB Or .Defense.DC(1) = sRB Or .Defense.DC(2) = sRB Then
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -1 (Def)"
                        Line = Line - 1
                    Else
                        If .Defense.DC(1) > 0 Or .Defense.PassKey > 0 Then
                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +1 (Def)"
                            Line = Line + 1
                        End If
                    End If
                Case Is = 1, 2, 12, 13, 14
                    If .Defense.RunKey = sRB Or .Defense.DC(1) = sRB Or .Defense.DC(2) = sRB Then
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -2 (Def)"
                        Line = Line - 2
                    Else
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -1 (Def)"
                        Line = Line - 1
                    End If
                Case Else
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +1 (Def)"
                    Line = Line + 1
            End Select
            If Line < Measure Then
                Line = Measure
                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " LIM"
                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " = " & Format(Line)
            End If
            .TableRes.FinalRating = .Play.PassLength
            .TableRes.FinalLine = Line
            ' Each PComp row is a 3-character threshold followed by 3-character cells, one per
            ' rating: 2 characters of yards and a 1-character code. Rating 3, for example, reads
            ' yards at position 10 and the code at position 12. The cell "LG" means ten yards per
            ' point of the receiver's LGR.
            BreakList = Mid(glTables.PComp(Line), 4 + ((Rating - 1) * 3), 2)
            Temp = Mid(glTables.PComp(Line), 6 + ((Rating - 1) * 3), 1)
            If BreakList = "LG" Then
                .Play.ReturnYds = FirstLine * 10
            Else
                .Play.ReturnYds = CInt(Val(BreakList))
            End If

            SetRAdd(Temp, .Dice(3), .Dice(1))
            ' The gain is clamped to the field before GetPassCatch runs and before the yard line
            ' moves.
            If (.YardLine + .Play.ReturnYds) > 99 Then .Play.ReturnYds = 100 - .YardLine
            If (.YardLine + .Play.ReturnYds) < 1 Then .Play.ReturnYds = 0 - .YardLine
            GetPassCatch()
            .YardLine = .YardLine + .Play.ReturnYds
            If .YardLine >= 100 Then
                ' Reaching the end zone during a conversion attempt scores the two-point try for
                ' the receiver instead of a touchdown.
                If .Play.NeedXP Then
                    .Play.Good = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PT2Player = .Players(.Poss).Players(.Play.Player).UID
                Else
                    .Play.TD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                    .Play.PassTD = True
                End If
            ElseIf .YardLine < 1 Then
                .Play.SAF = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
            Else
                .Play.OB = .Play.TempOB
                .Play.PlayOB = .Play.TempOB
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = .Play.TempOB
            End If
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 2

            GetTackle(False)

            ' A plain tackle in bounds with Dice(2) 0 and a last digit of 1 to 5 on Dice(1) gives
            ' a fumble by the receiver. These are the restored completion dice.
            If .Play.TD = False And .Play.SAF = False And .Play.OB = False And .Play.NeedXP = False Then
                If .Dice(2) = 0 Then
                    If (.Dice(1) Mod 10 > 0 And .Dice(1) Mod 10 < 6) Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                        FumbleIt(False, False, False, False, False, False, False)
                    End If
                End If
            End If

            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = False Then CommComplete(False)
            .Play.PlayType = 3
            FinishPlay(False)
        End With
    End Sub
End Module
