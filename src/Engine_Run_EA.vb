''' <summary>
''' Resolves an EAR run play on the shared game record glGame(glGlobal.RTSGame) and decides whether
''' the ball carrier's EAR rating counts as over-used. RunTheBallEA reads the carrier's rating and
''' rolls dice, then lets penalties and defense act. It shifts the rating and the table line, reads
''' yards and a result code from glTables.EAR, and then updates field position, scoring, fumbles,
''' commentary and injuries before FinishPlay. fGetEARRat is called near the start to compare the
''' carrier's EARed count with a per-game allowance. Play-by-play fields in glGA are written next to
''' glGame.Play so the two records stay in step.
''' </summary>
Module Engine_Run_EA
    ''' <summary>
    ''' When sNoClear is True the dice display is not reset and no defense is picked here, so the
    ''' .Defense values already on the game record are used as they stand.
    ''' </summary>
    Public Sub RunTheBallEA(Optional ByVal sNoClear As Boolean = False)
        Dim bOrRat As Boolean, bUse As Boolean, sEARPlus As Integer, sEARFreq As Integer
        Dim sLine As Integer, XTEND As String = "", iCharLoop As Integer, sRow As Integer
        Dim fEARF As Boolean, irname As String, sEARRat As Integer, sDiceB As Integer, bPenHit As Boolean
        Dim sDiceA As Integer, sDice As Integer, sYdsI As String, sQuick As Integer
        Dim sRating As Integer, bFumbleRoll As Boolean, sRushSlip As Integer, bDelayPen As Boolean, sOrigLine As Integer


        With glGame(glGlobal.RTSGame)
            If Not sNoClear Then Comm_Game.ShowDD()

            .Play.PlayType = 9
            sEARRat = .Players(.Poss).Players(.Play.Player).Rec.EARRat
            sEARPlus = .Players(.Poss).Players(.Play.Player).Rec.EARPlus

            ' Over-use is judged before EARed is incremented below, so the check counts only
            ' earlier runs.
            fEARF = fGetEARRat(.Poss, .Play.Player)

            ' A stored rating of 6 is read as an F: it forces the over-use path and uses the E
            ' column (5) for yards.
            If sEARRat = 6 Then fEARF = True : sEARRat = 5

            sEARFreq = .Players(.Poss).Players(.Play.Player).Rec.EARFreq

            glGlobal.RollDiceTitle = "EAR"
            RollDice()

            ' The first die picks the table row and drives the out-of-bounds rule; the second
            ' gates the penalty and delay-fumble checks; the third is passed to SetRAdd.
            sDice = .Dice(1)
            sDiceA = .Dice(2) 'PEN
            sDiceB = .Dice(3) 'YDS

            ShowDice("EAR")

            ' And binds tighter than Or, so a penalty is checked when the second die is 1 and the
            ' last digit of the first die is at most PenCheck, or whenever either test option is
            ' on.
            If sDiceA = 1 And sDice Mod 10 <= .PenCheck Or (glUserOpt.Test_PenRun Or glUserOpt.Test_PenDefHold) Then GetPenalty(1)


            ' Usage counters move only when the play stands; EARAI is kept from going below zero.
            If Not .Play.NoPlay Then
                .Players(.Poss).Players(.Play.Player).EARed += 1
                .Players(.Poss).Players(.Play.Player).EARAI -= 1

                If .Players(.Poss).Players(.Play.Player).EARAI < 0 Then .Players(.Poss).Players(.Play.Player).EARAI = 0
            End If

            ' A zero rating defaults to 4 (D); Chr(64 + n) turns 1..5 into the letters A..E for
            ' display.
            If sEARRat = 0 Then sEARRat = 4
            glGlobal.DiceLines(1) = "Rat: " & Chr(64 + sEARRat)
            XTEND = XTEND & "-Rat=" & Chr(64 + sEARRat)

            ' The plus/minus shift applies only to carriers not already at F: EARPlus 1 moves one
            ' letter toward A, EARPlus -1 moves one letter toward E, and stepping past E sets
            ' bOrRat, which is later shown and handled as F.
            If Not fEARF Then
                If sEARPlus = 1 Then
                    Call IRN("EARPlus")
                    If fRand(2, 1) = 1 Then sEARRat -= 1 : glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " PLUS" 'EARRat
                End If

                If sEARPlus = -1 Then
                    Call IRN("EARPlus1")
                    If fRand(2, 1) = 1 Then
                        sEARRat += 1
                        If sEARRat = 6 Then sEARRat = 5 : bOrRat = True
                        glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " MINUS" 'EARRat
                    End If
                End If
            End If

            If Not sNoClear Then
                Engine_Defense.GetDefense()

                Comm_Defense.CommDefense()
            End If

            If .Delay Then
                Comm_Show.ShowComm("Snap\Snap", "Delay")

                GetPenalty(2)
            Else
                ' OrigRat keeps the rating after the plus/minus shift but before the defensive
                ' adjustments.
                .TableRes.OrigRat = sEARRat

                ' A carrier named in either DC slot is forced to E, or to F if already at E; after
                ' the first line runs the rating is 5, so the second line is skipped.
                If .Defense.DC(1) = .Play.Player Or .Defense.DC(2) = .Play.Player Then
                    If sEARRat = 5 Then sEARRat = 5 : bOrRat = True : glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " To F (DC)" 'EARRat
                    If sEARRat <> 5 Then sEARRat = 5 : glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " To E (DC)" 'EARRat

                    bUse = True
                End If


                If .Defense.AGG Then
                    sEARRat -= 1 'EARRat
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -1 (AGG)" 'EARRat

                    bUse = True
                End If

                If .Defense.DDefense = 14 Then
                    sEARRat -= 1 'EARRat
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -1 (OR Def)" 'EARRat

                    bUse = True
                End If

                ' The clamp keeps the column index within 1..5, and the over-use override then
                ' wins over every earlier shift.
                If sEARRat > 5 Then sEARRat = 5 'EARRat
                If sEARRat < 1 Then sEARRat = 1 'EARRat

                If fEARF Then
                    sEARRat = 5 'EARRat

                    glGlobal.DiceLines(4) = "Note(s): Over-use Rating='F'"
                End If

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 11
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID

                .Play.ReturnYds = 0

                ' This reads as sDiceA = 0, or sDiceA = 9 with an AGG defense; bDelayPen later
                ' gates both fumble checks.
                If sDiceA = 0 Or sDiceA = 9 And .Defense.AGG Then bDelayPen = True

                ' A play cancelled by the penalty exits after the play-by-play entry is stamped
                ' but before any yards are applied.
                If .Play.NoPlay Then Exit Sub


                If .Formation(.Poss, 1) > 0 Then
                    Comm_Show.ShowComm("Snap\Snap", "WRRB")
                Else
                    Comm_Show.ShowComm("Snap\Snap", "WR")
                End If

                Comm_Show.ShowComm("EAR\EAR", "Run")

                .Table = 5
                ' Each table row starts with a three-character upper bound, and the first row
                ' whose bound is at least sDice gives the line; if none matches, sLine stays 0 and
                ' is raised to 1 below.
                For sRow = 1 To 14
                    If sDice <= Val(Microsoft.VisualBasic.Left(glTables.EAR(sRow), 3)) Then
                        sLine = sRow
                        Exit For
                    End If
                Next

                .TableRes.OrigDR = sLine
                sOrigLine = sLine

                ' The F shift of two lines goes into sLine only; sOrigLine keeps just the
                ' defensive shifts and becomes the reported final line for F ratings.
                If fEARF Or bOrRat Then
                    If glGlobal.DiceLines(4) = "" Then
                        glGlobal.DiceLines(4) = "Note(s):"
                    Else
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & ", "
                    End If

                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " Line +2 (F Rating)"
                    sLine += 2
                End If

                ' Defenses 1, 2 and 12 always push the line down one; 8, 9 and 10 do so only when
                ' sDice is above 70.
                Select Case .Defense.DDefense
                    Case 1, 2, 12
                        sLine += 1
                        sOrigLine += 1

                        If glGlobal.DiceLines(4) = "" Then
                            glGlobal.DiceLines(4) = "Note(s):"
                        Else
                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & ", "
                        End If


                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " Line +1 (Run Def)"
                    Case 8, 9, 10
                        If sDice > 70 Then
                            sLine += 1
                            sOrigLine += 1

                            If glGlobal.DiceLines(4) = "" Then
                                glGlobal.DiceLines(4) = "Note(s):"
                            Else
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & ", "
                            End If

                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " Line +1 Blitz 71-100"
                        End If
                End Select


                If sLine < 1 Then sLine = 1
                If sLine > 14 Then sLine = 14
                If sOrigLine > 14 Then sOrigLine = 14

                If fEARF Or bOrRat Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " = F"
                Else
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " = " & Chr(64 + sEARRat)
                End If


                .TableRes.FinalLine = sLine
                .TableRes.FinalRating = sEARRat

                ' F ratings are reported as FinalRating 6 even though the yards still come from
                ' column 5.
                If fEARF Or bOrRat Then
                    .TableRes.FinalRating = 6
                    .TableRes.FinalLine = sOrigLine
                End If

                ' After the three-character bound, each rating owns a three-character field made
                ' of two yard characters and one code character: rating 1 reads yards from
                ' positions 4-5 and the code from 6, and rating 3 reads 10-11 and 12.
                sYdsI = Val(Mid(glTables.EAR(sLine), 4 + ((sEARRat - 1) * 3), 2))
                irname = Mid(glTables.EAR(sLine), 6 + ((sEARRat - 1) * 3), 1)


                ' A "-T" entry gives a fixed loss of 10.
                If Mid(glTables.EAR(sLine), 4 + ((sEARRat - 1) * 3), 2) = "-T" Then
                    .Play.ReturnYds = -10
                Else
                    .Play.ReturnYds = Val(sYdsI)
                End If

                SetRAdd(irname, sDiceB, sDice)


                ' Slips apply only to gains, with WeatherR compared against a roll out of 1000;
                ' for a 12-yard gain, sQuick starts at 6 and becomes fRand(11, 1) - 5. A result of
                ' zero becomes -1, and anything above 20 is redrawn as 17 plus a small roll.
                If .WeatherR(.Poss) > 0 And .Play.ReturnYds > 0 Then
                    Call IRN("EARSlip")

                    If fRand(1000, 1) <= .WeatherR(.Poss) Then
                        sQuick = Int(.Play.ReturnYds / 2)

                        Call IRN("EARSlip1")

                        sQuick = fRand(sQuick + 5, 1) - 5

                        If sQuick = 0 Then sQuick = -1
                        If sQuick > 20 Then Call IRN("EARSlip2") : sQuick = 17 + fRand(3, 1)

                        ' Weather_RushSlip holds the yards lost to the slip; being non-zero also
                        ' blocks the out-of-bounds and fumble checks below.
                        .Play.Weather_RushSlip = .Play.ReturnYds - sQuick
                        .Play.ReturnYds = sQuick

                        If glGlobal.DiceLines(4) = "" Then
                            glGlobal.DiceLines(4) = "SLIP" & " (-" & Format(.Play.Weather_RushSlip) & ")"
                        Else
                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & ", " & "SLIP" & " (-" & Format(.Play.Weather_RushSlip) & ")"
                        End If
                    End If
                End If

                ' Gains stop at the goal line, and a loss that would end below 1 lands exactly on
                ' 0, which is then flagged as a safety; for example, YardLine 3 with -5 becomes
                ' -3.
                If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = -.YardLine

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                .YardLine = .YardLine + .Play.ReturnYds

                If .YardLine >= 100 Then
                    .Play.Weather_RushSlip = 0

                    ' During a conversion attempt, reaching 100 marks the try good and credits the
                    ' carrier instead of scoring a touchdown.
                    If .Play.NeedXP Then
                        .Play.Good = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PT2Player = .Players(.Poss).Players(.Play.Player).UID
                    Else
                        .Play.TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        .Play.RushTD = True

                        If Not .Play.FlagDown Then CheckExcessive()
                    End If
                ElseIf .YardLine < 1 Then
                    .Play.SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                Else
                    ' Only ordinary gains can end out of bounds: sDice ending in 7 or equal to 2
                    ' or 4, with no slip.
                    If (sDice Mod 10 = 7 Or sDice = 4 Or sDice = 2) And .Play.Weather_RushSlip = 0 Then
                        .Play.OB = True
                        .Play.PlayOB = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                    End If
                End If

                ' GetTackle runs after the yard line and the scoring flags are final.
                GetTackle()

                If .Play.Weather_RushSlip = 0 And Not .Play.TD And Not .Play.SAF And Not .Play.NeedXP And Not .Play.OB And bDelayPen Then
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                    .Play.NoShowFumble = True

                    Engine_Fumble.FumbleIt()
                End If


                ' When no fumble was recorded, the same conditions (minus the slip test) allow a
                ' dummy fumble if fRand(glOptions.DummyFumbleNo, 1) returns 1; every other path
                ' gives the normal run commentary.
                If Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble Then
                    If Not .Play.TD And Not .Play.SAF And Not .Play.NeedXP And Not .Play.OB And bDelayPen Then
                        Call IRN("EAR-Dummy Fumble")

                        If fRand(glOptions.DummyFumbleNo, 1) = 1 Then
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID

                            DummyFumbleNo()
                        Else
                            CommRun(False, False, True)
                        End If
                    Else
                        CommRun(False, False, True)
                    End If
                End If

                ' Injuries are checked only with no flag, no touchdown and possession unchanged;
                ' forced injuries (CheckMust), a random injury and CheckMustAll each run only
                ' while InjuryType is still 0.
                If Not .Play.FlagDown Then
                    If Not .Play.TD Then
                        If .Poss = glGame(glGlobal.RTSGame).Play.OriginalPoss Then
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                                If .Players(.Poss).Players(.Play.Player).MustBeInjured > 0 Then CheckMust(.Play.Player, 3)

                                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                                    Call IRN("Run Inj?")

                                    If fRand(glOptions.NotInjured, 1) = 1 Then
                                        Call IRN("Run Inj2?")

                                        If fTOInj() And fRand(glOptions.TONotInj, 1) <> 1 Then
                                            WRInjury()
                                        Else
                                            Comm_Show.ShowComm("UP\Injury", "NotInjWR")
                                        End If
                                    End If
                                End If

                                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then Call CheckMustAll(3, .Play.Player)
                            End If
                        End If
                    End If

                    Call FinishPlay()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns True when the player on team sT at slot sP has used more EAR runs this game than his
    ''' adjusted attempts per game allow.
    ''' </summary>
    Public Function fGetEARRat(ByVal sT As Integer, ByVal sP As Integer) As Boolean
        Dim sMax As Integer, sOrigAtts As Integer, sGames As Integer

        With glGame(glGlobal.RTSGame)
            ' The games divisor falls back from the player's games to the team's games and then to
            ' the season setting.
            sGames = .Players(sT).Players(sP).Games
            If sGames = 0 Then sGames = .Teams(sT).Games
            If sGames = 0 Then sGames = glSeasonOpt.GamesPT

            ' The adjusted attempt count is given the player's own Games value, not the fallback
            ' divisor.
            sOrigAtts = fAdjustAttVNew(.Players(sT).Players(sP).Rec.EARFreq, .Players(sT).Players(sP).GIn, .Players(sT).Players(sP).GOut, sT, .Players(sT).Players(sP).Games, False, .Players(sT).Players(sP).Team, .Players(sT).Players(sP).OnRoster, False)

            ' Int truncates: 30 attempts over 16 games is 1.875, so sMax is 1 and a second EAR in
            ' the game (EARed 2 > 1) counts as over-use.
            sMax = Int(sOrigAtts / sGames)

            fGetEARRat = False

            ' A first use counts as over-use only when adjusted attempts are under 12; EARed of 0
            ' never does.
            Select Case .Players(sT).Players(sP).EARed
                Case Is > 1
                    If .Players(sT).Players(sP).EARed > sMax Then fGetEARRat = True
                Case 1
                    If sOrigAtts < 12 Then fGetEARRat = True
            End Select
        End With
    End Function

End Module
