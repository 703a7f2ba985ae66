''' <summary>
''' Resolves a called running play for the team in possession of the current game. The work runs
''' from the option decision, through the rating and table line, to yardage, scoring, fumbles and
''' injuries. RunTheBall is the driver. It settles who carries, calling getAIOptionPlayer for AI
''' option pitches. It then builds a rating column and a line, and reads a three-character result
''' cell from glTables.Rush or glTables.SY. The helper functions supply line shifts, long-gain
''' adjustments, blocking factors and the unadjusted original result. Every routine reads and writes
''' the shared glGame(glGlobal.RTSGame) record and its dice, so the order of rolls and writes inside
''' RunTheBall decides what later steps see.
''' </summary>
Module Engine_Run

    ''' <summary>
    ''' Returns True only in one case: OptionPlay is 1, the run key is on the QB, the defense is not
    ''' one of the 13/14 pairings, and a DiceH roll is at or below a threshold taken from fAdjWH for
    ''' the QB. Every OptionPlay 2 path returns False. The function calls RollDiceH, so it changes
    ''' .DiceH for whatever reads it next. RunTheBall repeats the same keyed test with its own
    ''' thresholds.
    ''' </summary>
    Public Function fOptionPitch() As Boolean

        Dim iQBYds As Integer
        With glGame(glGlobal.RTSGame)

            Dim sDefKey As Boolean
            Dim sDoOpt As Boolean

            fOptionPitch = False

            ' Defense 13 against PlayNumber 2, or defense 14 against any other play number, blocks
            ' the option read. RunTheBall uses the same pair to set sNotFB.
            If .Defense.DDefense = 13 And .Play.PlayNumber = 2 Then sDefKey = True
            If .Defense.DDefense = 14 And .Play.PlayNumber <> 2 Then sDefKey = True

            Select Case .OptionPlay

                Case 1

                    ' OptionPlay 1 reads the QB: a pitch is considered only when the run key is on
                    ' the quarterback.
                    If .Defense.RunKey = .QB(.Poss) Then
                        If sDefKey = False Then sDoOpt = True
                    End If

                Case 2

                    ' OptionPlay 2 reads the back: the key must be on the called ball carrier, and
                    ' that carrier must not be the QB.
                    If .Defense.RunKey <> .QB(.Poss) And .Defense.RunKey = .Play.Player Then
                        If sDefKey = False Then sDoOpt = True
                    End If

            End Select

            If .OptionPlay > 0 Then

                If .OptionPlay = 1 Then fOptionPitch = False

                If sDoOpt = True Then

                    iQBYds = fAdjWH(.QB(.Poss), .Poss, True)

                    ' fAdjWH 1, 2 and 3 map to 90, 70 and 50. Example: a return of 2 sets 70, so a
                    ' DiceH of 70 or less passes. A return of 4 or 0 gives threshold 0.
                    Select Case iQBYds
                        Case 1
                            iQBYds = 90
                        Case 2
                            iQBYds = 70
                        Case 3
                            iQBYds = 50
                        Case Else
                            iQBYds = 0
                    End Select

                    RollDiceH()

                    If .DiceH <= iQBYds Then

                        Select Case .OptionPlay

                            Case 1
                                fOptionPitch = True
                            Case 2
                                fOptionPitch = False

                        End Select

                    End If

                End If
            End If

        End With

    End Function

    ''' <summary>
    ''' Chooses the pitch man for an AI option and writes the choice to .Play.Player. Each of the
    ''' three RB slots is weighted by its back's RB.RPG. Only backs with RB.Pos above 2 qualify, so
    ''' the Pos 1 and Pos 2 backs that RunTheBall treats as blockers are left out. With no
    ''' qualifying weight, the QB stays the carrier.
    ''' </summary>
    Public Sub getAIOptionPlayer()

        Dim iFound As Integer = 0
        ' Both arrays run from 0 to 3, and only indices 1 to 3 are used, one per RB slot.
        ' Unqualified slots stay 0 and add nothing to the cumulative walk below.
        Dim RBPlays(3) As Integer
        Dim RBNos(3) As Integer

        With glGame(glGlobal.RTSGame)

            For iPlayer As Integer = 1 To 3

                If .RB(.Poss, iPlayer) > 0 And .Players(.Poss).Players(.RB(.Poss, iPlayer)).RB.Pos > 2 Then

                    RBPlays(iPlayer) = .Players(.Poss).Players(.RB(.Poss, iPlayer)).RB.RPG
                    RBNos(iPlayer) = .RB(.Poss, iPlayer)

                    iFound = iFound + .Players(.Poss).Players(.RB(.Poss, iPlayer)).RB.RPG

                End If
            Next

            If iFound = 0 Then
                .Play.Player = .QB(.Poss)
            Else
                ' Cumulative pick: with weights 10, 5 and 0 the total is 15. A draw from 1 to 10
                ' stops on slot 1 and a draw from 11 to 15 stops on slot 2. Slot 3, with weight 0,
                ' can never be reached.
                Dim i As Integer = fRand(iFound, 1)
                iFound = 0
                For iPlayer As Integer = 1 To 3
                    iFound = iFound + RBPlays(iPlayer)
                    If i <= iFound Then
                        .Play.Player = RBNos(iPlayer)
                        Exit For
                    End If
                Next
            End If

        End With

    End Sub

    ''' <summary>
    ''' Resolves one running play; sQBR True means the quarterback carries, and the option logic can
    ''' flip it either way. Order of work: option decision, blocking-back scan, rating and line,
    ''' dice, out-of-bounds and fumble flags, delay and penalty, commentary, table lookup and line
    ''' shifts, long gains, decoding into .Play.ReturnYds, blocker bonuses, field clamping,
    ''' key/stuff, slip, scoring, then fumble, injury and FinishPlay. The sub exits early when
    ''' fUPRun returns True.
    ''' </summary>
    Public Sub RunTheBall(ByVal sQBR As Boolean)
        With glGame(glGlobal.RTSGame)

            Dim iX As Single
            Dim iResult As Integer
            Dim sDoRun As Boolean
            Dim sNotFB As Boolean
            Dim sAvFB As Boolean

            Dim sKeyed As Boolean
            Dim sFumbleChk As Boolean
            Dim sOScrim As Boolean
            Dim sBKGood As Boolean

            Dim sSolid As Boolean
            Dim iLG As Integer
            Dim iTD As Integer

            Dim iOBNo As Integer
            Dim iFTGNo As Integer
            Dim iSlip As Integer
            Dim iPenYards As Integer
            Dim bFB As Boolean
            Dim oFB As Boolean
            Dim iTDNeed As Integer
            Dim iBlitz As Integer
            Dim iAdj As Integer
            Dim iYDP As Single
            Dim iCGF As Single
            Dim sShow As Boolean
            Dim sShowLine As Boolean
            Dim iLGR As Integer
            Dim iLine As Integer
            Dim iNote As String
            Dim iNoteOrig As String
            Dim iComm As String
            Dim k As Integer
            Dim iQBLineNo As Integer
            Dim iFound As Integer
            Dim iTName As String
            Dim iQBInjNo As Integer
            Dim iQBInjChance As Integer
            Dim sQBKeepInjury As Boolean
            Dim sKeepStar As Boolean
            Dim sKeptStar As Boolean
            Dim iOver39 As Integer
            Dim iOrigRat As Integer
            Dim iWH As Integer
            ' iFatAdj divides glOptions.NotInjured in the back-injury draw at the end. It becomes
            ' 2 for a fatigued carrier, which halves that range.
            Dim iFatAdj As Integer = 1
            Dim iRedPlays As Integer
            Dim iAdjust As Integer
            Dim iMaxStuffNo As Integer
            Dim iMinStuffNo As Integer
            Dim iOptionNo As Integer
            Dim sPKP_Choice As Boolean
            Dim sGoodPlay As Boolean

            ' A PlayNumber 3 call whose first formation slot is 0 is run as PlayNumber 1. This
            ' happens before any commentary, out-of-bounds rule or table choice reads the number.
            If .Play.PlayNumber = 3 Then
                If .Formation(.Poss, 1) = 0 Then
                    .Play.PlayNumber = 1
                End If
            End If

            ' The carrier name is passed only to the option commentary. A QB carrier uses the
            ' roster sName; other carriers go through fGetNameP with their UID.
            If sQBR = False Then
                iTName = fGetNameP(.Players(.Poss).Players(.Play.Player).UID)
            Else
                iTName = Trim(.Players(.Poss).Players(.QB(.Poss)).sName)
            End If

            ' Defense selection and display are skipped when NeedQBRun is set. Later commentary
            ' and up-play checks also test NeedQBRun.
            If .NeedQBRun = False Then GetDefense()
            If .NeedQBRun = False Then ShowDD()

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 1

            ' ThisPlay 11 forces PlayType 1 and PlayNumber 1. On handoffs it later switches the
            ' lookup to glTables.SY and the RatTD-based rating.
            If .Play.ThisPlay = 11 Then
                .Play.PlayType = 1
                .Play.PlayNumber = 1
            End If

            ' sNotFB cancels both the option read just below and the key/stuff check near the end
            ' of the play.
            If .Defense.DDefense = 13 And .Play.PlayNumber = 2 Then sNotFB = True 'TFT Run
            If .Defense.DDefense = 14 And .Play.PlayNumber <> 2 Then sNotFB = True 'TFT Draw/Run

            sSolid = True

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber

            IRN("RK RKDice")

            ' RKDice is drawn here but consulted only by the stuff test, after yardage is known.
            ' Its last digit is compared with the stuff range.
            .Play.RKDice = (fRand(10, 1) - 1)

            Dim iMakeRB As Integer

            bFB = False

            oFB = False

            'Check Option Run

            Select Case .OptionPlay

                Case 1

                    If .Defense.RunKey = .QB(.Poss) Then
                        If sNotFB = False Then sDoRun = True
                    End If

                Case 2

                    If .Defense.RunKey <> .QB(.Poss) And .Defense.RunKey = .Play.Player Then
                        If sNotFB = False Then sDoRun = True
                    End If

            End Select

            ' OptionPlay 1 defaults to a QB keep, and OptionPlay 2 to a handoff to .Play.Player. A
            ' successful option roll below reverses that default.
            If .OptionPlay > 0 Then

                If .OptionPlay = 1 Then sQBR = True

                If sDoRun Then

                    iFound = 0

                    ' Speed tier from the QB's RB.RPG: 0 gives tier 4, 1 to 6 gives tier 3, 7 to
                    ' 12 gives tier 2, and 13 or more gives tier 1.
                    Dim sQBSpeed As Integer = .Players(.Poss).Players(.QB(.Poss)).RB.RPG

                    If sQBSpeed = 0 Then
                        iFound = 4
                    Else
                        If sQBSpeed >= 1 And sQBSpeed <= 6 Then
                            iFound = 3
                        Else
                            If sQBSpeed >= 7 And sQBSpeed <= 12 Then
                                iFound = 2
                            Else
                                iFound = 1
                            End If
                        End If
                    End If

                    Dim sQBWH As Integer = .Players(.Poss).Players(.QB(.Poss)).RB.WH
                    Dim sNewWH As Integer = fAdjWH(.QB(.Poss), .Poss, True)
                    If sNewWH <> sQBWH Then
                        sNewWH = sNewWH
                    End If
                    ' The tier moves by however far fAdjWH shifts the QB's raw RB.WH, and it is
                    ' capped at 4. Example: RPG 9 gives tier 2; WH 2 adjusted to 3 raises it to 3,
                    ' so the option succeeds on a DiceH of 50 or less. Tier 4, or a tier pushed to
                    ' 0 or below, gives threshold 0.
                    iFound = iFound + (sNewWH - sQBWH)
                    If iFound > 4 Then iFound = 4

                    Select Case iFound
                        Case 1
                            iOptionNo = 80
                        Case 2
                            iOptionNo = 65
                        Case 3
                            iOptionNo = 50
                        Case Else
                            iOptionNo = 0
                    End Select

                    RollDiceH()

                    glGlobal.RollDiceTitle = "Option (" & Format(iOptionNo, "") & ")"
                    ShowDice(glGlobal.RollDiceTitle, True)

                    ' On success, OptionPlay 1 hands off (sQBR False) and OptionPlay 2 lets the QB
                    ' keep. When an AI offense still has the QB as the called runner,
                    ' getAIOptionPlayer picks a back. If the pick still lands on the QB, the keep
                    ' stands.
                    If .DiceH <= iOptionNo Then

                        sPKP_Choice = True

                        Select Case .OptionPlay

                            Case 1

                                sQBR = False

                                If .Teams(.Poss).AIOff = True Then
                                    If .Play.Player = .QB(.Poss) Then

                                        getAIOptionPlayer()

                                        If .Play.Player = .QB(.Poss) Then
                                            sQBR = True
                                            sPKP_Choice = False
                                        End If

                                    End If

                                End If
                            Case 2

                                sQBR = True

                        End Select

                    End If

                End If

            End If

            ' Scans the team's RB list from index 1 for picked, unfatigued backs other than the
            ' carrier. The carrier is included for single-wing teams and on QB runs. A Pos 1 back
            ' sets bFB and becomes .Play.BBPlayer, and the last one found wins. A Pos 2 back sets
            ' oFB. These flags drive the missing-back penalties and the blocker bonus rolls later.
            For j As Integer = 1 To .Teams(.Poss).RBNos.Count - 1
                iFound = .Teams(.Poss).RBNos(j)
                If iFound <> .Play.Player Or glTeamDB(.Teams(.Poss).ID).SingleWing = True Or sQBR = True Then
                    If .Players(.Poss).Players(iFound).PickedRB Then
                        If Not fIsFatigued(.Poss, iFound) Then
                            If .Players(.Poss).Players(iFound).RB.Pos = 1 Then
                                bFB = True
                                .Play.BBPlayer = iFound
                            End If
                            If .Players(.Poss).Players(iFound).RB.Pos = 2 Then
                                oFB = True
                            End If
                        End If
                    End If
                End If
            Next

            'Get Rat/Line

            If sQBR = True Then

                iX = .Players(.Poss).Players(.QB(.Poss)).RB.Rat

                Dim iSneak As Integer

                iSneak = .Players(.Poss).Players(.QB(.Poss)).QBRB.Sneak

                ' On ThisPlay 11 the QB's Sneak value replaces the rating. Sneak 0 gives 6;
                ' otherwise the rating is 24 - Sneak*3, so Sneak 4 gives 12 and Sneak 6 gives 6.
                If .Play.ThisPlay = 11 Then

                    iX = 1 + (6 - iSneak) * 5
                    If iSneak = 0 Then
                        iX = 6
                    Else
                        iX = 24 - (iSneak * 3)
                    End If

                End If

                ' iMakeRB is the rushing load later passed to fLGR2To1. When RPGS is 1 it is
                ' RB.RPG itself; otherwise it is RPG times games minus half of RPGAdd times games.
                ' Example: RPG 10, RPGAdd 2 and 16 games give 160 - 16 = 144. A player with 0
                ' games falls back to the team's game count.
                Dim iGames As Integer = 0

                iGames = .Players(.Poss).Players(.QB(.Poss)).Games
                If iGames = 0 Then iGames = .Teams(.Poss).Games

                If .Players(.Poss).Players(.QB(.Poss)).RB.RPGS = 1 Then
                    iMakeRB = .Players(.Poss).Players(.QB(.Poss)).RB.RPG
                Else
                    iMakeRB = .Players(.Poss).Players(.QB(.Poss)).RB.RPG * iGames - (.Players(.Poss).Players(.QB(.Poss)).RB.RPGAdd * iGames / 2)
                End If

                iResult = .Players(.Poss).Players(.QB(.Poss)).CalledRuns - .Players(.Poss).Players(.QB(.Poss)).RB.RPG

                ' Play code 17 marks the play-by-play entry as a QB run, and the fumble step tests
                ' for 17 to choose the FumbleIt flags. Setting ThisPlay to 2 also means later
                ' steps read glTables.Rush, even when the rating came from Sneak.
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 17

                .Play.ThisPlay = 2
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID

                iLGR = .Players(.Poss).Players(.QB(.Poss)).RB.LGR
                ' RecalcRB runs on the rating and LGR before the opponent's Ratings.RunDef is
                ' added to the column.
                RecalcRB(.QB(.Poss), .Poss, iX, iLGR)

                iX = fRoundMe1(iX + .Teams(1 - .Poss).Ratings.RunDef)

                glGlobal.DiceLines(1) = "Rat: " & Format(fRoundMe1(iX), "") & " "

                ' fGetYPP for the defense is added and fGetCGF for the offense is subtracted. The
                ' dice text shows CGF with its sign flipped, so it reads as the amount added.
                ' iOrigRat is floored at 1 and is the column for the unadjusted original cell. iX
                ' gets its own floor only after every adjustment.
                iYDP = fGetYPP(1 - .Poss, 2)
                iCGF = fGetCGF(.Poss, 2)

                If iYDP > 0 Then glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & "+" & Format(iYDP, "") & " (RZ)"
                If iYDP < 0 Then glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & Format(iYDP, "") & " (RZ)"
                If -iCGF > 0 Then glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & "+" & Format(-iCGF, "") & " (CGF)"
                If -iCGF < 0 Then glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & Format(-iCGF, "") & " (CGF)"

                iOrigRat = fRoundMe0(iX + iYDP - iCGF)

                iX = fRoundMe0(iX + iYDP - iCGF)

                If iOrigRat < 1 Then iOrigRat = 1

                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " = " & Format(iX, "")

                .TableRes.OrigRat = iOrigRat

            Else

                ' Handoff branch: same build as the QB branch, with the base taken from RB.Rat.
                ' When fOutRun is True, RatO replaces it on PlayNumber 2 and RatI on other plays.
                ' On ThisPlay 11 it is replaced by a RatTD value: 6 for RatTD 0, otherwise 24 -
                ' RatTD*3.
                Dim iGames As Integer

                iGames = .Players(.Poss).Players(.Play.Player).Games
                If iGames = 0 Then iGames = .Teams(.Poss).Games

                If .Players(.Poss).Players(.Play.Player).RB.RPGS = 1 Then
                    iMakeRB = .Players(.Poss).Players(.Play.Player).RB.RPG
                Else
                    iMakeRB = .Players(.Poss).Players(.Play.Player).RB.RPG * iGames - (.Players(.Poss).Players(.Play.Player).RB.RPGAdd * iGames / 2)
                End If

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID

                iX = .Players(.Poss).Players(.Play.Player).RB.Rat

                If fOutRun() Then
                    If .Play.PlayNumber = 2 Then
                        iX = .Players(.Poss).Players(.Play.Player).RB.RatO
                    Else
                        iX = .Players(.Poss).Players(.Play.Player).RB.RatI
                    End If
                End If

                If .Play.ThisPlay = 11 Then
                    iX = 1 + (6 - .Players(.Poss).Players(.Play.Player).RB.RatTD) * 5
                    If .Players(.Poss).Players(.Play.Player).RB.RatTD = 0 Then
                        iX = 6
                    Else
                        iX = 24 - (.Players(.Poss).Players(.Play.Player).RB.RatTD * 3)
                    End If
                End If

                iLGR = .Players(.Poss).Players(.Play.Player).RB.LGR
                RecalcRB(.Play.Player, .Poss, iX, iLGR)

                iX = fRoundMe1(iX + .Teams(1 - .Poss).Ratings.RunDef)

                glGlobal.DiceLines(1) = "Rat: " & Format(fRoundMe1(iX), "") & " "

                iYDP = fGetYPP(1 - .Poss, 2)
                iCGF = fGetCGF(.Poss, 2)

                If iYDP > 0 Then glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & "+" & Format(iYDP, "") & " (RZ)"
                If iYDP < 0 Then glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & Format(iYDP, "") & " (RZ)"
                If -iCGF > 0 Then glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & "+" & Format(-iCGF, "") & " (CGF)"
                If -iCGF < 0 Then glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & Format(-iCGF, "") & " (CGF)"

                iOrigRat = fRoundMe0(iX + iYDP - iCGF)

                iX = fRoundMe0(iX + iYDP - iCGF)

                If iOrigRat < 1 Then iOrigRat = 1

                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " = " & Format(iX, "")

                .TableRes.OrigRat = iOrigRat

            End If

            ' iQBLineNo is the roster index of the actual carrier. From here on, that player's
            ' LGRD, RatA, RatTD, WH, RedPlays and position shape the result.
            iQBLineNo = .Play.Player

            If sQBR Then iQBLineNo = .QB(.Poss)


            ' A fatigued carrier with LGR above 2 has LGR halved rounding up, with a floor of 2: 7
            ' becomes 4 and 3 becomes 2. Any LGR under 4 clears iLG, so the LGRD long-gain rows
            ' apply only with LGR 4 or more.
            iLG = .Players(.Poss).Players(iQBLineNo).RB.LGRD
            If (fIsFatigued(.Poss, iQBLineNo) = True) And iLGR > 2 Then
                iLGR = Int((iLGR + 1) / 2)
                If iLGR < 2 Then iLGR = 2
            End If
            If iLGR < 4 Then iLG = 0
            iBlitz = .Players(.Poss).Players(iQBLineNo).RB.RatA
            iTD = .Players(.Poss).Players(iQBLineNo).RB.RatTD
            iWH = .Players(.Poss).Players(iQBLineNo).RB.WH

            ' With RatA 1, a KeepStar roll is made at (rating - 19) * 5 percent; a rating of 30
            ' gives 55. A rating of 19 or less gives 0 or a negative chance, so the roll cannot
            ' pass. KeepStar later lets a starred original cell stand over the adjusted one.
            If iBlitz = 1 Then
                iQBInjNo = CInt((iX - 19) * 5)
                IRN("KeepStar")
                If fRand(100, 1) <= iQBInjNo Then
                    sKeepStar = True
                End If
            End If

            ' The cap affects only the percentage shown in the Kept notes. The KeepStar draw above
            ' already used the uncapped number.
            If iQBInjNo > 100 Then iQBInjNo = 100

            'Roll

            glGlobal.RollDiceTitle = "Run"
            ' After RollDice, Dice(1) is the result read against the row thresholds. Dice(2) is
            ' the OB number used for fumbles, penalties and per-yard multipliers. Dice(3) is the
            ' yardage added by starred cells and sets loss and stuff amounts.
            RollDice()
            ShowDice("Run", False)

            ' Defense 7 raises a Dice(1) below 5 by one, and the note records it as DZ.
            If .Defense.DDefense = 7 And .Dice(1) < 5 Then
                .Dice(1) = .Dice(1) + 1
                If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " DR+1 (DZ). "
            End If

            iOBNo = .Dice(2)

            iResult = .Dice(1)

            iPenYards = .Dice(3)

            iResult = .Dice(1)


            ' OrigDR keeps the roll from before AdjLGSOS. iResult is read again after that call,
            ' so any change it makes to Dice(1) is used from here on.
            .TableRes.OrigDR = iResult

            AdjLGSOS(1)

            iResult = .Dice(1)

            .Teams(.Poss).RunCount = .Teams(.Poss).RunCount + 1

            ' OptionPlayCount counts every option call, whether or not the option roll succeeded.
            If .OptionPlay > 0 Then
                .Teams(.Poss).OptionPlayCount = .Teams(.Poss).OptionPlayCount + 1
            End If

            ' ConsecutiveRuns counts streaks by sign: positive for play numbers other than 2,
            ' negative for PlayNumber 2. A switch of kind restarts the count at 1 or -1. Example:
            ' three ordinary runs then a PlayNumber 2 run give 1, 2, 3, -1. QB runs leave both
            ' streak counters unchanged.
            If sQBR = False Then

                If .Play.PlayNumber = 2 Then
                    If .Teams(.Poss).ConsecutiveRuns >= 0 Then
                        .Teams(.Poss).ConsecutiveRuns = -1
                    Else
                        .Teams(.Poss).ConsecutiveRuns = .Teams(.Poss).ConsecutiveRuns - 1
                    End If
                Else
                    If .Teams(.Poss).ConsecutiveRuns <= 0 Then
                        .Teams(.Poss).ConsecutiveRuns = 1
                    Else
                        .Teams(.Poss).ConsecutiveRuns = .Teams(.Poss).ConsecutiveRuns + 1
                    End If
                End If

                ' ConsecutiveRunner follows the same carrier on successive handoffs. A new carrier
                ' restarts ConsecutiveRunnerRuns at 1.
                If .Teams(.Poss).ConsecutiveRunner = .Play.Player Then
                    .Teams(.Poss).ConsecutiveRunnerRuns = .Teams(.Poss).ConsecutiveRunnerRuns + 1
                Else
                    .Teams(.Poss).ConsecutiveRunner = .Play.Player
                    .Teams(.Poss).ConsecutiveRunnerRuns = 1
                End If

            End If

            ' sOScrim decides whether the carrier ends out of bounds. Results 2 and 4 set it, and
            ' PlayNumber 2 also sets it on last digits 7 and 9. A stuff, a slip or a short
            ' PlayNumber 1 gain can clear it later.
            If iResult = 2 Or iResult = 4 Then sOScrim = True

            If .Play.PlayNumber = 2 Then
                If iResult Mod 10 = 7 Or iResult Mod 10 = 9 Then sOScrim = True
            End If

            ' Outside extra-point tries, hurry modes widen the out-of-bounds digits on PlayNumber
            ' 2 and set ChooseOBR, which shifts the line by one later. Hurry with NQHurry adds
            ' digit 6; Hurry without NQHurry adds 6 and 8; sHurry adds 3, 4 and 5.
            If .Play.NeedXP = False Then
                If .Hurry(.Poss) = True Then
                    If .Play.PlayNumber = 2 Then
                        If .NQHurry(.Poss) = True Then
                            If iResult Mod 10 = 6 Then
                                sOScrim = True
                                .Play.ChooseOBR = True
                            End If
                        Else
                            If iResult Mod 10 = 6 Or iResult Mod 10 = 8 Then
                                sOScrim = True
                                .Play.ChooseOBR = True
                            End If
                        End If
                    End If

                End If
                If .sHurry(.Poss) = True Then
                    If .Play.PlayNumber = 2 Then
                        If iResult Mod 10 = 3 Or iResult Mod 10 = 4 Or iResult Mod 10 = 5 Then
                            sOScrim = True
                            .Play.ChooseOBR = True
                        End If
                    End If
                End If
            End If


            ' Only defenses 2 and 3 keep .Defense.Outside; every other defense clears it for this
            ' play.
            Select Case .Defense.DDefense

                Case 2, 3

                Case Else
                    .Defense.Outside = False

            End Select

            'Check UP

            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = False Then

                CommDefense()

            End If

            ''''''''''''''''''''
            'Check for Delay
            ''''''''''''''''''''

            If .Delay = True And .NeedQBRun = False Then

                ' Delay: the run becomes snap commentary plus GetPenalty(2). No yardage, fumble or
                ' injury step runs on this path.
                .Play.PlayType = 1

                If .WildCat = True Then
                    ShowComm("Snap\Snap_Wildcat", "Delay", "", False, False)
                Else
                    ShowComm("Snap\Snap", "Delay", "", False, False)
                End If

                GetPenalty(2)

            Else

                .Play.ReturnYds = 0

                IRN("Run Handoff")

                ' A 1-in-200 draw, made only when the play is not already an up play and not a
                ' forced QB run, can set sBKGood. A second percentile draw clears it again when it
                ' exceeds OffFumb + DefFumb + weather column 6.
                If fRand(200, 1) = 1 And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = False And .NeedQBRun = False Then
                    sBKGood = True
                    IRN("Run Handoff1")
                    If fRand(100, 1) > fRoundMe0(.Teams(.Poss).Ratings.OffFumb + .Teams(1 - .Poss).Ratings.DefFumb + .Weather(6, 0)) Then sBKGood = False
                End If

                ' fUPRun is tried on handoffs outside Wildcat in two cases: sBKGood survived, or
                ' the OB and yardage dice are both 0 with a result ending in 1 or 9. A True return
                ' means that routine resolved the play, so RunTheBall exits.
                If sQBR = False And (sBKGood Or (iOBNo = 0 And iPenYards = 0 And iResult Mod 2 = 1 And (iResult Mod 10 = 1 Or iResult Mod 10 = 9))) Then

                    If .WildCat = False Then

                        If .NeedQBRun = False Then
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = False Then

                                If fUPRun(sBKGood) = True Then Exit Sub

                            End If
                        End If
                    End If
                End If

                ' VB's And binds tighter than Or, so this reads as OB die 0, or OB die 9 with an
                ' aggressive defense. A result ending in 1 to 5 then arms the fumble check made
                ' after the yardage.
                If iOBNo = 0 Or iOBNo = 9 And .Defense.AGG = True Then
                    If iResult Mod 10 > 0 And iResult Mod 10 < 6 Then
                        sFumbleChk = True
                    End If
                End If

                ' GetPenalty(1) runs when a test switch is on, or when the OB die is 1 and the
                ' result's last digit is at most .PenCheck.
                If glUserOpt.Test_PenRun = True Or glUserOpt.Test_PenDefHold = True Or glUserOpt.Test_PenDelay = True Or (iOBNo = 1 And iResult Mod 10 <= .PenCheck) Then
                    GetPenalty(1)
                End If

                ''''''''''''''''''''
                'Check for STFB
                ''''''''''''''''''''

                If .Play.NoPlay = True Then

                    ' With NoPlay set, the yard line is left alone, and the lookup, scoring,
                    ' fumble and injury steps are all skipped.
                    .Play.PlayType = 1
                    glGlobal.DiceLines(1) = "NO PLAY"

                Else

                    If sQBR = True Then
                        ' CalledRuns beyond 1.25 times RB.RPG give the glOptions.QBInjury percent
                        ' chance, and beyond 1.75 times double it. Example: RPG 4 with 6 called
                        ' runs exceeds 5 but not 7, so the single chance applies. Only a human
                        ' offense can draw sQBKeepInjury, which later calls QBInjury instead of
                        ' the normal checks.
                        If .Players(.Poss).Players(iQBLineNo).CalledRuns > .Players(.Poss).Players(iQBLineNo).RB.RPG * 1.25 Then iQBInjChance = glOptions.QBInjury
                        If .Players(.Poss).Players(iQBLineNo).CalledRuns > .Players(.Poss).Players(iQBLineNo).RB.RPG * 1.75 Then iQBInjChance = glOptions.QBInjury * 2
                        IRN("QB Run The Ball Inj")
                        If fRand(100, 1) <= iQBInjChance And .Teams(.Poss).AIOff = False Then sQBKeepInjury = True
                    End If

                    ' Snap commentary is chosen by carrier and option type, with key-aware lines
                    ' when the run key matches the runner. Wildcat plays use the Snap_Wildcat set,
                    ' and when the Wildcat back carries the QB lines are used.
                    If .NeedQBRun = False Then
                        If sQBR = True Then
                            If .OptionPlay = 1 Then
                                If .Defense.RunKey = .QB(.Poss) Then
                                    ShowComm("Snap\Snap", "QBOptionKeepKey", "", False, False)
                                Else
                                    ShowComm("Snap\Snap", "QBOptionKeep", "", False, False)
                                End If
                            Else
                                If .OptionPlay = 2 Then
                                    ShowComm("Snap\Snap", "QBOptionSwitch", iTName, False, False)
                                Else
                                    If .Play.PlayNumber = 3 Then
                                        ShowComm("Snap\Snap", "QBDraw", "", False, False)
                                    Else
                                        If .Formation(.Poss, 1) > 0 Then
                                            ShowComm("Snap\Snap", "QBRB", "", False, False)
                                        Else
                                            ShowComm("Snap\Snap", "QB", "", False, False)
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            If .OptionPlay > 0 Then
                                If .OptionPlay = 1 Then
                                    ShowComm("Snap\Snap", "RBOptionSwitch", iTName, False, False)
                                Else
                                    If .Defense.RunKey = .Play.Player Then
                                        ShowComm("Snap\Snap", "RBOptionKeepKey", iTName, False, False)
                                    Else
                                        ShowComm("Snap\Snap", "RBOptionKeep", iTName, False, False)
                                    End If
                                End If
                            Else

                                If .WildCat = True Then
                                    If .Play.Player = fGetWildcatRB() Then

                                        Select Case .Play.PlayNumber

                                            Case 1, 2
                                                If .Formation(.Poss, 1) > 0 Then
                                                    ShowComm("Snap\Snap_Wildcat", "QBRB", "", False, False)
                                                Else
                                                    ShowComm("Snap\Snap_Wildcat", "QB", "", False, False)
                                                End If
                                            Case 3
                                                ShowComm("Snap\Snap_Wildcat", "QBDraw", "", False, False)
                                        End Select

                                    Else

                                        Select Case .Play.PlayNumber

                                            Case 1
                                                ShowComm("Snap\Snap_Wildcat", "Run", "", False, False)
                                            Case 2
                                                ShowComm("Snap\Snap_Wildcat", "Run", "", False, False)
                                            Case 3
                                                ShowComm("Snap\Snap_Wildcat", "Draw", "", False, False)

                                        End Select

                                    End If
                                Else

                                    ' A single-wing team whose carrier has RB.Pos 2 gets the SW
                                    ' suffix on Run commentary when fRand(2, 0) returns 1.
                                    Dim [iS] As String = ""
                                    If glTeamDB(.Teams(.Poss).ID).SingleWing = True Then
                                        If .Players(.Poss).Players(iQBLineNo).RB.Pos = 2 Then
                                            If fRand(2, 0) = 1 Then [iS] = "SW"
                                        End If
                                    End If

                                    Select Case .Play.PlayNumber
                                        Case 1
                                            ShowComm("Snap\Snap", "Run" & [iS], "", False, False)
                                        Case 2
                                            ShowComm("Snap\Snap", "Run" & [iS], "", False, False)
                                        Case 3
                                            ShowComm("Snap\Snap", "Draw", "", False, False)

                                    End Select
                                End If
                            End If
                        End If
                    End If

                    'get line

                    If .Play.ThisPlay = 11 Then
                        ' Row pick: each row starts with a three-character threshold, and the
                        ' first row whose threshold is at least the roll becomes the line. Cells
                        ' are three characters wide from position 4, so rating r starts at 4 +
                        ' (r-1)*3; rating 10 starts at position 31. iNoteOrig reads the unadjusted
                        ' line at iOrigRat.
                        For k = 1 To 20
                            If iResult <= Val(Left(glTables.SY(k), 3)) Then
                                iLine = k
                                Exit For
                            End If
                        Next
                        iNoteOrig = Mid(glTables.SY(iLine), 4 + ((Math.Round(iOrigRat, 0) - 1) * 3), 3)
                    Else
                        For k = 1 To 20
                            If iResult <= Val(Left(glTables.Rush(k), 3)) Then
                                iLine = k
                                Exit For
                            End If
                        Next
                        iNoteOrig = Mid(glTables.Rush(iLine), 4 + ((Math.Round(iOrigRat, 0) - 1) * 3), 3)
                    End If

                    ' GetOriginalResult fills .Play.originalResult from the unadjusted line, the
                    ' OB die and the original cell. It runs before any defensive, formation or
                    ' fatigue shift is applied.
                    GetOriginalResult(iLine, iResult, iOBNo, iNoteOrig, iBlitz, iLGR, iLG, iTD)

                    If .Play.originalResult > 9 Then
                        .Play.originalResult = .Play.originalResult
                    End If

                    ' iAdj is a line shift, and the final line is iLine - iAdj. A negative value
                    ' pushes to a higher line number and is shown as '+n (Def)'; a positive value
                    ' pulls the line lower. RunTheBall passes the play number as the row argument.
                    iAdj = fGetDefEffect(.Play.PlayNumber, .Defense.DDefense, False)

                    iComm = "Defensive Adjustment = " & Format(iAdj, "") & " "

                    ' Defensive looks raise the rating column: +5 for 2TE, +10 for AGG and +5 for
                    ' 2DB. Each one is appended to the rating text.
                    If .Defense.D2TE = True Then
                        glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +5 (2TE)"
                        sShow = True
                        iX = iX + 5
                    End If

                    If .Defense.AGG = True Then
                        glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +10 (AGG)"
                        sShow = True
                        iX = iX + 10
                    End If

                    If .Defense.D2DB = True Then
                        glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +5 (2DB)"
                        sShow = True
                        iX = iX + 5
                    End If

                    If .Formation(.Poss, 2) <> 2 Then sSolid = False

                    ' Three-back formations lose 5 unless the team is Navy or in Wildcat. A Y50
                    ' team with formation slot 2 at 2 is also spared.
                    If .Formation(.Poss, 1) = 3 And .Teams(.Poss).Navy = False And .WildCat = False Then
                        If .Formation(.Poss, 2) <> 2 Or .Teams(.Poss).Y50 = False Then
                            glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -5 (3RB)"
                            sShow = True
                            iX = iX - 5
                        End If
                    End If

                    ' Handoffs only: a fatigued carrier loses 5 and sets iFatAdj to 2. Otherwise
                    ' each RedPlays point costs 1, up to 5.
                    If sQBR = False Then
                        If fIsFatigued(.Poss, .Play.Player) Then

                            glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -5 (FAT)"
                            iFatAdj = 2
                            sShow = True
                            iX = iX - 5

                        Else

                            iRedPlays = .Players(.Poss).Players(iQBLineNo).RedPlays
                            If iRedPlays > 5 Then iRedPlays = 5
                            If iRedPlays > 0 Then
                                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " " & "-" & Format(iRedPlays, "") & " (FAT)"
                                sShow = True
                                iX = iX - iRedPlays
                            End If

                        End If
                    End If

                    glGlobal.DiceLines(2) = "Line: " & Format(iLine, "")

                    Select Case .Defense.DDefense

                        Case 2, 9, 10, 12, 13, 14

                            If iLine = 1 And iAdj <> 0 And iResult < 5 Then
                                If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " No Def (LG). "
                                iAdj = 0
                            End If

                        Case Else

                            If iLine = 1 And iAdj <> 0 And iResult < 4 Then
                                If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " No Def (LG). "
                                iAdj = 0
                            End If

                    End Select

                    If iLine = 3 Or iLine = 4 Or iLine = 5 Then
                        If iAdj < 0 Then
                            Select Case .Defense.DDefense
                                Case 2, 12, 13, 14
                                    RollDiceH()
                                    iTDNeed = fGetDN10()
                                    glGlobal.RollDiceTitle = "Dn10? (" & Format(iTDNeed, "") & ")"
                                    ShowDice(glGlobal.RollDiceTitle, True)
                                    If .DiceH <= iTDNeed Then
                                        iAdj = -10
                                        If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " DOWN 10-RunD v Run, Lines 3-5. "
                                    End If
                            End Select
                        End If
                    End If

                    If iAdj < 0 Then
                        glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format(-Math.Round(iAdj, 1), "") & " (Def)"
                        sShowLine = True
                    Else
                        If iAdj > 0 Then
                            glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -" & Format(Math.Round(iAdj, 1), "") & " (Def)"
                            sShowLine = True
                        End If
                    End If

                    'OB Rusher

                    If .Play.ChooseOBR = True Then
                        ' ChooseOBR moves the line one higher and 3TE moves it two lower, both
                        ' through iAdj.
                        iAdj = iAdj - 1
                        glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +1 (OB)"
                        sShowLine = True
                    End If

                    'Check 3TE

                    If .TE3(.Poss) = True Then
                        iAdj = iAdj + 2
                        glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -2 (3TE)"
                        sShowLine = True
                    End If

                    'Check 3WR/No FT

                    If sQBR = True Then
                        ' sAvFB marks carriers whose run can be penalised for missing blocking
                        ' backs: any QB run, or a handoff to a back with RB.Pos above 2.
                        sAvFB = True
                    Else
                        If .Players(.Poss).Players(iQBLineNo).RB.Pos > 2 Then
                            sAvFB = True
                        End If
                    End If

                    ' With both season options BB and FBNeeded on, either blocking back counts as
                    ' both. One present back then avoids both missing-back penalties and can
                    ' trigger either bonus roll.
                    If glSeasonOpt.BB = True And glSeasonOpt.FBNeeded = True Then
                        If bFB = True Then oFB = True
                        If oFB = True Then bFB = True
                    End If

                    Dim b9 As Boolean = glTeamDB(.Teams(.Poss).ID).Draft
                    If sAvFB = True Then
                        ' Single-RB teams with neither a BB nor an FB in the game lose 2 when
                        ' formation slot 1 is not 1. For other teams, each missing-back penalty
                        ' needs formation slot 1 other than 3. It is also skipped for the
                        ' combination slot 2 = 2, slot 3 = 1 on a non-Y50 team.
                        If glTeamDB(.Teams(.Poss).ID).SingleRB = True And (.Teams(.Poss).BBInGame = False And .Teams(.Poss).FBInGame = False) Then
                            If .Formation(.Poss, 1) <> 1 Then
                                iX = iX - 2
                                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -2 (SngRBTeam)"
                                sShow = True
                                sSolid = False
                            End If
                        Else
                            If glTeamDB(.Teams(.Poss).ID).SingleWing = True Then
                                If .Formation(.Poss, 1) = 3 Then
                                    ' b9 holds the team's Draft flag. In the single-wing paths it
                                    ' makes an absent BB or FB count even when that back is not
                                    ' marked as in the game.
                                    If bFB = False And (b9 = True Or .Teams(.Poss).BBInGame = True) Then
                                        If (.Formation(.Poss, 2) <> 2 Or .Formation(.Poss, 3) <> 1 Or .Teams(.Poss).Y50 = True) And .Formation(.Poss, 1) <> 3 Then
                                            iX = iX - 2
                                            glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -2 (xBB)"
                                            sShow = True
                                            sSolid = False
                                        End If
                                    End If
                                    If oFB = False And (b9 = True Or .Teams(.Poss).FBInGame = True) Then
                                        If (.Formation(.Poss, 2) <> 2 Or .Formation(.Poss, 3) <> 1 Or .Teams(.Poss).Y50 = True) And .Formation(.Poss, 1) <> 3 Then
                                            iX = iX - 2
                                            glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -2 (xFB)"
                                            sShow = True
                                            sSolid = False
                                        End If
                                    End If
                                Else
                                    If .Formation(.Poss, 1) > 1 Then
                                        If bFB = False And (.Teams(.Poss).BBInGame = True Or b9 = True) And (oFB = False And (b9 = True Or .Teams(.Poss).FBInGame = True)) Then
                                            If (.Formation(.Poss, 2) <> 2 Or .Formation(.Poss, 3) <> 1 Or .Teams(.Poss).Y50 = True) And .Formation(.Poss, 1) <> 3 Then
                                                iX = iX - 2
                                                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -2 (xBB/FB)"
                                                sShow = True
                                                sSolid = False
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' Other teams lose 2 for an absent BB and 2 more for an absent FB,
                                ' but only for backs the team has in the game and only in
                                ' formations with slot 1 above 1.
                                If .Formation(.Poss, 1) > 1 Then
                                    If bFB = False And .Teams(.Poss).BBInGame = True Then
                                        If (.Formation(.Poss, 2) <> 2 Or .Formation(.Poss, 3) <> 1 Or .Teams(.Poss).Y50 = True) And .Formation(.Poss, 1) <> 3 Then
                                            iX = iX - 2
                                            glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -2 (xBB)"
                                            sShow = True
                                            sSolid = False
                                        End If
                                    End If
                                End If
                                If .Formation(.Poss, 1) > 1 Then
                                    If oFB = False And .Teams(.Poss).FBInGame = True Then
                                        If (.Formation(.Poss, 2) <> 2 Or .Formation(.Poss, 3) <> 1 Or .Teams(.Poss).Y50 = True) And .Formation(.Poss, 1) <> 3 Then
                                            iX = iX - 2
                                            glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -2 (xFB)"
                                            sShow = True
                                            sSolid = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Non-Y50 teams with formation slot 2 at 0 lose 3, unless the team is Navy or
                    ' ZeroTE.
                    If .Teams(.Poss).Y50 = False Then
                        If .Formation(.Poss, 2) = 0 And .Teams(.Poss).Navy = False And .Teams(.Poss).ZeroTE = False Then
                            iX = iX - 3
                            sShow = True
                            glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -3 (0TE)"
                        End If
                    End If

                    iX = fRoundMe0(iX)

                    ' Ratings above 38 are capped at 38, and the line moves one lower. iOver39
                    ' keeps the uncapped value for the long-gain rules below.
                    If iX > 38 Then
                        iOver39 = CInt(iX)
                        iX = 38
                        glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -1 (39+)"
                        sShowLine = True
                        iComm = iComm & "UP1 Run 28-32"
                        iAdj = iAdj + 1
                    End If

                    If iX > 38 Then
                        iOver39 = CInt(iX)
                        iX = 38
                    End If

                    ' A ShadowQB defense against a QB run moves the line three higher.
                    If sQBR = True Then
                        If .Defense.ShadowQB = True Then
                            glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +3 (ShdQB)"
                            iAdj = iAdj - 3
                        End If
                    End If

                    If iX < 1 Then iX = 1

                    iFTGNo = iLine - iAdj

                    If iFTGNo < 1 Then iFTGNo = 1
                    If iFTGNo = 1 And iLine > 1 Then
                        If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " Limited to Line 2. "
                        iFTGNo = 2
                    End If
                    If iOver39 > 42 And iOver39 < 48 Then
                        If iResult = 6 Then
                            If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " LG on 6 (43-47) Line=1. "
                            iFTGNo = 1
                            iResult = fRand(5, 1)
                        End If
                    End If
                    If iOver39 > 47 Then
                        If iResult = 6 Or iResult = 7 Then
                            If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " LG on 6/7 (48+) Line=1. "
                            iFTGNo = 1
                            iResult = fRand(5, 1)
                        End If
                    End If

                    If iFTGNo = 1 Then
                        If .Defense.DDefense = 11 Then
                            If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " Limited to Line 2. "
                            iFTGNo = 2
                        End If
                    End If

                    ' glTables.SY is read up to row 21 at most. glTables.Rush lines above 20 go to
                    ' the loss branch below instead.
                    If .Play.ThisPlay = 11 Then
                        If iFTGNo > 21 Then iFTGNo = 21

                        iNote = Mid(glTables.SY(iFTGNo), 4 + ((iX - 1) * 3), 3)

                    Else

                        iNote = Mid(glTables.Rush(iFTGNo), 4 + ((iX - 1) * 3), 3)

                    End If

                    If sShowLine = True Then glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " =" & Format(iFTGNo, "")
                    If sShow = True Then glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " =" & Format(Math.Round(iX, 1), "")

                    ' .Table is 7 for glTables.Rush and 8 for glTables.SY. TableRes records the
                    ' final line, the final rating and whether PlayNumber was 1.
                    .Table = 7
                    If .Play.ThisPlay = 11 Then .Table = 8

                    .TableRes.FinalLine = iFTGNo
                    .TableRes.FinalRating = CInt(iX)

                    If .Play.PlayNumber = 1 Then
                        .TableRes.RunType = 1
                    Else
                        .TableRes.RunType = 2
                    End If

                    ' sKeptStar lets an original 0**, 1** or 2** cell survive in two cases: the
                    ' final shift was exactly 2 with RatA 1, or KeepStar passed. It keeps the play
                    ' out of the loss branch and leads to the kept-star yardage below.
                    If iNoteOrig = "2**" And iAdj = 2 And iBlitz = 1 Then
                        sKeptStar = True
                    End If

                    If iNoteOrig = "1**" And iAdj = 2 And iBlitz = 1 Then
                        sKeptStar = True
                    End If

                    If iNoteOrig = "0**" And iAdj = 2 And iBlitz = 1 Then
                        sKeptStar = True
                    End If

                    If iNoteOrig = "2**" And sKeepStar = True Then
                        sKeptStar = True
                    End If

                    If iNoteOrig = "1**" And sKeepStar = True Then
                        sKeptStar = True
                    End If

                    If iNoteOrig = "0**" And sKeepStar = True Then
                        sKeptStar = True
                    End If

                    ' Lines past 20 on glTables.Rush are losses. PlayNumber 1 gives -4 plus
                    ' Dice(3), no better than -2: Dice(3) 0 gives -4, 1 gives -3, and 2 or more
                    ' gives -2. Other runs give -8 plus Dice(3), no better than -4.
                    If iFTGNo > 20 And .Play.ThisPlay <> 11 And sKeptStar = False Then

                        .TableRes.FinalLine = 21

                        If .Play.PlayNumber = 1 Then
                            .Play.ReturnYds = -4 + iPenYards
                            If .Play.ReturnYds > -2 Then .Play.ReturnYds = -2
                        Else
                            .Play.ReturnYds = -8 + iPenYards
                            If .Play.ReturnYds > -4 Then .Play.ReturnYds = -4
                        End If

                    Else
                        'Is it LG?

                        If iNote = "999" Then
                            ' Cell 999 is a long gain. Blocker bonuses are cancelled, and the
                            ' yardage comes from the long-gain rows.
                            bFB = False
                            oFB = False
                            ' Without LGRD, rows 21 to 25 are used, at row 20 + roll; a roll of 2
                            ' may first become 1 through fLGR2To1. The fgetLGRAdj shift, plus one
                            ' for defenses 2, 9, 10, 13 and 14, is subtracted from the row, with a
                            ' floor of 21.
                            If iLG = 0 Then
                                .TableRes.OrigRat_Return = iLGR
                                .TableRes.LG = True
                                If iResult = 2 Then
                                    If fLGR2To1(iMakeRB, iLGR) Then
                                        If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " LG DR=2 Changed to 1. "
                                        iResult = 1
                                    End If
                                End If
                                iLine = 20 + iResult
                                iAdj = fgetLGRAdj()
                                Select Case iAdj
                                    Case Is < 0
                                        glGlobal.DiceLines(3) = "DN" & Format(-iAdj, "") & " (LG Adjustment)"
                                    Case 0
                                        glGlobal.DiceLines(3) = "NC (LG Adjustment)"
                                    Case Else
                                        glGlobal.DiceLines(3) = "UP" & Format(iAdj, "") & " (LG Adjustment)"
                                End Select
                                Select Case .Defense.DDefense
                                    Case 2, 9, 10, 13, 14
                                        glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & ", UP1 (FS Vacant)"
                                        iAdj = iAdj + 1
                                End Select
                                iComm = iComm & "Long Gain Adjustment= " & Format(iAdj, "") & " "
                                iLine = iLine - iAdj
                                If iLine < 21 Then iLine = 21
                                ' Past row 25 the row wraps by 24 and is read at the rating
                                ' column; otherwise the cell is read at 1 + LGR*3. Example: roll 4
                                ' with shift -3 gives row 27, which wraps to row 3. With LGR 4, an
                                ' unwrapped row is read from position 13.
                                If iLine > 25 Then
                                    iLine = iLine - 24
                                    iNote = Mid(glTables.Rush(iLine), 4 + ((iX - 1) * 3), 3)
                                Else
                                    iNote = Mid(glTables.Rush(iLine), 1 + (iLGR * 3), 3)
                                End If
                                .TableRes.FinalLine_Return = iLine
                            Else
                                ' With LGRD, rows 26 to 30 are used, at row 25 + roll, with a
                                ' floor of 26. Past row 30 the row wraps by 29 to the rating
                                ' column; otherwise the cell starts at 1 + (LGR-2)*3.
                                .TableRes.OrigRat_Return = iLGR
                                .TableRes.LG = True
                                .TableRes.LGD = True
                                iLine = 25 + iResult
                                iAdj = fgetLGRAdj()
                                Select Case iAdj
                                    Case Is < 0
                                        glGlobal.DiceLines(3) = "DN" & Format(-iAdj, "") & " (LG Adjustment)"
                                    Case 0
                                        glGlobal.DiceLines(3) = "NC (LG Adjustment)"
                                    Case Else
                                        glGlobal.DiceLines(3) = "UP" & Format(iAdj, "") & " (LG Adjustment)"
                                End Select
                                Select Case .Defense.DDefense
                                    Case 2, 9, 10, 13, 14
                                        glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & ", UP1 (FS Vacant)"
                                        iAdj = iAdj + 1
                                End Select
                                iComm = iComm & "Long Gain Adjustment= " & Format(iAdj, "") & " "
                                iLine = iLine - iAdj
                                If iLine < 26 Then iLine = 26
                                If iLine > 30 Then
                                    iLine = iLine - 29
                                    iNote = Mid(glTables.Rush(iLine), 4 + ((iX - 1) * 3), 3)
                                Else
                                    iNote = Mid(glTables.Rush(iLine), 1 + ((iLGR - 2) * 3), 3)
                                End If
                                .TableRes.FinalLine_Return = iLine
                            End If
                        End If

                        ' Starred cells 0**, 1** and 2** give 4, 5 or 6 plus Dice(3) in two cases:
                        ' when kept, or when RatA is 1 and the shift is not negative. Otherwise
                        ' 1** gives 1 yard and 2** gives 2, while 0** leaves ReturnYds at the 0
                        ' set before the roll. Kept cases also set TableRes.FinalLine to iLine.
                        If iNoteOrig = "0**" And iAdj = 2 And iBlitz = 1 Then
                            .Play.ReturnYds = 4 + iPenYards
                            bFB = False
                            oFB = False
                            If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 0**. Kept (UP2)"
                            .TableRes.FinalLine = iLine
                        Else
                            If iNoteOrig = "0**" And sKeepStar = True Then
                                .Play.ReturnYds = 4 + iPenYards
                                bFB = False
                                oFB = False
                                If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 0**. Kept (" & Format(iQBInjNo, "") & "%)"
                                .TableRes.FinalLine = iLine
                            Else
                                If iNote = "0**" Then
                                    If iBlitz = 1 And iAdj >= 0 Then
                                        .Play.ReturnYds = 4 + iPenYards
                                        bFB = False
                                        oFB = False
                                    End If
                                    If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 0**. "
                                Else
                                    If iNoteOrig = "1**" And iAdj = 2 And iBlitz = 1 Then
                                        .Play.ReturnYds = 5 + iPenYards
                                        bFB = False
                                        oFB = False
                                        If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                        .TableRes.FinalLine = iLine
                                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 1**. Kept (UP2)"
                                    Else
                                        If iNoteOrig = "1**" And sKeepStar = True Then
                                            .Play.ReturnYds = 5 + iPenYards
                                            bFB = False
                                            oFB = False
                                            If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                            .TableRes.FinalLine = iLine
                                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 1**. Kept (" & Format(iQBInjNo, "") & "%)"
                                        Else
                                            If iNote = "1**" Then
                                                .Play.ReturnYds = 1
                                                If iBlitz = 1 And iAdj >= 0 Then
                                                    .Play.ReturnYds = 5 + iPenYards
                                                    bFB = False
                                                    oFB = False
                                                End If
                                                If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 1**. "
                                            Else
                                                If iNoteOrig = "2**" And iAdj = 2 And iBlitz = 1 Then
                                                    .Play.ReturnYds = 6 + iPenYards
                                                    bFB = False
                                                    oFB = False
                                                    If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                                    .TableRes.FinalLine = iLine
                                                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 2**. Kept (UP2)"
                                                Else
                                                    If iNoteOrig = "2**" And sKeepStar = True Then
                                                        .Play.ReturnYds = 6 + iPenYards
                                                        bFB = False
                                                        oFB = False
                                                        If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                                        .TableRes.FinalLine = iLine
                                                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 2**. Kept (" & Format(iQBInjNo, "") & "%)"
                                                    Else
                                                        If iNote = "2**" Then
                                                            .Play.ReturnYds = 2
                                                            If iBlitz = 1 And iAdj >= 0 Then
                                                                .Play.ReturnYds = 6 + iPenYards
                                                                bFB = False
                                                                oFB = False
                                                            End If
                                                            If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 2**. "
                                                        Else
                                                            ' Trailing * means one digit plus Dice(3); trailing
                                                            ' + means two digits plus Dice(3). Trailing $ means
                                                            ' two digits plus Dice(3) less half of it rounded
                                                            ' down, so Dice(3) 5 adds 3. Leading - is a loss of
                                                            ' the last two digits, and leading 0 is the whole
                                                            ' value. Anything else is two digits plus the OB die
                                                            ' times the last digit, so 124 with OB 3 gives 12 +
                                                            ' 12 = 24.
                                                            If Right(iNote, 1) = "*" Then
                                                                .Play.ReturnYds = Val(Left(iNote, 1))
                                                                .Play.ReturnYds = .Play.ReturnYds + iPenYards
                                                                bFB = False
                                                                oFB = False
                                                            Else
                                                                If Right(iNote, 1) = "+" Then
                                                                    .Play.ReturnYds = Val(Left(iNote, 2))
                                                                    .Play.ReturnYds = .Play.ReturnYds + iPenYards
                                                                    bFB = False
                                                                    oFB = False
                                                                Else
                                                                    If Right(iNote, 1) = "$" Then
                                                                        .Play.ReturnYds = Val(Left(iNote, 2))
                                                                        .Play.ReturnYds = .Play.ReturnYds + iPenYards - Int(iPenYards / 2)
                                                                        bFB = False
                                                                        oFB = False
                                                                    Else
                                                                        If Left(iNote, 1) = "-" Then
                                                                            .Play.ReturnYds = -Val(Right(iNote, 2))
                                                                        Else
                                                                            If Left(iNote, 1) = "0" Then
                                                                                .Play.ReturnYds = Val(iNote)
                                                                            Else
                                                                                .Play.ReturnYds = Val(Left(iNote, 2)) + (iOBNo * Val(Right(iNote, 1)))
                                                                                If Val(Right(iNote, 1)) = 2 Then
                                                                                    .Play.ReturnYds = .Play.ReturnYds
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        End If

                    End If

                    If .Play.ThisPlay = 11 Then
                        sNotFB = sNotFB
                    End If

                    If glTeamDB(.Teams(.Poss).ID).SingleWing = True Then
                        If .Formation(.Poss, 1) = 3 Then
                            ' Single-wing three-back formations make one combined roll, which
                            ' needs a BB and an FB both present and in the game and a BB that is
                            ' not the carrier (or a QB run).
                            If bFB = True And .Teams(.Poss).BBInGame = True And .Play.BBPlayer <> 0 Then
                                If .Play.BBPlayer <> .Play.Player Or sQBR = True Then
                                    If oFB = True And .Teams(.Poss).FBInGame = True Then
                                        IRN("SW BBEF")
                                        If fRand(glOptions.BB, 1) = 1 Then
                                            .Play.ReturnYds = .Play.ReturnYds + 3 + Int(iPenYards / 2)
                                            .Play.BBEffect = True
                                            If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " BB/FB Effective (+" & Format(3 + Int(iPenYards / 2), "") & " yds). "
                                        End If
                                    End If
                                End If
                            End If
                        Else

                            ' Each blocker bonus adds 3 plus half of Dice(3) rounded down on a
                            ' fRand result of 1; Dice(3) 7 adds 6. The BB roll needs bFB, the BB
                            ' in the game, a BB who is not the carrier (or a QB run) and formation
                            ' slot 1 above 1.
                            If bFB = True And .Teams(.Poss).BBInGame = True And .Play.BBPlayer <> 0 Then
                                If (.Play.BBPlayer <> .Play.Player Or sQBR = True) And .Formation(.Poss, 1) > 1 Then
                                    IRN("BBEF-Again")
                                    If fRand(glOptions.BB, 1) = 1 Then
                                        .Play.ReturnYds = .Play.ReturnYds + 3 + Int(iPenYards / 2)
                                        .Play.BBEffect = True
                                        If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " BB Effective (+" & Format(3 + Int(iPenYards / 2), "") & " yds). "
                                    End If
                                End If
                            End If
                            ' The FB roll runs only when no BB bonus landed. It needs another
                            ' picked Pos 2 back from fIsAnotherFB and a BlockingLevel under 3. Its
                            ' range is glOptions.BB times BlockingLevel, so level 2 halves the
                            ' odds of level 1.
                            If oFB = True And .Teams(.Poss).FBInGame = True And .Play.BBEffect = False Then
                                If fIsAnotherFB(sQBR) = True And .Formation(.Poss, 1) > 1 And .Teams(.Poss).BlockingLevel < 3 Then
                                    If fRand(glOptions.BB * .Teams(.Poss).BlockingLevel, 1) = 1 Then
                                        .Play.ReturnYds = .Play.ReturnYds + 3 + Int(iPenYards / 2)
                                        .Play.FBEffect = True
                                        If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " FB Effective (+" & Format(3 + Int(iPenYards / 2), "") & " yds). "
                                    End If
                                End If
                            End If
                        End If
                    Else
                        'Effective BB

                        If bFB = True And .Teams(.Poss).BBInGame = True And .Play.BBPlayer <> 0 Then
                            If (.Play.BBPlayer <> .Play.Player Or sQBR = True) And .Formation(.Poss, 1) > 1 Then

                                IRN("BB Effective1")
                                If fRand(glOptions.BB, 1) = 1 Then
                                    .Play.ReturnYds = .Play.ReturnYds + 3 + Int(iPenYards / 2)
                                    .Play.BBEffect = True
                                    If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " BB Effective (+" & Format(3 + Int(iPenYards / 2), "") & " yds). "
                                End If
                            End If
                        End If

                        If oFB = True And .Teams(.Poss).FBInGame = True And .Play.BBEffect = False Then
                            If fIsAnotherFB(sQBR) = True And .Formation(.Poss, 1) > 1 And .Teams(.Poss).BlockingLevel < 3 Then
                                IRN("BB Effective2")
                                If fRand(glOptions.BB * .Teams(.Poss).BlockingLevel, 1) = 1 Then
                                    .Play.ReturnYds = .Play.ReturnYds + 3 + Int(iPenYards / 2)
                                    .Play.FBEffect = True
                                    If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " FB Effective (+" & Format(3 + Int(iPenYards / 2), "") & " yds). "
                                End If
                            End If
                        End If
                    End If

                    ' Non-Y50 teams get a tight-end bonus roll when fGetTEBlocking returns a
                    ' factor above 0. The range is glOptions.BB times that factor, with the same
                    ' yardage as the back bonuses.
                    If .Teams(.Poss).Y50 = False Then

                        Dim iTEBlock As Integer

                        iTEBlock = fGetTEBlocking()

                        If iTEBlock > 0 Then

                            If fRand(glOptions.BB * iTEBlock, 1) = 1 Then
                                .Play.ReturnYds = .Play.ReturnYds + 3 + Int(iPenYards / 2)
                                .Play.TEEffect = True
                                If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " TE Effective (+" & Format(3 + Int(iPenYards / 2), "") & " yds). "
                            End If
                        End If
                    End If

                    If .Play.ReturnYds + .YardLine > 100 Then
                        .Play.ReturnYds = 100 - .YardLine
                    End If

                    If .Play.ReturnYds + .YardLine < 1 Then
                        IRN("Run Safety Adj")
                        If fRand(100, 1) <= 50 Then
                            .Play.ReturnYds = 0 - .YardLine + 1
                        Else
                            .Play.ReturnYds = 0 - .YardLine
                        End If
                    End If


                    ' A key applies only when sNotFB is clear and the run key matches the actual
                    ' carrier, which is the QB on QB runs.
                    If sNotFB = False Then
                        If sQBR = False Then

                            If .Defense.RunKey = .Play.Player Then
                                If sNotFB = False Then
                                    iComm = iComm & " KEYED "
                                    If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " Keyed. "
                                    sKeyed = True
                                End If
                            End If
                        End If
                        If sQBR = True And .Defense.RunKey = .QB(.Poss) Then
                            If sNotFB = False Then
                                iComm = iComm & " KEYED "
                                If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " Keyed. "
                                sKeyed = True
                            End If
                        End If
                    End If

                    If sKeyed = True Then

                        If sQBR = True Then
                            iAdjust = fAdjWH(.QB(.Poss), .Poss, True)
                        Else
                            If .Play.ThisPlay = 11 Then
                                iAdjust = fAdjWHSY(.Play.Player, .Poss, sQBR)
                            Else
                                iAdjust = fAdjWH(.Play.Player, .Poss, sQBR)
                            End If
                        End If

                        ' The stuff range runs from 9 - iAdjust to 9. iAdjust comes from fAdjWH,
                        ' or from fAdjWHSY on ThisPlay 11 handoffs. Example: iAdjust 2 gives 7 to
                        ' 9, and the note lists '7, 8, 9. '; iAdjust 0 leaves only 9.
                        iMaxStuffNo = 9
                        iMinStuffNo = 10 - iAdjust
                        iMinStuffNo = iMinStuffNo - 1

                        If .Play.ThisPlay = 11 Then
                            If sSolid = True Then
                            End If
                        End If

                        For iStuffY As Integer = iMinStuffNo To iMaxStuffNo
                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & Format(iStuffY, "")
                            If iStuffY <> iMaxStuffNo Then
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & ", "
                            Else
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & ". "
                            End If
                        Next

                        If .Play.RKDice Mod 10 <= iMaxStuffNo And .Play.RKDice Mod 10 >= iMinStuffNo And .Play.ReturnYds > 0 Then
                            Select Case iPenYards
                                Case 1, 2, 3, 4
                                    .Play.ReturnYds = 0
                                Case 5, 6, 7
                                    .Play.ReturnYds = -1
                                Case 8, 9
                                    .Play.ReturnYds = -2
                                Case 0
                                    .Play.ReturnYds = -3
                            End Select
                            If .YardLine + .Play.ReturnYds < 1 Then .Play.ReturnYds = 1 - .YardLine
                            .Play.Stuff = True
                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " STUFF. "
                            .Play.ChooseOBR = False
                            sOScrim = False
                        End If
                    End If

                    ' Slip: any gain slips on a WeatherR-in-1000 draw. The new gain is fRand(half
                    ' the gain + 3, 1) - 3, a 0 becomes -1, and a value above 20 is redrawn as 17
                    ' + fRand(3, 1); a 10-yard gain draws fRand(8, 1) - 3. Weather_RushSlip stores
                    ' the yards lost and blocks the out-of-bounds and fumble checks.
                    If .WeatherR(.Poss) > 0 And .Play.ReturnYds > 0 Then
                        IRN("Slip")
                        If fRand(1000, 1) <= .WeatherR(.Poss) Then
                            iSlip = Int(.Play.ReturnYds / 2)
                            IRN("Slip1")
                            iSlip = fRand(iSlip + 3, 1) - 3
                            If iSlip = 0 Then iSlip = -1
                            If iSlip > 20 Then
                                IRN("Slip2")
                                iSlip = 17 + fRand(3, 1)
                            End If
                            .Play.Weather_RushSlip = .Play.ReturnYds - iSlip
                            .Play.ReturnYds = iSlip
                            If glGlobal.DiceLines(4) = "" Then
                                glGlobal.DiceLines(4) = "SLIP (-" & Format(.Play.Weather_RushSlip, "") & "). "
                            Else
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & ", SLIP (-" & Format(.Play.Weather_RushSlip, "") & "). "
                            End If
                        End If
                    End If

                    If .Play.Weather_RushSlip > 0 Then sOScrim = False

                    ' On PlayNumber 1, results 2 and 4 go out of bounds only on gains of 10 or
                    ' more.
                    If iResult = 2 Or iResult = 4 Then
                        If .Play.PlayNumber = 1 Then
                            If .Play.ReturnYds < 10 Then
                                sOScrim = False
                            End If
                        End If
                    End If

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

                    .YardLine = .YardLine + .Play.ReturnYds

                    If .YardLine >= 100 Then
                        .Play.Weather_RushSlip = 0
                        If .Play.NeedXP = True Then
                            .Play.Good = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PT2Player = .Players(.Poss).Players(iQBLineNo).UID
                        Else
                            .Play.TD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                            .Play.RushTD = True
                            If .Play.FlagDown = False Then CheckExcessive()
                        End If
                    Else
                        If .YardLine < 1 Then
                            .Play.SAF = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                        Else
                            .Play.OB = sOScrim
                            .Play.PlayOB = sOScrim
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = sOScrim
                        End If
                    End If

                    ' GetTackle receives True only for a QB run against ShadowQB.
                    GetTackle(sQBR And (.Defense.ShadowQB = True))

                    If glUserOpt.DRComm = True Then
                        ShowDiceComm("Run", False)
                    End If

                    ' An armed fumble check reaches FumbleIt only on an in-bounds, non-scoring,
                    ' non-XP play without a slip. QB runs (play code 17) pass False for the flag
                    ' that handoffs pass True.
                    If .Play.Weather_RushSlip = 0 And (.Play.TD = False And .Play.SAF = False And .Play.NeedXP = False And .Play.OB = False And sFumbleChk = True) Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play <> 17 Then
                            FumbleIt(False, False, False, False, False, True, False)
                        Else
                            FumbleIt(False, False, False, False, False, False, False)
                        End If
                    End If

                    ' With no fumble recorded and the same conditions met, a 1-in-DummyFumbleNo
                    ' draw gives a dummy fumble. Every other path gets normal run commentary.
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = False Then

                        If .Play.TD = False And .Play.SAF = False And .Play.NeedXP = False And .Play.OB = False And sFumbleChk = True Then
                            IRN("DummyFumble-Run")
                            If fRand(glOptions.DummyFumbleNo, 1) = 1 Then
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player
                                DummyFumbleNo()
                            Else
                                CommRun(False, False, False)
                            End If
                        Else
                            CommRun(False, False, False)
                        End If
                    End If

                    .Play.PlayType = 1

                    ' QB runs become PlayType 10. A drawn keep injury calls QBInjury. Otherwise,
                    ' on an unflagged play with fTOInj True, come the must-injure check, then a
                    ' 1-in-(NotInjured/6) injury scare in commentary, then CheckMustAll(0, ...).
                    If sQBR = True Then

                        .Play.PlayType = 10

                        If sQBKeepInjury = True Then
                            QBInjury(False, False)
                        Else
                            If .Play.FlagDown = False And fTOInj() = True Then
                                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                                    If .Play.VeryOriginalQB > 0 And .Play.QBInj = 0 Then
                                        If .Players(.OldPoss).Players(.QB(.OldPoss)).MustBeInjured > 0 Then
                                            CheckMust(.OldPoss, 1)
                                        End If
                                    End If
                                End If
                                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 And .Players(.OldPoss).Players(.QB(.OldPoss)).InjNew_Inj = False Then
                                    IRN("Run QBInj")
                                    If fRand(glOptions.NotInjured / 6, 1) = 1 Then
                                        ShowComm("Injury\Injury", "QBInjury", "", False, False)
                                        ShowComm("Injury\Injury", "QBOK", "", False, False)
                                    End If
                                End If
                                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                                    CheckMustAll(0, .Play.Player)
                                End If
                            End If
                        End If

                    End If

                    If .Play.FlagDown = False Then

                        If sQBR = False Then
                            ' Back injuries apply only on an unflagged, non-touchdown handoff with
                            ' fTOInj True. A must-injure check comes first, then a
                            ' 1-in-(NotInjured/iFatAdj) draw. A second draw then turns 1 in
                            ' TONotInj into a scare instead of RBInjury.
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 And .Play.TD = False And fTOInj() = True Then
                                If .Players(.OldPoss).Players(.Play.Player).MustBeInjured > 0 Then
                                    CheckMust(.Play.Player, 2)
                                End If
                                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                                    IRN("Run Inj?")
                                    If fRand(glOptions.NotInjured / iFatAdj, 1) = 1 Or glUserOpt.TestInjury Then
                                        IRN("Run Inj2?")
                                        If fRand(glOptions.TONotInj, 1) <> 1 Or glUserOpt.TestInjury = True Then
                                            RBInjury(False)
                                        Else
                                            ShowComm("UP\Injury", "NotInjRB", "", False, False)
                                        End If
                                    End If
                                End If
                                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                                    CheckMustAll(2, .Play.Player)
                                End If
                            End If
                        End If

                        ' FinishPlay is called and sGoodPlay set only on an unflagged play; a
                        ' flagged play returns without it.
                        FinishPlay(False)
                        sGoodPlay = True
                    End If

                    If (.YardLine = 0 Or .YardLine = 100) And .Play.FlagDown = False Then k = k

                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' Returns the tight-end block factor, nonzero only with formation slot 2 = 2, slot 1 = 1 and
    ''' slot 3 = 2. The picked Rec.Pos 5 receiver with the highest glPlayersDB PRR, other than the
    ''' carrier, sets it, and the first one is kept on a tie. PRR 3 gives 2, PRR 4 or 5 gives 1, and
    ''' anything else gives 0. RunTheBall multiplies glOptions.BB by the factor, so 2 doubles the
    ''' range of the bonus draw.
    ''' </summary>
    Public Function fGetTEBlocking() As Integer

        With glGame(glGlobal.RTSGame)

            fGetTEBlocking = 0

            If .Formation(.Poss, 2) = 2 And .Formation(.Poss, 1) = 1 And .Formation(.Poss, 3) = 2 Then

                Dim iField As Integer = 0
                Dim sRate As Integer = 0

                For iTEP As Integer = 1 To .Teams(.Poss).RecNos.Count - 1
                    Dim iTEPlayer As Integer = .Teams(.Poss).RecNos(iTEP)
                    With .Players(.Poss).Players(iTEPlayer)
                        If .PickedRec = True Then
                            Dim iPRR As Integer = glPlayersDB(.OffID).Rec.PRR
                            If .Rec.Pos = 5 And iTEPlayer <> glGame(glGlobal.RTSGame).Play.Player Then
                                If iPRR > sRate Then
                                    iField = iTEPlayer
                                    sRate = iPRR
                                End If
                            End If
                        End If
                    End With
                Next

                If iField > 0 Then
                    Select Case sRate
                        Case 3
                            fGetTEBlocking = 2
                        Case 4, 5
                            fGetTEBlocking = 1
                    End Select
                End If

            End If

        End With

    End Function

    ''' <summary>
    ''' Rolls .Dice and returns the long-gain row shift, also saving it in .Play.RunLGSaved. The
    ''' roll picks one of rows 31 to 34 by the same threshold rule as the main table. The column
    ''' comes from the opponent's RunDef, and the two-character cell at 4 + column*2 is read.
    ''' </summary>
    Public Function fgetLGRAdj() As Integer

        With glGame(glGlobal.RTSGame)

            Dim iRow As Integer
            Dim iLine As Integer
            Dim iColumn As Integer
            Dim iNo As Integer

            fgetLGRAdj = 0

            ' RunDef is raised 10 by AGG and lowered 4 by defense 7 before bucketing. Example:
            ' RunDef 3 falls in column 6, read from position 16; with AGG it becomes 13, which is
            ' column 8.
            iNo = fRoundMe0(.Teams(1 - .Poss).Ratings.RunDef)

            If .Defense.AGG = True Then
                iNo = iNo + 10
            End If

            If .Defense.DDefense = 7 Then
                iNo = iNo - 4
            End If

            glGlobal.RollDiceTitle = "LGAdj"
            RollDice()
            ShowDice("LGAdj", False)

            For iRow = 31 To 34
                If .Dice(1) <= Val(Left(glTables.Rush(iRow), 3)) Then
                    iLine = iRow
                    Exit For
                End If
            Next

            Select Case iNo

                Case Is <= -6
                    iColumn = 0
                Case -5, -4
                    iColumn = 1
                Case -3, -2
                    iColumn = 2
                Case -1
                    iColumn = 3
                Case 0
                    iColumn = 4
                Case 1
                    iColumn = 5
                Case 2, 3
                    iColumn = 6
                Case 4, 5
                    iColumn = 7
                Case Else
                    iColumn = 8
            End Select

            fgetLGRAdj = Val(Mid(glTables.Rush(iLine), 4 + (iColumn * 2), 2))
            .Play.RunLGSaved = fgetLGRAdj

        End With

    End Function

    ''' <summary>
    ''' Percent threshold for the DN10 check, taken from the offense's Game_OffRun as 100 - (value -
    ''' 42)*4 and held between 0 and 100. A value of 42 or less gives 100, 50 gives 68, and 67 or
    ''' more gives 0.
    ''' </summary>
    Public Function fGetDN10() As Integer

        With glGame(glGlobal.RTSGame)
            Dim iR As Integer

            iR = .Teams(.Poss).Game_OffRun

            fGetDN10 = 100 - ((iR - 42) * 4)
            If fGetDN10 > 100 Then fGetDN10 = 100
            If fGetDN10 < 0 Then fGetDN10 = 0

        End With

    End Function

    ''' <summary>
    ''' Reads a three-character line shift from glTables.Def, with the cell at 1 + (column-1)*3.
    ''' Unless sNoMap is set, the row is remapped: 1-3 stay, 4-10 shift up one, and 11 becomes row
    ''' 4. The defense number is also turned into a column through the two-digit pairs of the
    ''' embedded string, pair n at position 1 + (n-1)*2. With sNoMap, both arguments are used as
    ''' given.
    ''' </summary>
    Public Function fGetDefEffect(sLine As Integer, sDefense As Integer, sNoMap As Boolean) As Integer

        Dim iDR As String
        Dim iLine As Integer
        Dim sDef As Integer

        iLine = sLine
        sDef = sDefense

        If sNoMap = False Then
            'Functions with Rows
            Select Case sLine
                Case 1, 2, 3
                    iLine = sLine
                Case 4 To 10
                    iLine = sLine + 1
                Case 11
                    iLine = 4
            End Select

            sDef = Val(Mid("01020611071315080910160503041214", 1 + (((sDefense - 1) * 2)), 2))
        End If

        iDR = glTables.Def(iLine)
        fGetDefEffect = Val(Mid(iDR, 1 + ((sDef - 1) * 3), 3))

    End Function

    ''' <summary>
    ''' Looks up a three-character value in glTables.Blitz. The row is 1 + (iDef - 8)*2, plus 6 with
    ''' .Defense.BLT and plus 1 when bYds is nonzero; iDef 9 with both gives row 10. The column is
    ''' iOff - 2, plus 8 on a hurry, read from 1 + (column-1)*3. iOff 1 or 2 exits before the lookup
    ''' and returns the Integer default 0.
    ''' </summary>
    Public Function fGetBlitzEffect(iOff As Integer, iDef As Integer, bHurry As Boolean, bYds As Integer) As Integer

        Dim i As Integer

        i = 1 + ((iDef - 8) * 2)

        Dim x As Integer = iOff - 2

        If glGame(glGlobal.RTSGame).Defense.BLT Then i = i + 6
        If bYds <> 0 Then i = i + 1

        If bHurry Then x = x + 8
        Select Case iOff
            Case 1, 2
                Exit Function
        End Select

        fGetBlitzEffect = Val(Mid(glTables.Blitz(i), 1 + ((x - 1) * 3), 3))

    End Function

    ''' <summary>
    ''' True when a picked back with UID above 0 and RB.Pos 2 exists other than the carrier. On QB
    ''' runs iXFB stays 0, so no listed back is excluded by the carrier test.
    ''' </summary>
    Public Function fIsAnotherFB(ByVal sQB As Boolean) As Boolean

        fIsAnotherFB = False

        With glGame(glGlobal.RTSGame)

            Dim iXFB As Integer

            If sQB = False Then
                iXFB = .Play.Player
            End If

            For iRB As Integer = 1 To .Teams(.Poss).RBNos.Count - 1

                Dim sRB As Integer = .Teams(.Poss).RBNos(iRB)
                With .Players(.Poss).Players(sRB)

                    If .UID > 0 Then
                        If .PickedRB = True Then
                            If sRB <> iXFB Then
                                If .RB.Pos = 2 Then
                                    fIsAnotherFB = True
                                    Exit For
                                End If
                            End If
                        End If
                    End If

                End With

            Next

        End With

    End Function

    Public Function fLGR2To1(ByVal sPlays As Integer, ByVal sLG As Integer) As Boolean

        fLGR2To1 = False

        Dim sNo As Integer
        Dim sOK As Boolean

        Select Case sLG

            Case Is > 7
                sOK = True
            Case 7
                If sPlays < 250 Then sOK = True
            Case 6
                If sPlays < 160 Then sOK = True
            Case 5
                If sPlays < 120 Then sOK = True

        End Select

        sNo = 100 - glGame(glGlobal.RTSGame).YardLine

        If sLG > 7 Then sNo = sNo + 10

        If sNo >= sLG * 10 And sOK = True Then fLGR2To1 = True

    End Function

    Public Sub GetOriginalResult(sLine As Integer, sD1 As Integer, sD2 As Integer, sText As String, sRatA As Integer, sLGR As Integer, sLGRD As Integer, sTD As Integer)

        With glGame(glGlobal.RTSGame)

            If sLine > 20 Then

                If .Play.PlayNumber <> 2 Then
                    .Play.originalResult = -4 + sD2
                    If .Play.originalResult > -2 Then .Play.originalResult = -2
                Else
                    .Play.originalResult = -8 + sD2
                    If .Play.originalResult > -4 Then .Play.originalResult = -4
                End If

            Else

                If sText = "999" Then
                    If sLGRD = 0 Then
                        sLine = 20 + sD1
                    Else
                        sLine = 25 + sD1
                    End If
                    sText = Mid(glTables.Rush(sLine), 1 + (sLGR * 3), 3)
                End If

                If sText = "0**" Then

                    If sRatA = 1 Then
                        .Play.originalResult = 4 + sD2
                    End If

                Else
                    If Right(sText, 1) = "*" Then
                        .Play.originalResult = Val(Left(sText, 1))
                        If .YardLine > 79 Then
                            If sTD = 1 Or sTD = 2 Then
                                .Play.originalResult = .Play.originalResult + sD2
                            End If
                        Else
                            .Play.originalResult = .Play.originalResult + sD2
                        End If
                    Else
                        If Right(sText, 1) = "+" Then
                            .Play.originalResult = Val(Left(sText, 2))
                            .Play.originalResult = .Play.originalResult + sD2
                        Else
                            If Right(sText, 1) = "$" Then
                                .Play.originalResult = Val(Left(sText, 2))
                                ' Math.Round rounds halves to even, so sD2 of 5 adds 2 and sD2 of
                                ' 3 also adds 2. RunTheBall's own $ rule instead adds the larger
                                ' half of Dice(3).
                                .Play.originalResult = .Play.originalResult + Math.Round(sD2 / 2, 0)
                            Else

                                If Left(sText, 1) = "-" Then
                                    .Play.originalResult = -Val(Right(sText, 2))
                                Else
                                    If Left(sText, 1) = "0" Then
                                        .Play.originalResult = Val(sText)
                                    Else
                                        .Play.originalResult = Val(Left(sText, 2)) + (sD2 * Val(Right(sText, 1)))

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End With

    End Sub

End Module
