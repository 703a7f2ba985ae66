''' <summary>
''' Resolves what happens once a kickoff is fielded, working on the current game record
''' glGame(glGlobal.RTSGame). KOReturn branches on the kick type. Deep and kneel kicks are run back
''' through the glTables.KOR dice table. Squib kicks are either recovered by the kicking team or
''' passed to SquibReturn. Onside kicks only get commentary from OSKReturn. When no receiver is set
''' yet, KOReturn first calls GetKOReceiver, which picks a primary and backup returner from the
''' receiving team's KR list. Every outcome is written both to .Play and to the play-by-play row
''' glGA(...).GAPBP(.PBPNo), which the commentary, penalty and fumble routines called here also use.
''' </summary>
Module Engine_KOReturn
    ''' <summary>
    ''' bComeAgain is passed ByVal, so changing it inside has no effect on the caller; it only
    ''' decides whether OutputKOOBRet runs when a flag is down.
    ''' </summary>
    Public Sub KOReturn(ByVal bComeAgain As Boolean)
        Dim R As Integer
        Dim Ro1 As Integer
        Dim Ro2 As Integer
        Dim Y As Integer
        Dim S As String
        Dim X As Integer
        Dim Rat As Integer
        Dim LGR As Integer
        Dim yl As Integer
        Dim KOType As Integer

        Dim DTDL As Integer
        Dim DTDL2 As Integer

        Dim TD As Integer

        Dim Length As String
        Dim Result As String

        With glGame(glGlobal.RTSGame)
            ' RetYL keeps the spot where the ball was fielded, before any return yards are added.
            .Play.RetYL = .YardLine
            KOType = .KoType
            ' Any kick fielded short of the 20 is resolved as a deep kick, so a squib caught at
            ' the 10 runs through the return table. .KoType itself is unchanged, so later tests on
            ' .KoType = 4 still see the original type.
            If .YardLine < 20 Then KOType = 1

            If .Play.KOReceiver = 0 Then Call GetKOReceiver(.Poss)


            ' FCChance is the range passed to fRand for the fair-catch touchback roll. It drops
            ' from 10 to 5 when the team at index 0 has a Year of 2022 or 2023.
            Dim FCChance As Long = 10

            If glTeamDB(.Teams(0).ID).Year = 2022 Then
                FCChance = 5
            End If

            If glTeamDB(.Teams(0).ID).Year = 2023 Then
                FCChance = 5
            End If

            ' Applies only before the KO2024 rules and with FCKO on. A deep kick fielded between
            ' the 1 and the 24 can become a fair-catch touchback, either by the roll or because
            ' the Test_FCTB option forces it. The play then ends here with TB and FCTB set and the
            ' receiver credited, and the return table is skipped.
            If glSeasonRules.KO2024 = False Then
                If (glSeasonRules.FCKO And .KoType = 1 And .YardLine > 0 And .YardLine < 25 And (fRand(FCChance, 1) = 1 Or glUserOpt.Test_FCTB)) Then
                    .Play.TB = True
                    .Play.FCTB = True
                    .Play.Player = .Play.KOReceiver
                    ShowComm("Kick\KOReturn", "FCKO", "", False, False)

                    Exit Sub
                End If
            End If


            ' Uses the adjusted KOType: 1 and 4 are returned, 2 is a squib and 3 is onside. Any
            ' other value leaves the play untouched.
            Select Case KOType
                Case 1, 4
                    '########################################################################################################
                    ' RUN BACK THE KICKOFF
                    '########################################################################################################
                    '1 = Deep
                    '4 = Kneel/Auto-Touchback Kickoff

                    .Play.Player = .Play.KOReceiver
                    ' When the ball is fielded at the 15 or beyond, the second returner KORec(2)
                    ' takes it instead, provided one was chosen.
                    If .YardLine >= 15 Then If .Play.KORec(2) > 0 Then .Play.Player = .Play.KORec(2)

                    S = fGetNameP(.Players(.Poss).Players(.Play.Player).UID)
                    ' Rat selects the rating column of the KOR table and is clamped to 1..15. LGR,
                    ' the long-gain column, is clamped to 1..9 below.
                    Rat = .Players(.Poss).Players(.Play.Player).KR.Rat
                    If Rat < 1 Then Rat = 1
                    If Rat > 15 Then Rat = 15

                    LGR = .Players(.Poss).Players(.Play.Player).KR.LGR
                    TD = .Players(.Poss).Players(.Play.Player).KR.TD
                    If LGR < 1 Then LGR = 1
                    If LGR > 9 Then LGR = 9
                    yl = .YardLine

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnedBy = .Players(.Poss).Players(.Play.Player).UID

                    glGlobal.RollDiceTitle = "KOR"
                    Call RollDice()
                    Call ShowDice("KOR", False)

                    ' The unmodified first die is saved as OrigDR_Return before AdjLGSOS(4) runs.
                    ' .Dice(1) is then read again, so any change AdjLGSOS makes is used.
                    R = .Dice(1)
                    Ro1 = .Dice(2)
                    Ro2 = .Dice(3)
                    .TableRes.OrigDR_Return = R
                    Call AdjLGSOS(4)

                    R = .Dice(1)
                    .Table = 3

                    ' DTDL is the kicking team's KOR value. If it is negative and R is under 50,
                    ' an extra roll .DiceH of at most -DTDL adds 50; for example DTDL -12, R 30
                    ' and DiceH 8 give R 80. If it is positive, R is over 50 and the returner's TD
                    ' value is under 50, a roll of at most DTDL takes 50 off.
                    DTDL = glTeamDB(.Teams(1 - .Poss).ID).KOR
                    If DTDL < 0 And R < 50 Then
                        glGlobal.RollDiceTitle = "Def (" & Format$(DTDL) & ") +50"
                        Call RollDiceH()
                        Call ShowDice(glGlobal.RollDiceTitle, True)
                        If .DiceH <= -DTDL Then R = R + 50
                    End If

                    If DTDL > 0 And R > 50 And TD < 50 Then
                        glGlobal.RollDiceTitle = "Def (" & Format$(DTDL) & ") -50"
                        Call RollDiceH()
                        Call ShowDice(glGlobal.RollDiceTitle, True)
                        If .DiceH <= DTDL Then R = R - 50
                    End If

                    ' Keeps R within 1..100 so it falls inside the table's cumulative bounds.
                    If R < 1 Then R = 1
                    If R > 100 Then R = 100

                    ' Rows 1 to 10 each start with a three-digit cumulative upper bound. The first
                    ' row whose bound is at least R is chosen.
                    For X = 1 To 10
                        If R <= Val(Left$(glTables.KOR(X), 3)) Then
                            Y = X
                            DTDL2 = Y
                            Exit For
                        End If
                    Next X

                    ' After the three-character bound, each row holds one three-character cell per
                    ' rating: two characters of yardage and a one-character result code. For Rat 3
                    ' the yardage starts at position 10 and the code is at position 12.
                    Length = Mid$(glTables.KOR(Y), 4 + ((Rat - 1) * 3), 2)
                    Result = Mid$(glTables.KOR(Y), 6 + ((Rat - 1) * 3), 1)

                    .TableRes.OrigRat_Return = Rat


                    ' An "LG" cell means a long gain. If the returner's LGRD is 0, rows 11 to 15
                    ' are read with LGR as the column. Otherwise rows 16 to 19 are read with
                    ' offset LGR - 6, so LGR 6 reads the first cell. OrigRat_Return and the LG or
                    ' LGD flag record which table was used.
                    If Length = "LG" Then
                        If .Players(.Poss).Players(.Play.Player).KR.LGRD = 0 Then
                            .TableRes.OrigRat_Return = LGR
                            .TableRes.LG = True


                            For X = 11 To 15
                                If R <= Val(Left$(glTables.KOR(X), 3)) Then
                                    Y = X
                                    DTDL2 = Y
                                    Exit For
                                End If
                            Next X

                            Length = Mid$(glTables.KOR(Y), 4 + ((LGR - 1) * 3), 2)
                            Result = Mid$(glTables.KOR(Y), 6 + ((LGR - 1) * 3), 1)

                        Else
                            For X = 16 To 19
                                If R <= Val(Left$(glTables.KOR(X), 3)) Then
                                    Y = X
                                    DTDL2 = Y
                                    Exit For
                                End If
                            Next X

                            .TableRes.OrigRat_Return = LGR
                            .TableRes.LGD = True

                            Length = Mid$(glTables.KOR(Y), 4 + ((LGR - 6) * 3), 2)
                            Result = Mid$(glTables.KOR(Y), 6 + ((LGR - 6) * 3), 1)

                        End If

                    End If

                    ' Records the table row that was finally used; DTDL2 is set only when a row
                    ' bound matched.
                    .TableRes.FinalLine_Return = DTDL2

                    ' The yardage text becomes the return length, but the touchdown rules below
                    ' can still override it.
                    .Play.ReturnYds = Val(Length)
                    Call SetRAdd(Result, .Dice(3), R)
                    ' TD is capped at 50. Any R at or below it is a return touchdown; for example,
                    ' fielded at the 5 with TD 3 and R 2, the return is 95 yards.
                    If TD > 50 Then TD = 50
                    If R <= TD Then .Play.ReturnYds = 100 - .YardLine

                    ' With AutoRetTD, an R of 1 also scores when the third die plus 1 is at most
                    ' Int(LGR / 2). For LGR 9 the limit is 4, so third dice 0 to 3 score.
                    If R = 1 And glGlobalOpt.AutoRetTD Then
                        If .Dice(3) + 1 <= Int(LGR / 2) Then .Play.ReturnYds = 100 - .YardLine
                    End If

                    ' On an original kneel/auto-touchback kick type 4, a return that is not a
                    ' touchdown loses 10 yards when R is 72 or less.
                    If .Play.ReturnYds <> 100 - .YardLine Then
                        If R <= 72 And .KoType = 4 Then .Play.ReturnYds = .Play.ReturnYds - 10
                    End If

                    ' The return may not carry past the goal line, so the ball ends at most at
                    ' 100.
                    If (.YardLine + .Play.ReturnYds) > 99 Then .Play.ReturnYds = 100 - .YardLine

                    ' If the return would leave the ball at or behind the receiving team's own
                    ' goal line, a coin flip puts it at exactly 0 or at 1. For example, fielded at
                    ' -3 with a 2-yard return, ReturnYds becomes 3 or 4.
                    If (.Play.ReturnYds + .YardLine) < 1 Then
                        Call IRN("KO Ret Safety adjust")
                        If fRand(100, 1) > 50 Then
                            .Play.ReturnYds = 0 - .YardLine
                        Else
                            .Play.ReturnYds = 0 - .YardLine + 1
                        End If
                    End If

                    ' Picks the catch commentary in priority order: .UP 8, short returns under 7
                    ' yards, .UP 6, a kneel kick fielded in the field, and then by where the ball
                    ' was caught (end zone, goal line, 1 to 20, beyond).
                    If .UP = 8 Then
                        Call ShowComm("Kick\KickoffCatch", "NotDowned", "", False, False)
                    Else
                        If .Play.ReturnYds < 7 Then
                            Call ShowComm("Kick\KickoffCatch", "FieldShortRet", "", False, False)
                        Else
                            If .UP = 6 Then
                                Call ShowComm("Kick\KickoffCatch", "Bobbled", "", False, False)
                            Else
                                If .KoType = 4 And .YardLine > 0 Then
                                    Call ShowComm("Kick\KickoffCatch", "FieldFK", "", False, False)
                                Else
                                    Select Case .YardLine
                                        Case Is < 0
                                            Call ShowComm("Kick\KickoffCatch", "FieldEZ", "", False, False)
                                        Case 0
                                            Call ShowComm("Kick\KickoffCatch", "FieldGL", "", False, False)
                                        Case 1 To 20
                                            Call ShowComm("Kick\KickoffCatch", "FieldNor", "", False, False)
                                        Case Else
                                            Call ShowComm("Kick\KickoffCatch", "FieldShort", "", False, False)
                                    End Select
                                End If
                            End If
                        End If
                    End If

                    ' A penalty is rolled when the test option is on, or when the second die is 1
                    ' and R's last digit is at most PenCheck, with no unusual play flagged in
                    ' either record. It is assessed only on returns over 5 yards fielded in the
                    ' field of play, and penalties 11, 12, 15 and 16 mark PenReturn -1. Otherwise
                    ' a pending penalty with one of those numbers is wiped, along with its flag,
                    ' length, return marker and team.
                    If glUserOpt.Test_PenReturn Or (.Dice(2) = 1 And (R Mod 10) <= .PenCheck And Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP And .UP = 0) Then
                        If bComeAgain Then bComeAgain = True

                        If .Play.ReturnYds > 5 And .YardLine > 0 Then
                            Call GetPenalty(3)
                            Select Case .Play.PenNo
                                Case 11, 12, 15, 16
                                    .Play.PenReturn = -1
                            End Select
                        End If
                    Else
                        Select Case .Play.PenNo
                            Case 11, 12, 15, 16
                                .Play.PenNo = 0
                                .Play.FlagDown = False
                                .Play.PenLength = 0
                                .Play.PenReturn = 0
                                .Play.PenTeam = 0
                        End Select
                    End If

                    If .Play.FlagDown And bComeAgain Then Call OutputKOOBRet()

                    ' Unusual-play codes override the yardage. Code 5 (lateral) starts from 30
                    ' plus the third die, 8 gives no return, 6 sends the ball back to the goal
                    ' line (0), and 3 covers the full distance to the end zone.
                    If .UP = 5 Then .Play.ReturnYds = 30 + Ro2
                    If .UP = 8 Then .Play.ReturnYds = 0
                    If .UP = 6 Then .Play.ReturnYds = 0 - .YardLine
                    If .UP = 3 Then .Play.ReturnYds = 100 - .YardLine

                    .YardLine = .YardLine + .Play.ReturnYds

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnYds = .Play.ReturnYds

                    ' The result depends on the new spot. At 100 or more it is a touchdown. Below
                    ' 1 after fielding below 1, it is a touchback at 20, or at 25, 30 or 35 under
                    ' the rule flags; later flags win, so TB35 beats KO2024 and KO2024 beats TB25.
                    ' Below 1 after fielding in the field, it is a safety. Otherwise a last digit
                    ' of 9, or of 7 without .UP 5 or 8, puts the ball out of bounds.
                    If .YardLine >= 100 Then
                        .Play.TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = True
                        .Play.RushTD = True
                    ElseIf .YardLine < 1 And yl < 1 And Not .UP = 8 Then
                        .YardLine = 20
                        .Play.TB = True
                        If glSeasonRules.TB25 Then .YardLine = 25
                        If glSeasonRules.KO2024 Then .YardLine = 30
                        If glSeasonRules.TB35 Then .YardLine = 35

                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True
                        .Play.RushTD = False
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = False
                    ElseIf .YardLine < 1 And Not .UP = 8 Then
                        .Play.SAF = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnSaf = True
                    Else
                        If (R Mod 10) = 9 Or ((R Mod 10) = 7 And Not .UP = 5 And Not .UP = 8) Then
                            .Play.OB = True
                            .Play.PlayOB = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                        End If
                    End If

                    ' Returns longer than 6 yards get a random side, -1 on a roll of 1; otherwise
                    ' ReturnSide is left as it was.
                    If .Play.ReturnYds > 6 Then
                        Call IRN("KOR-ReturnSide")
                        If fRand(2, 1) = 1 Then .Play.ReturnSide = -1
                    End If

                    ' The lateral goes to whichever listed returner is not the ball carrier. If
                    ' the chosen slot is 0, the lateral is called off by clearing .UP.
                    If .UP = 5 Then
                        If Not .Play.KORec(1) = .Play.Player Then
                            .Play.LateralPlayer = .Play.KORec(1)
                        ElseIf Not .Play.KORec(2) = .Play.Player Then
                            .Play.LateralPlayer = .Play.KORec(2)
                        End If
                        If .Play.LateralPlayer = 0 Then .UP = 0
                    End If

                    ' A lateral cancels any out-of-bounds result. On an odd R it is dropped and
                    ' the fumble is charged to the original returner. On an even R it gains Ro1 *
                    ' 6 + Ro2, capped at the goal line; for example Ro1 2 and Ro2 3 give 15 yards.
                    If .UP = 5 Then
                        .Play.OB = False
                        .Play.PlayOB = False
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = False
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralKOR = .Players(.Poss).Players(.Play.LateralPlayer).UID
                        CommKOReturnLateral(fGetNameP(glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralKOR))

                        If (R Mod 2) = 1 Then
                            Call ShowComm("Kick\KickoffUP", "LateralDropped", Trim$(.Players(.Poss).Players(.Play.LateralPlayer).sName), False, False)
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                            .Play.NoShowFumble = True
                            Call FumbleIt(False, False, True, False, False, False, False)
                        Else
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds = (Ro1 * 6) + Ro2
                            If (.YardLine + glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds) > 99 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds = 100 - .YardLine
                            .YardLine = .YardLine + glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds

                            If .YardLine >= 100 Then
                                .Play.TD = True
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = True
                                .Play.RushTD = True
                            End If
                            Call CommLateralYards()
                        End If

                    End If

                    ' With .UP 3, the return commentary is given first. On an odd R the touchdown
                    ' is then undone: subtracting ReturnYds restores the spot where the ball was
                    ' fielded, and the return becomes 20 + 4 * Ro2 out of bounds (Ro2 5 gives 40
                    ' yards).
                    If .UP = 3 Then
                        Call CommKOReturn(False)
                        If (R Mod 2) = 1 Then
                            .YardLine = .YardLine - .Play.ReturnYds
                            .Play.ReturnYds = 20 + (Ro2 * 4)
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnYds = .Play.ReturnYds
                            .YardLine = .YardLine + .Play.ReturnYds
                            .Play.OB = True
                            .Play.PlayOB = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                            .Play.TD = False
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = False
                            .Play.RushTD = False
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = False
                            Call ShowComm("Kick\KickoffUP", "UPOB", "at the " & fGetYL(.YardLine) & " for a " & Format$(.Play.ReturnYds) & " yard return", False, False)
                        End If
                    End If

                    ' Because VB's And binds tighter than Or, .UP 8 alone triggers FumbleIt.
                    ' Otherwise a fumble needs a return tackled in bounds with no score, no onside
                    ' or squib recovery, and Ro1 of 0. The fourth FumbleIt argument is True only
                    ' for .UP 8.
                    If Not .UP = 5 And Not .UP = 3 And Not .UP = 6 Then
                        If Not .Play.TD And Not .Play.SAF And Not .Play.OB And Ro1 = 0 And Not .Play.OSKR And Not .Play.SquibRec Or .UP = 8 Then
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                            .Play.SpecialTeam = True
                            If .UP = 8 Then
                                Call FumbleIt(True, False, False, True, False, False, False)
                            Else
                                Call FumbleIt(True, False, False, False, False, False, False)
                            End If
                        End If
                    End If


                    ' If no fumble was recorded, the same in-bounds, Ro1 = 0 return may instead
                    ' draw a dummy fumble on a 1 from fRand(DummyFumbleNo, 1). Every other path
                    ' gets the normal return commentary.
                    If Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble And Not .UP = 5 And Not .UP = 3 Then
                        If Not .Play.TD And Not .Play.SAF And Not .Play.OSKR And Not .Play.SquibRec And Not .Play.OB And Ro1 = 0 Then
                            Call IRN("KOR-DummyFumble")
                            If fRand(glOptions.DummyFumbleNo, 1) = 1 Then
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                                Call DummyFumbleNo()
                            Else
                                CommKOReturn(False)
                            End If
                        Else
                            CommKOReturn(False)
                        End If
                    End If

                    ' The excessive-celebration check runs only when no flag is down.
                    If Not .Play.FlagDown Then Call CheckExcessive()
                Case 2
                    ' A squib with .UP 7, or with a first die of 1, is recovered by the kicking
                    ' team. This branch rolls no dice, so .Dice(1) holds whatever the last roll
                    ' left. After ChangePossession the spot is mirrored to the new offense's view,
                    ' so the 30 becomes the 70, and a mirrored spot of 100 or more counts as a
                    ' touchdown.
                    If .UP = 7 Then
                        Call ChangePossession(False, True)
                        .YardLine = 100 - .YardLine
                        Call ShowComm("Kick\KickoffUP", "SquibRecovered", "", False, False)
                        .Play.SquibRec = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OSKR = True
                        If .YardLine >= 100 Then
                            Call ShowComm("Other\Score", "TD", "", False, False)
                            .Play.TD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = True
                            .Play.RushTD = True
                        End If
                    Else
                        Select Case .Dice(1)
                            Case Is = 1
                                Call ChangePossession(False, True)
                                .YardLine = 100 - .YardLine
                                Call ShowComm("Kick\KickoffUP", "SquibRecovered", "", False, False)
                                .Play.SquibRec = True
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OSKR = True
                                If .YardLine >= 100 Then
                                    Call ShowComm("Other\Score", "TD", "", False, False)
                                    .Play.TD = True
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = True
                                    .Play.RushTD = True
                                End If
                            Case Else
                                Call SquibReturn()
                        End Select
                    End If
                Case 3
                    ' Onside kicks only get commentary; OSKReturn reads .Play.OSKR as it already
                    ' stands.
                    Call OSKReturn()

            End Select

        End With
    End Sub

    ''' <summary>
    ''' Returns a squib kick using a fixed yardage schedule driven by the dice, not the rating
    ''' table. The returner is chosen the same way as in KOReturn.
    ''' </summary>
    Public Sub SquibReturn()
        Dim X As Integer
        Dim Y As Integer
        Dim PBPNo As Integer
        Dim Ro1 As Integer
        Dim Ro2 As Integer

        With glGame(glGlobal.RTSGame)

            .Play.Player = .Play.KOReceiver
            If .YardLine >= 15 Then If .Play.KORec(2) > 0 Then .Play.Player = .Play.KORec(2)

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnedBy = .Players(.Poss).Players(.Play.Player).UID

            glGlobal.RollDiceTitle = "Squib KOR"
            Call RollDice()
            Call ShowDice("SquibKOR", False)

            ' The first die sets the schedule: 1 gives 30 + 4 * d3, 2 to 10 gives 10 + 2 * d3, 11
            ' to 20 gives 10 + d3, 21 to 40 gives 5 + d3, and anything higher gives d3 alone. For
            ' example, die 15 with d3 4 gives 14 yards.
            Select Case .Dice(1)
                Case Is <= 1
                    .Play.ReturnYds = 30 + (4 * .Dice(3))
                Case Is <= 10
                    .Play.ReturnYds = 10 + (2 * .Dice(3))
                Case Is <= 20
                    .Play.ReturnYds = 10 + .Dice(3)
                Case Is <= 40
                    .Play.ReturnYds = 5 + .Dice(3)
                Case Else
                    .Play.ReturnYds = .Dice(3)
            End Select

            For X = 1 To 9
                If .Dice(1) <= Val(Left$(glTables.KOR(X), 3)) Then
                    Y = X
                    Exit For
                End If
            Next X

            ' The return is capped at the goal line. A finish below 1 is set to exactly 0, with no
            ' coin flip as in KOReturn.
            If (.YardLine + .Play.ReturnYds) > 99 Then .Play.ReturnYds = 100 - .YardLine
            If (.YardLine + .Play.ReturnYds) < 1 Then .Play.ReturnYds = 0 - .YardLine

            If .Play.ReturnYds < 7 Then
                Call ShowComm("Kick\KickoffCatch", "FieldShortRet", "", False, False)
            Else
                Select Case .YardLine
                    Case Is < 1
                        Call ShowComm("Kick\KickoffCatch", "FieldEZ", "", False, False)
                    Case 1 To 20
                        Call ShowComm("Kick\KickoffCatch", "FieldNor", "", False, False)
                    Case Else
                        Call ShowComm("Kick\KickoffCatch", "FieldSquib", "", False, False)
                End Select
            End If

            ' The local PBPNo is not the play index .PBPNo; it holds the first die for the
            ' out-of-bounds check below.
            PBPNo = .Dice(1)
            Ro1 = .Dice(2)
            Ro2 = .Dice(3)

            ' The penalty roll is the same as in KOReturn, but a penalty is assessed only on
            ' returns of 10 yards or more fielded in the field of play.
            If (.Dice(2) = 1 And (.Dice(1) Mod 10) <= .PenCheck) Or glUserOpt.Test_PenReturn Then
                If .Play.ReturnYds >= 10 And .YardLine > 0 Then
                    Call GetPenalty(3)
                    Select Case .Play.PenNo
                        Case 11, 12, 15, 16
                            .Play.PenReturn = -1
                    End Select
                End If
            Else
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

            ' There is no touchback branch here, so any finish below 1 is a safety. Out of bounds
            ' comes from the first die ending in 9 or 7.
            If .YardLine >= 100 Then
                .Play.TD = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                .Play.RushTD = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = True
            ElseIf .YardLine < 1 Then
                .Play.SAF = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnSaf = True
            ElseIf PBPNo Mod 10 = 9 Or PBPNo Mod 10 = 7 Then
                .Play.OB = True
                .Play.PlayOB = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
            End If

            ' The fumble rule matches KOReturn, except the fumbler is taken from the row's
            ' ReturnedBy.
            If Not .UP = 5 And Not .UP = 3 Then
                If Not .Play.TD And Not .Play.SAF And Not .Play.OB And Ro1 = 0 And Not .Play.OSKR And Not .Play.SquibRec Or .UP = 8 Then
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnedBy
                    If .UP = 8 Then
                        Call FumbleIt(True, False, False, True, False, False, False)
                    Else
                        Call FumbleIt(True, False, False, False, False, False, False)
                    End If
                End If
            End If

            ' Without a real fumble, a qualifying return may draw a dummy fumble; otherwise the
            ' normal return commentary is shown.
            If Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble Then
                If Not .Play.TD And Ro1 = 0 And Not .Play.SAF And Not .Play.OSKR And Not .Play.SquibRec And Not .Play.OB Then
                    Call IRN("Squib Retrun - Dummy Fumble")
                    If fRand(glOptions.DummyFumbleNo, 1) = 1 Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnedBy
                        Call DummyFumbleNo()
                    Else
                        Call CommKOReturn(False)
                    End If
                Else
                    Call CommKOReturn(False)
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Only gives commentary, chosen by .Play.OSKR; no game state changes here.
    ''' </summary>
    Public Sub OSKReturn()

        If glGame(glGlobal.RTSGame).Play.OSKR Then
            Call ShowComm("Kick\KickoffUP", "OSKRecovered", "", False, False)
        Else
            Call ShowComm("Kick\KickoffUP", "OSKLost", "", False, False)
        End If

    End Sub

    ''' <summary>
    ''' Picks returners for team iT from KRNos, scanning entries 1 to Count - 1 and skipping injured
    ''' players. The choice is weighted by KR_Att, each player's kick-return attempts.
    ''' </summary>
    Public Sub GetKOReceiver(ByVal iT As Integer)
        Dim X As Integer
        Dim Y As Integer
        Dim Z As Integer
        Dim YR As Integer
        Dim BestPlayer As Integer
        Dim Highest As Integer
        Dim BestPlayerKR As Integer

        With glGame(glGlobal.RTSGame)
            ' The first pass finds the player with the most attempts and the total attempts among
            ' healthy returners.
            For X = 1 To .Teams(iT).KRNos.Count - 1

                YR = .Teams(iT).KRNos(X)
                With .Players(iT).Players(YR)
                    If Not .InjNew_Inj Then
                        If .KR.KR_Att > Highest Then
                            Highest = .KR.KR_Att
                            BestPlayer = YR
                        End If
                        BestPlayerKR = BestPlayerKR + .KR.KR_Att
                    End If
                End With
            Next X

            ' If one player has more than half of all attempts, he becomes KORec(1). He is also
            ' the receiver when fRand(total, 0) does not exceed his count; for example 30 of 40
            ' attempts. A total of 0 gives NaN, which fails the test and falls to the weighted
            ' draw.
            If Highest / BestPlayerKR > 0.5 Then
                .Play.KORec(1) = BestPlayer
                If Not fRand(BestPlayerKR, 0) > Highest Then .Play.KOReceiver = BestPlayer
            Else
                ' Weighted draw: attempts are added up in list order until the sum reaches Z. With
                ' attempts 10, 20 and 5 and Z 25, the second player is chosen.
                Z = fRand(BestPlayerKR, 0)

                BestPlayerKR = 0
                For X = 1 To .Teams(iT).KRNos.Count - 1
                    YR = .Teams(iT).KRNos(X)
                    With .Players(iT).Players(YR)
                        If Not .InjNew_Inj Then
                            BestPlayerKR = BestPlayerKR + .KR.KR_Att
                            If Not BestPlayerKR < Z Then
                                glGame(glGlobal.RTSGame).Play.KORec(1) = YR
                                glGame(glGlobal.RTSGame).Play.KOReceiver = YR
                                Exit For
                            End If
                        End If
                    End With
                Next X
            End If

            ' The second returner is drawn the same way from the healthy players other than
            ' KORec(1). He becomes KOReceiver only if none was set yet.
            BestPlayerKR = 0
            For X = 1 To .Teams(iT).KRNos.Count - 1
                YR = .Teams(iT).KRNos(X)
                With .Players(iT).Players(YR)
                    If Not .InjNew_Inj And Not YR = glGame(glGlobal.RTSGame).Play.KORec(1) Then BestPlayerKR = BestPlayerKR + .KR.KR_Att
                End With
            Next X

            If BestPlayerKR > 0 Then
                Z = fRand(BestPlayerKR, 0)

                BestPlayerKR = 0
                For X = 1 To .Teams(iT).KRNos.Count - 1
                    YR = .Teams(iT).KRNos(X)
                    With .Players(iT).Players(YR)
                        If Not .InjNew_Inj And Not YR = glGame(glGlobal.RTSGame).Play.KORec(1) Then
                            BestPlayerKR = BestPlayerKR + .KR.KR_Att
                            If Not BestPlayerKR < Z Then
                                glGame(glGlobal.RTSGame).Play.KORec(2) = YR
                                If glGame(glGlobal.RTSGame).Play.KOReceiver = 0 Then
                                    glGame(glGlobal.RTSGame).Play.KOReceiver = YR
                                End If
                                Exit For
                            End If
                        End If
                    End With
                Next X
            Else
                ' When no other player has attempts, KORec(1) receives the kick.
                .Play.KOReceiver = .Play.KORec(1)
            End If

            ' The two slots are swapped so that KORec(1) holds the player with more attempts;
            ' KOReceiver is not changed.
            If .Play.KORec(2) > 0 Then
                If .Players(iT).Players(.Play.KORec(2)).KR.KR_Att > .Players(iT).Players(.Play.KORec(1)).KR.KR_Att Then
                    Z = .Play.KORec(1)
                    .Play.KORec(1) = .Play.KORec(2)
                    .Play.KORec(2) = Z
                End If
            End If


            ' Sends "KOR:" followed by the two slots and the receiver as two-digit fields, so 3,
            ' 12 and 3 become "KOR:031203". Numbers above 99 keep only their last two digits.
            If glInternet.Connected Then
                Call SendMessage("KOR:" & Right$("00" & Format$(.Play.KORec(1)), 2) & Right$("00" & Format$(.Play.KORec(2)), 2) & Right$("00" & Format$(.Play.KOReceiver), 2), False)
            End If
        End With

    End Sub

End Module
