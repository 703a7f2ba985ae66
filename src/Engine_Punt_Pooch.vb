''' <summary>
''' Simulates a pooch (quick-kick) punt for the current game in glGame(glGlobal.RTSGame) using dice
''' rolls and lookups in glTables.Punt. PoochPunt is the entry point. It clears the play flags and
''' calls fPoochPuntBall, and when the kick was neither blocked nor voided by a penalty it flips
''' possession and finishes the play. fPoochPuntBall makes one dice roll for the whole kick and
''' compares it with the punter's block number. On a block it hands off to PoochBlockedPunt;
''' otherwise it reads the distance from the table, then applies a 5-yard cut, a random roll add,
''' weather and touchback limits, and restates YardLine from the receiving side. PoochBlockedPunt
''' moves the ball back, decides between a safety and a recovery, and runs the recovering team's
''' return; it also finishes the play itself. fQBCanPooch allows the option only when the
''' quarterback has pass attempts.
''' </summary>
Module Engine_Punt_Pooch
    ''' <summary>
    ''' True only when the quarterback at .QB(.Poss) for the team in possession has a positive
    ''' P_Att; it also resets .UP to 0 as a side effect.
    ''' </summary>
    Function fQBCanPooch() As Boolean
        With glGame(glGlobal.RTSGame)
            .UP = 0
            fQBCanPooch = .Players(.Poss).Players(.QB(.Poss)).P.P_Att > 0
        End With
    End Function

    Sub PoochPunt()
        With glGame(glGlobal.RTSGame)
            ' The flags are cleared before the kick is resolved, so the later FlagDown and NoPlay
            ' checks see only this play's penalties.
            .Play.FlagDown = False
            .Play.TB = False
            .Play.OB = False
            .Play.PlayOB = False
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 38

            .Play.PlayType = 11

            ' Returns True only on a block. PoochBlockedPunt has then already changed possession
            ' and called FinishPlay, so this path must skip both.
            Dim Blk As Boolean = fPoochPuntBall()
            If Blk = False And .Play.NoPlay = False Then
                .Play.PlayType = 11
                ' fPoochPuntBall has already restated YardLine from the receiving side, as 100 -
                ' YardLine or 20 on a touchback, which matches the possession flip made here.
                ChangePossession(False, True)       'Receiving and Kicking positions flipped (Possession change)

                .Play.ShowStats.Punt = True

                ' While a flag is down, FinishPlay is withheld and the penalty handling finishes
                ' the play.
                If .Play.FlagDown = False Then FinishPlay(False)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Returns True only when the punt was blocked; a voiding penalty exits early with False, with
    ''' NoPlay set.
    ''' </summary>
    Function fPoochPuntBall() As Boolean
        Dim DR As Integer, DR2 As Integer
        Dim PenCheck As Boolean
        Dim MyStr As String
        Dim BlkYN As Boolean
        Dim RetYds As Integer
        Dim rAdd As Integer
        Dim row As Integer
        Dim oDR As Integer
        Dim DR1 As Integer
        Dim roll As Integer
        Dim SumD3 As Integer
        Dim FG As Integer

        With glGame(glGlobal.RTSGame)
            .UP = 0
            .Play.Punter = .PoochPuntID
            ' Rating is shifted to zero-based so that it can pick a 3-character column in a punt
            ' table row.
            Dim Rating As Integer = .Players(.Poss).Players(.PoochPuntID).P.Rating - 1
            Dim LG As Integer = .Players(.Poss).Players(.PoochPuntID).P.LG - 4
            Dim Blk As Integer = .Players(.Poss).Players(.PoochPuntID).P.Blk

            ' A stored rating of 0 means the punter has no ratings, so the code uses column 0 and
            ' a block number of 90.
            If Rating = -1 Then
                Rating = 0
                LG = 0
                Blk = 90
            End If

            GetDefense()
            ShowDD()
            CommDefense()

            If FG = 1 Then ShowComm("Snap\Snap", "SnapOnly", "", False, False) Else ShowComm("Punt\PoochPunt", "Snap", "", False, False)
            ShowComm("Punt\PoochPunt", "Punt", "", False, False)

            ' A wind speed above 13 moves LG by one, down into the wind and up with it, and LG is
            ' then held within 0 to 5.
            If glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS > 13 And fIntoWind() Then LG = LG - 1
            If glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS > 13 And fIntoWind() = False Then LG = LG + 1
            If LG < 0 Then LG = 0
            If LG > 5 Then LG = 5

            glGlobal.RollDiceTitle = "Punt"
            ' One roll serves the whole kick: Dice(1) is the block and table roll, Dice(2) is the
            ' penalty check, and Dice(3) is a small yardage die used in several formulas.
            RollDice()
            ShowDice("Punt", False)

            '*** Blocked Punt ***
            DR = .Dice(1)
            DR2 = .Dice(2)
            SumD3 = .Dice(3)
            .Table = 2

            oDR = Blk

            glGlobal.DiceLines(1) = "Blk=" & Format(Blk)

            ' Inside the 5, the block number drops by one so that one more roll blocks, e.g. 95
            ' becomes 94. A zero block number, which the Blk > 0 test would never trigger, becomes
            ' 100 instead.
            If .YardLine <= 5 Then
                If Blk = 0 Then Blk = 100 Else Blk = Blk - 1
                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & "-1 (In5)"
            End If

            ' And binds tighter than Or, so Test_PenKick forces the block branch whatever the
            ' roll. Otherwise a block number of 96 means a DR of 96 or higher blocks the kick.
            If Blk > 0 And DR >= Blk Or glUserOpt.Test_PenKick Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 39

                IRN("Blocked Punt Pen")

                If PenCheck Or glUserOpt.Test_PenKick Then GetPenalty(4)

                ' A penalty that voids the play leaves before the block is applied, and the
                ' function returns False.
                If .Play.NoPlay Then Exit Function

                ' Both options are False, so the ball goes back 10 + SumD3 yards.
                PoochBlockedPunt(SumD3, False, False)
                fPoochPuntBall = True
            Else
                IRN("Punt Pen")

                PenCheck = False
                ' A penalty is checked for only when Dice(2) is 1.
                If .Dice(2) = 1 Or glUserOpt.Test_PenKick Then PenCheck = True

                If PenCheck Then
                    GetPenalty(4)
                    ' KOPen is marked only under the season rule, when the play stands and the
                    ' penalty is not number 19.
                    If glSeasonRules.KOPen And .Play.NoPlay = False And .Play.PenNo <> 19 Then .Play.KOPen = True
                End If

                If .Play.NoPlay Then Exit Function

                glGlobal.DiceLines(2) = "Rating= " & Format(Rating + 1)

                ShowComm("Punt\PoochPunt", "PuntOff", "", False, False)

                .TableRes.OrigDR = DR

                ' At or inside midfield, rows 1-14 are used. The first three characters of each
                ' row hold an upper roll bound, and the first row whose bound is at least DR is
                ' chosen.
                If .YardLine <= 50 Then
                    For row = 1 To 14
                        If DR <= Val(Left(glTables.Punt(row), 3)) Then
                            DR1 = row : Exit For
                        End If
                    Next row

                    RetYds = DR1
                    .TableRes.OrigDR = DR1

                    ' Lines below 6 are raised to 6, which is shown as "Line= 2"; other lines are
                    ' shown as DR1 - 4, e.g. row 9 shows "Line= 5". A roll beyond every bound
                    ' leaves DR1 at 0, which is raised here as well.
                    If DR1 < 6 Then DR1 = 6 : glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & ". Line= 2 (LIM QK) " Else glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & ". Line= " & Format(DR1 - 4, "") & " "

                    If DR1 > 14 Then DR1 = 14

                    If DR1 < 1 Then DR1 = 1

                    .TableRes.FinalLine = DR1
                    .TableRes.FinalRating = Rating + 1

                    ' Each rating column is 3 characters wide starting at position 4: two digits
                    ' of yards, then a one-character code. For Rating 2 the yards are at Mid(row,
                    ' 10, 2) and the code is at Mid(row, 12, 1).
                    .Play.ReturnYds = Val(Mid$(glTables.Punt(DR1), 4 + (Rating) * 3, 2))

                    MyStr = Mid$(glTables.Punt(DR1), 6 + (Rating) * 3, 1)

                    SetRAdd(MyStr, SumD3, DR)

                    ' Odd rolls below 10 and rolls above 90 send the punt out of bounds. BlkYN is
                    ' the out-of-bounds flag, and it also skips the random roll add below.
                    If DR < 10 And DR Mod 2 = 1 Then BlkYN = True
                    If DR > 90 Then BlkYN = True

                Else
                    ' Beyond midfield, rows 15-32 are used (row + 14), and FinalLine stores that
                    ' absolute row.
                    For row = 1 To 18
                        If DR <= Val(Left(glTables.Punt(row + 14), 3)) Then
                            DR1 = row : Exit For
                        End If
                    Next row

                    RetYds = DR1
                    .TableRes.OrigDR = DR1

                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & ". Line= " & Format(DR1, "") & " "

                    If DR1 > 18 Then DR1 = 18

                    If DR1 < 1 Then DR1 = 1

                    If RetYds <> DR1 Then glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " = " & Format(DR1)

                    .TableRes.FinalLine = DR1 + 14

                    Select Case DR1
                        Case 1 To 10 'To End Zone
                            .Play.ReturnYds = 100 - DR1 - .YardLine
                            BlkYN = True

                        Case 11 'RetFT own 10
                            .Play.ReturnYds = 90 - SumD3 - .YardLine
                            BlkYN = True

                        Case 12  'Quick Kick Ret
                            .Play.ReturnYds = 22 + (Rating + 1) * 2 + SumD3

                        Case 13
                            .Play.ReturnYds = 26 + (Rating + 1) * 2 + SumD3

                        Case 14 'Quick Kick Ret
                            .Play.ReturnYds = 90 - .YardLine + SumD3 / 2

                        Case 15 'Touchback
                            .Play.TB = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True
                            .Play.ReturnYds = 100 - .YardLine

                        Case 16  'Kick Ret INTO or EZ YN
                            ' With the wind at the kicker's back above 13, the kick is a 100-yard
                            ' touchback; otherwise it goes 30 + SumD3 yards out of bounds.
                            If fIntoWind() = False And glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS > 13 Then .Play.TB = True : glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True : .Play.ReturnYds = 100 Else .Play.ReturnYds = 30 + SumD3 : BlkYN = True
                        Case 17 'Quick Kick Ret SHOULD Yards in DR2 No YN
                            .Play.ReturnYds = 10 + SumD3 * 2 : BlkYN = True
                        Case 18 '3 Times D3 No YN
                            .Play.ReturnYds = SumD3 * 3 : BlkYN = True

                    End Select

                End If

                glGlobal.DiceLines(3) = "-5 Yards (Quick Kick)"
                ' Every unblocked pooch loses 5 yards. A result at zero or below then becomes a
                ' touchback covering the distance to the goal line.
                .Play.ReturnYds = .Play.ReturnYds - 5

                'TB or RetYds TOO HIGH OR BELOW ZERO????
                If .Play.ReturnYds <= 0 Then .Play.TB = True : glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True : .Play.ReturnYds = 100 - .YardLine

                ' Only in-bounds kicks get a random add. Rolls 1-5 add 0 to 4 and rolls 6-10
                ' subtract 1 to 5. A roll of 100 rerolls for +16 to 25, +26 to 35 or +16 to 50,
                ' and any other roll adds 6 to 15.
                If BlkYN = False Then
                    roll = fRand(100, 1)
                    Select Case roll
                        Case 1 To 5
                            IRN("Pooch1")
                            rAdd = fRand(5, 1) - 1
                        Case 6 To 10
                            IRN("Pooch2")
                            rAdd = -fRand(5, 1)
                        Case 100
                            IRN("Pooch3")
                            roll = fRand(100, 1)
                            Select Case roll
                                Case 1 To 50
                                    IRN("Pooch4")
                                    rAdd = fRand(10, 1) + 15
                                Case 51 To 95
                                    IRN("Pooch5")
                                    rAdd = 25 + fRand(10, 1)
                                Case Else
                                    IRN("Pooch6")
                                    rAdd = fRand(35, 1) + 15
                            End Select
                        Case Else
                            IRN("Pooch7")
                            rAdd = 5 + fRand(10, 1)
                    End Select

                    If rAdd > 0 Then
                        ' A positive add is cut so that the ball lands exactly on 100, e.g.
                        ' YardLine 40, 50 yards and an add of 12 become an add of 10; the check
                        ' that follows turns this into a touchback.
                        If .YardLine + .Play.ReturnYds + rAdd > 99 Then rAdd = 100 - .YardLine - .Play.ReturnYds
                    End If

                    .Play.ReturnYds = .Play.ReturnYds + rAdd
                    If glGlobal.DiceLines(4) <> "" Then glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & ", "
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & "Roll Add= " & Format(rAdd)
                End If

                ' With season weather on, both the KickAdj(8) result and the team's Weather(8)
                ' value are added, and their sum is noted on the dice line.
                If glSeasonOpt.Weather Then
                    KickAdj(8)
                    .Play.ReturnYds = .Play.ReturnYds + .Play.KickAdj(0)
                    .Play.ReturnYds = .Play.ReturnYds + .Teams(.Poss).Weather(8)
                    If .Play.KickAdj(0) + .Teams(.Poss).Weather(8) > 0 Then glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " Punt +" & Format(.Play.KickAdj(0) + .Teams(.Poss).Weather(8)) & " (W)"
                    If .Play.KickAdj(0) + .Teams(.Poss).Weather(8) < 0 Then glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " Punt " & Format(.Play.KickAdj(0) + .Teams(.Poss).Weather(8)) & " (W)"
                End If

                ' Any kick reaching 100 becomes a touchback that covers exactly the distance to
                ' the goal line.
                If .Play.ReturnYds + .YardLine > 99 Then .Play.ReturnYds = 100 - .YardLine : .Play.TB = True : glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True

                ' The out-of-bounds result is copied to every out-of-bounds flag and to the
                ' play-by-play entry.
                .Play.PuntOB = BlkYN
                .Play.OB = BlkYN
                .Play.PlayOB = BlkYN
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PuntOB = BlkYN

                If glUserOpt.College = True Then
                    If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                End If

                If .Play.ReturnYds <= 0 Then
                    .Play.ReturnYds = .Play.ReturnYds
                End If

                ' PuntLength keeps the final distance, because ReturnYds is zeroed before the
                ' function returns.
                .Play.PuntLength = .Play.ReturnYds

                ' The play-by-play entry is credited to the quarterback's UID, not to the punter.
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = .Play.TB
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = .Play.OB

                If .Play.TB Then
                    ' On a touchback the receiving team starts at the 20, and all out-of-bounds
                    ' flags are cleared because a touchback is not an out-of-bounds kick.
                    .YardLine = 20

                    If glSeasonRules.TB25 Then

                    End If

                    .Play.OB = False
                    .Play.PlayOB = False
                    .Play.PuntOB = False
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PuntOB = False
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = False
                    CommPoochPunt(0)

                Else
                    ' The ball is advanced and the commentary is given on the kicking side, then
                    ' the yard line is restated for the receivers: 40 + 35 = 75 becomes 25.
                    .YardLine = .YardLine + .Play.ReturnYds
                    CommPoochPunt(rAdd)
                    .YardLine = 100 - .YardLine
                End If
            End If

            ' ReturnYds is reset on each path that doesn't exit early; the distance stays in
            ' PuntLength and in the play-by-play entry.
            .Play.ReturnYds = 0


        End With

    End Function

    ''' <summary>
    ''' sUp pushes the ball back 15 + sD3 instead of 10 + sD3, forces a scoring return, and turns
    ''' off the return-penalty check.
    ''' </summary>
    Sub PoochBlockedPunt(sD3 As Integer, Optional sUp As Boolean = False, Optional sByRush As Boolean = False)

        With glGame(glGlobal.RTSGame)

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Blocked = True
            ShowComm("Punt\PoochPunt", "PuntOffBlocked", "", False, False)

            If sUp = True Then
                .YardLine = .YardLine - 15 - sD3
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = -15 - sD3
            Else
                .YardLine = .YardLine - 10 - sD3
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = -10 - sD3
            End If

            'See if Blocked Punt is Safety
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 39
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID

            ' A yard line below -9 means the ball went past the back of the end zone, which is a
            ' safety; for example YardLine 3 with sD3 5 gives -12, and Yards is recorded as 2.
            If .YardLine < -9 Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = 0 - .YardLine - 10
                .Play.SAF = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnSaf = True

                ShowComm("Block\Block", "ThroughEZ", "", False, False)

            Else 'Its not a SAF, did we recover in punting teams EZ????
                'Give BigYardage And Change Possession
                'Give Yards & Change Possession
                With glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1)
                    ' The last GADrive entry closes the kicking team's drive, so the drive list
                    ' must not be empty at this point.
                    .YardsGained = glGame(glGlobal.RTSGame).Play.OriginalYardLine - .DriveBegan
                    .Result = 14
                End With

                ChangePossession(True, False)
                GetBlockPlayer()

                .Play.RetYL = .YardLine

                If .Play.BlockPlayer = 0 Then
                    ShowComm("Block\Block", "BlockRecoveryNoPlayer", "", False, False)
                Else
                    ShowComm("Block\Block", "BlockRecovery", .Play.BlockPlayerName, False, False)
                End If

                glGlobal.RollDiceTitle = "BLK Punt"
                RollDice()
                ShowDice("BLK Punt", False)

                ' The return is read from Dice(1): 1-3 reach the end zone, 4-6 give 50 + 3·D3,
                ' 7-10 give 20 + 3·D3, 11-20 give 10 + D3, 21-95 give nothing, and higher rolls
                ' give -5 + D3.
                Select Case .Dice(1)
                    Case 1 To 3 'CODE 1 End Zone
                        .Play.ReturnYds = 100 - .YardLine

                    Case 4 To 6
                        .Play.ReturnYds = 50 + 3 * .Dice(3)

                    Case 7 To 10
                        .Play.ReturnYds = 20 + 3 * .Dice(3)

                    Case 11 To 20
                        .Play.ReturnYds = 10 + .Dice(3)

                    Case 21 To 95
                        .Play.ReturnYds = 0

                    Case Else
                        .Play.ReturnYds = -5 + .Dice(3)

                End Select

                If .YardLine > 99 Then .Play.ReturnYds = 0

                If sUp = True Then .Play.ReturnYds = 200
                ' A forced 200 is cut below to exactly 100 - YardLine, which scores.
                If .Dice(1) <= glOptions.BPTD Then .Play.ReturnYds = 200

                If .YardLine > 99 Then .Play.ReturnYds = 0
                If .Play.ReturnYds + .YardLine > 99 Then .Play.ReturnYds = 100 - .YardLine : If .YardLine > 99 Then .Play.ReturnYds = 0
                ' A return that would go behind the goal line stops at YardLine 0, which the check
                ' further down turns into a safety.
                If .Play.ReturnYds + .YardLine < 1 Then If .YardLine < 1 Then .Play.ReturnYds = 0 Else .Play.ReturnYds = 0 - .YardLine

                ' A return penalty is checked only on a Dice(2) of 1 with Dice(1) Mod 10 within
                ' PenCheck, on a return of at least 10 yards from a positive yard line. Penalties
                ' 13 and 14 are then dropped, and 11, 12, 15 and 16 are kept with PenReturn -1.
                If glUserOpt.Test_PenKick Or (.Dice(2) = 1 And .Dice(1) Mod 10 <= .PenCheck And sUp = False And .Play.ReturnYds > 9 And .YardLine > 0) Then
                    GetPenalty(3)

                    Select Case .Play.PenNo
                        Case 13, 14
                            .Play.PenNo = 0
                            .Play.FlagDown = False
                            .Play.PenLength = 0
                            .Play.PenReturn = 0
                            .Play.PenTeam = 0

                    End Select

                    Select Case .Play.PenNo
                        Case 11, 12, 15, 16
                            .Play.PenReturn = -1
                    End Select
                Else
                    ' When there is no return penalty, any pending penalty 11, 12, 15 or 16 is
                    ' cleared.
                    Select Case .Play.PenNo
                        Case 11, 12, 15, 16
                            .Play.PenNo = 0
                            .Play.FlagDown = False
                            .Play.PenLength = 0
                            .Play.PenReturn = 0
                            .Play.PenTeam = 0
                    End Select
                End If

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnYds = .Play.ReturnYds

                .YardLine = .YardLine + .Play.ReturnYds

                If .YardLine > 99 Then
                    .Play.TD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                    .Play.BLKTD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = True
                    ' The excessive-celebration check runs only when no flag is already down.
                    If .Play.FlagDown = False Then CheckExcessive()
                End If

                If .YardLine < 1 Then
                    .Play.SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnSaf = True
                End If


                CommBlock()

            End If

            ' Both the safety path and the recovery path end here; the play is finished unless a
            ' flag is down.
            .Play.PlayType = 14

            If .Play.FlagDown = False Then FinishPlay(False)

        End With

    End Sub


End Module
