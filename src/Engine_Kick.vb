''' <summary>
''' Resolves kicking plays for the current game, glGame(glGlobal.RTSGame): it checks field goal
''' range, rates field goal chances, and plays out extra points, field goals and blocked-kick
''' returns. KickFG and KickXP roll dice and compare Dice(1) with a target. For field goals that
''' target comes from fGetFGRating, which reads 3-character fields from the glTables.Kicker strings.
''' Routines that read Play.KickAdj call KickAdj(9) first to fill it. On a block, ChangePossession
''' runs before GetBlockPlayer, because GetBlockPlayer draws from the team in .Poss. Results are
''' written both to the game's Play object and to the play-by-play entry GAPBP(.PBPNo).
''' </summary>
Module Engine_Kick
    ''' <summary>
    ''' Returns whether the kicker's maximum length reaches the current kick distance, which is 100
    ''' - (YardLine - FGDist). For example, YardLine 70 and FGDist 17 give M = 47, so the kick is
    ''' possible only if fGetMaxLength returns 47 or more.
    ''' </summary>
    Public Function fCanFG() As Boolean
        Dim M As Integer

        'Length of the field goal
        M = 100 - (glGame(glGlobal.RTSGame).YardLine - glGame(glGlobal.RTSGame).FGDist)

        'Adjustments due to weather
        Call KickAdj(9)

        'Max kick length must reach it
        If fGetMaxLength(-1) >= M Then fCanFG = True Else fCanFG = False
    End Function
    ''' <summary>
    ''' Builds a kicker's maximum kick length for team sT, or for the team in possession when sT is
    ''' -1. It starts from K.LNG and floors it at an era minimum. It then adds a bonus that shrinks
    ''' as the length grows, an era bonus, and the weather offset KickAdj(0). For example, LNG 52
    ''' with draft year 1980 gives 52 + 4 + 2 = 58 before weather, assuming 52 is above FGMin.
    ''' </summary>
    Function fGetMaxLength(Optional sT As Integer = -1) As Integer
        Dim t As Integer
        Dim iYear As Integer
        Dim G As c_Game
        G = glGame(glGlobal.RTSGame)

        If sT = -1 Then sT = G.Poss
        ' Fills G.Play.KickAdj, which is read at the end of this function.
        Call KickAdj(9) 'Precipitation

        'Base
        t = G.Players(sT).Players(G.Kick(sT)).K.LNG
        iYear = G.Players(sT).Players(G.Kick(sT)).DraftYear
        ' A draft year of 0 or less is not treated as pre-1960, so it falls to the ordinary FGMin
        ' floor.
        If iYear < 1960 And iYear > 0 Then
            If t < glOptions.FGMin50 Then t = glOptions.FGMin50
        Else
            If t < glOptions.FGMin Then t = glOptions.FGMin
        End If

        'Adjust for difficulty
        Select Case t 'Kick length
            Case Is > 59 : t += 2
            Case Is > 54 : t += 3
            Case Is > 49 : t += 4
            Case Is > 44 : t += 5
            Case Else : t += 6
        End Select

        'Adjustment for graph
        If iYear > 0 Then
            If iYear < 1974 Then
                t += 4 'Add 4 yards
            ElseIf iYear < 1994 Then
                t += 2 'Add 2 yards
            End If
        End If

        'Adjust for weather
        t += G.Play.KickAdj(0)

        Return t
    End Function
    ''' <summary>
    ''' Returns the percent target (2 to 100) that a Dice(1) draw must not exceed for the kick to be
    ''' good. sNoWind leaves KickAdj(0) out of the range. A positive sForceYL replaces the current
    ''' yard line, which lets fGetFGPct rate spots other than the current one. The rating is the
    ''' kicker's R30 plus a table value for the effective range. Above-average kickers get a
    ''' separate interpolated curve beyond 49 yards.
    ''' </summary>
    Function fGetFGRating(Optional sNoWind As Boolean = False, Optional sForceYL As Integer = 0, Optional sActKick As Boolean = False) As Integer
        Dim iYear As Integer
        'Primary function for getting the FG rating of the kicker
        Dim tempRating As Integer = 0 'Rating
        Dim tempRange As Integer 'Distance from rating
        Dim KickRating As Integer 'Rating without distance
        Dim tempYL As Integer
        Dim XLow As Integer, XHigh As Integer
        Dim Deduct As Integer
        Dim DeductRange As Single
        Dim WeatherMod As Integer
        Dim KickAvg As Integer
        Dim KickerGraph As Integer
        Dim L30 As Integer
        Dim XR40 As Integer '40 yard range kick rating, depends on the era
        Dim WindLength As Integer

        Dim S As Integer
        Dim MinRangeGood As Integer
        Dim MinRange As Integer
        Dim tempLength As Integer

        Dim G As c_Game

        G = glGame(glGlobal.RTSGame)

        'Get raw kick
        tempLength = G.Players(G.Poss).Players(G.Kick(G.Poss)).K.LNG
        tempYL = G.YardLine
        If sForceYL > 0 Then tempYL = sForceYL

        'Adjust for weather
        Call KickAdj(9)
        If sActKick = True Then tempYL = tempYL

        'Get range from FG
        If sNoWind = True Then
            ' Range without weather; used by KickFG to tell whether the wind decided the result.
            tempRange = 100 - (tempYL - G.FGDist)
        Else
            'Adjust for weather
            tempRange = 100 - (tempYL - G.FGDist) - G.Play.KickAdj(0)
            'Adjust length for distance
            WindLength = tempLength + G.Play.KickAdj(0) + WeatherMod
        End If

        'Set a maximum range
        If tempRange < 1 Then tempRange = 1
        ' Keeping the range within 1..70 keeps the Mid offsets inside the table strings: range 39
        ' reads from character 115 of Kicker(1), and range 70 reads from character 91 of a graph
        ' string.
        If tempRange > 70 Then tempRange = 70

        ' R30 is the base added to every table value below, and it also feeds the above-average
        ' test.
        L30 = G.Players(G.Poss).Players(G.Kick(G.Poss)).K.R30
        iYear = G.Players(G.Poss).Players(G.Kick(G.Poss)).DraftYear
        ' Same era floor as fGetMaxLength, applied here to the length used for XR40 and the
        ' minimum-rating step.
        If iYear < 1960 And iYear > 0 Then
            If tempLength < glOptions.FGMin50 Then tempLength = glOptions.FGMin50
        Else
            'Add adjustment for minimum range
            If tempLength < glOptions.FGMin Then tempLength = glOptions.FGMin
        End If

        'Get Graph Line
        KickerGraph = 4 : Select Case iYear
            Case 1950 To 1973 : KickerGraph = 2
            Case 1974 To 1993 : KickerGraph = 3
        End Select
        'Get average kicker data
        KickAvg = glTables.KickerAvg(4) : Select Case iYear
            Case 1950 To 1959 : KickAvg = glTables.KickerAvg(1)
            Case 1960 To 1969 : KickAvg = glTables.KickerAvg(2)
            Case 1970 To 1979 : KickAvg = glTables.KickerAvg(3)
            Case 1980 To 1989 : KickAvg = glTables.KickerAvg(4)
            Case 1990 To 1999 : KickAvg = glTables.KickerAvg(5)
            Case Is > 1999 : KickAvg = glTables.KickerAvg(6)
        End Select

        'Adjust for weather
        KickRating = L30 - G.Teams(G.Poss).Weather(9)

        'Use graphs to determine percentage chance of making field goal
        If tempRange < 40 Then
            ' Short kicks share graph 1 whatever the era. Each range takes 3 characters, so range
            ' 10 reads characters 28-30.
            tempRating = L30 + Val(Mid(glTables.Kicker(1), (1 + ((tempRange - 1) * 3)), 3))
        Else
            ' From 40 yards the era graph is used, indexed from 40. For example, range 45 reads
            ' characters 16-18.
            tempRating = L30 + Val(Mid(glTables.Kicker(KickerGraph), (1 + ((tempRange - 40) * 3)), 3))
            ' For ranges 50-70, an above-average kicker's rating is a straight line. It starts at
            ' XHigh, his own rating at 49, and falls by (XHigh - Deduct)/13 per yard. At range 62
            ' it reaches Deduct, an average kicker's rating at XR40.
            If KickRating > KickAvg And tempRange > 49 Then
                If sActKick = True Then tempYL = tempYL
                If tempLength > 55 Then
                    XR40 = 62
                Else
                    ' A shorter maximum length pushes XR40 further out. For example, tempLength 50
                    ' gives XR40 = 67, and the cap keeps it at 70 or less.
                    XR40 = 62 + (55 - tempLength)
                End If
                If XR40 > 70 Then XR40 = 70
                Deduct = KickAvg + Val(Mid(glTables.Kicker(KickerGraph), (1 + ((XR40 - 40) * 3)), 3))
                XHigh = L30 + Val(Mid(glTables.Kicker(KickerGraph), (1 + ((49 - 40) * 3)), 3))
                DeductRange = (XHigh - Deduct) / 13
                ' Worked example: XHigh 80 and Deduct 54 give DeductRange 2, so range 55 rates 80
                ' - 6 * 2 = 68. A fractional result is rounded when stored in the Integer.
                tempRating = XHigh - ((tempRange - 49) * DeductRange)
            End If
        End If

        'Maximum rating
        If tempRating > 100 Then tempRating = 100

        'Minimum rating
        S = tempRange - tempLength
        ' Floor on the final rating: 2 when S is 4 or more, 3 when S is 3, otherwise 4. It
        ' is applied after the cap of 100.
        If S > 4 Then
            ' S is how far the effective range exceeds the floored kicker length. For example,
            ' range 58 against length 55 gives S = 3, a floor of 3.
            MinRange = 2
        ElseIf S = 4 Then
            MinRange = 2
        ElseIf S = 3 Then
            MinRange = 3
        Else
            ' Ranges at or below the kicker's length keep the highest floor, 4, so even a poor
            ' table value leaves a small chance.
            MinRange = 4
        End If
        'Set minimum range
        If tempRating < MinRange Then tempRating = MinRange

        Return tempRating
    End Function
    Function fGetFGPct(sW As Integer) As Integer
        Dim FGPct As Integer = 0
        Dim iDist As Integer
        Dim iR As Integer
        Dim iT As Integer

        For iDist = 50 To 100
            iT = fGetFGRating(False, iDist, False)
            If iT >= sW Then
                FGPct = 100 - iDist
                Exit For
            End If
        Next iDist

        Return FGPct
    End Function
    ''' <summary>
    ''' Plays one extra-point try. It rolls dice, may call a penalty, and sets a make percentage
    ''' from the PAT kicker's K.XP. Then it compares Dice(1) with that percentage and handles a good
    ''' kick, a miss, or a block on a roll of 100. Under college rules or Pat2015, a blocked try may
    ''' be returned for a defensive score.
    ''' </summary>
    Public Sub KickXP()
        Dim iDraw As Integer, iTemp As Integer, iPer As Integer
        Dim iEvent As Integer = 0
        Dim iDet As Integer
        Dim DefYG As Integer = 0
        Dim iNextYL As Integer
        glGlobal.RollDiceTitle = "XP"

        With glGame(glGlobal.RTSGame)
            If glUserOpt.College = False And glSeasonRules.Pat2015 = True Then
                ' XPAdjust keeps the 13-yard move from being applied a second time while it stays
                ' set. The moved line is also written to OriginalYardLine and to the play-by-play
                ' entry.
                If .XPAdjust = False Then
                    .YardLine -= 13
                    .Play.OriginalYardLine = .YardLine
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).YardLine = .YardLine
                End If
                .XPAdjust = True
                ' DefYG moves the distance threshold below back by the same 13 yards, so the moved
                ' spot is not treated as a long try.
                DefYG = 13
                If .AutoPlay = False Then Call UpdateField()
                If .AutoPlay = False Then Call DisplayScoreboard(True)
                If .AutoPlay = False Then Call ShowOffFormation()
            End If
        End With

        Call RollDice()
        Call ShowDD()

        With glGame(glGlobal.RTSGame)
            iNextYL = .OldPoss
            Call ShowDice("XP", False)
            ' This draw is compared with iPer below, and a draw of 100 is the block case.
            iDraw = .Dice(1)

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 8
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.PATKick(.Poss)).UID

            .Play.PlayType = 8
            ' A pending delay with no KickMod ends the try as a delay penalty, and no kick is
            ' attempted.
            If .Delay = True And .KickMod = 0 Then
                Call ShowComm("Snap\Snap", "Delay", "", False, False)
                Call GetPenalty(2)
            Else
                Call IRN("XP Pen")
                ' A random penalty needs Dice(2) = 1, a 1-in-3 fRand, Dice(1) mod 10 within
                ' PenCheck, and an odd Dice(1). Test_PenKick forces it.
                If (.Dice(2) = 1 And fRand(3, 1) = 1 And (.Dice(1) Mod 10) <= .PenCheck And .Dice(1) Mod 2 = 1) Or glUserOpt.Test_PenKick Then
                    If .KickMod = 0 Then Call GetPenalty(5)
                End If
                ' A penalty that wipes out the play stops here, before any kick commentary or
                ' result.
                If .Play.NoPlay = True Then Exit Sub

                Call ShowComm("Kick\XP", "Kick", "", False, False)

                ' In VB, True converts to -1 in arithmetic, so the threshold is 98 - DefYG under
                ' pro rules and 97 - DefYG under college rules. A spot short of the threshold
                ' lowers iPer one point per yard. For example, threshold 85 and YardLine 80 give
                ' K.XP - 5.
                If .YardLine < (98 - DefYG + (glUserOpt.College = True)) Then
                    iPer = (.Players(.Poss).Players(.PATKick(.Poss)).K.XP) + (.YardLine - (98 - DefYG + (glUserOpt.College = True)))
                Else
                    iPer = .Players(.Poss).Players(.PATKick(.Poss)).K.XP
                End If
                If iPer = 100 Then If .Dice(3) Mod 2 = 1 Then iPer = 99 'If about a 50% chance its 50% 99% and 50% 100%

                Call ShowComm("Kick\XP", "XPUp", "", False, False)

                'Show flag, if necessary
                If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 And .ShowComm = True Then
                    Call ShowComm("penalty\Flag", "Flag", "", False, False)
                    .Play.NewFlagThrown = -1
                End If


                'Does he make the kick?

                If iDraw <= iPer Then 'Yes!
                    Call ShowComm("Kick\XP", "Good", "", False, False)
                    Call SetFilmColor(-4)
                    .Play.Good = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                    .Play.XP = True
                    .NewSpeech = 3 'Kick good XP
                Else 'No!
                    ' Under pre-2015 pro rules, a miss on a roll of 100 with an odd Dice(3) is
                    ' called a block, and there is no return.
                    If glUserOpt.College = False And glSeasonRules.Pat2015 = False Then
                        If iDraw = 100 And .Dice(3) Mod 2 = 1 Then ' Blocked XP
                            Call ShowComm("Kick\XP", "Blocked", "", False, False)
                            Call SetFilmColor(-5)
                        Else 'No Good
                            Call ShowComm("Kick\XP", "NoGood", "", False, False)
                            Call SetFilmColor(-5)
                            .NewSpeech = 4 'kick no good XP
                        End If
                    Else
                        ' Under college rules or Pat2015, any miss on 100 is a block. A return
                        ' becomes possible on a 1-in-12 fRand when no flag is down.
                        If iDraw = 100 Then
                            iDet = 0
                            Call IRN("Xp-RetType")
                            If fRand(12, 1) = 1 And .Play.FlagDown = False Then
                                iDet = 1
                            Else
                                Call IRN("Xp-RetType") 'For recorded games
                            End If
                            'Turn off option for kick return TDs for the season
                            If glSeasonRules.XPTD = False And glSeasonRules.Pat2015 = False Then iDet = 0
                            ' Only college or Pat2015 tries reach this branch. Under college rules
                            ' with Pat2015 off, XPTD = False cancels any return.
                            If iDet = 0 Then 'No TD
                                Call ShowComm("Kick\XP", "Blocked", "", False, False)
                                Call SetFilmColor(-5)
                            Else 'Return
                                Call ShowComm("Kick\XP", "BlockedReturn", "", False, False)
                            End If

                            If iDet > 0 Then 'Choose a player
                                ' Possession flips before GetBlockPlayer, because GetBlockPlayer
                                ' picks from the team now in .Poss.
                                Call ChangePossession(True, False)
                                Call GetBlockPlayer()
                                If .Play.BlockPlayer = 0 Then
                                    Call ShowComm("Block\Block Return", "BlockRecoveryNoPlayer", "", False, False)
                                Else
                                    Call ShowComm("Block\Block Return", "BlockRecovery", .Play.BlockPlayerName, False, False)
                                End If

                                If iDet = 1 Then
                                    'Return for TD
                                    .Play.Good = True
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                                    ' The blocker's UID is recorded as the scorer of the defensive
                                    ' two-point return.
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PT2Player = .Players(.Poss).Players(.Play.BlockPlayer).UID
                                    Call CommBlkXPTD()
                                    Call SetFilmColor(-4)
                                    .Play.Pt2Def = 1 'Def wins
                                Else
                                    'Return NoTD
                                    Call CommBlkXPNoTD()
                                    Call SetFilmColor(-5)
                                    .Play.Pt2Def = 3 'OFF wins
                                End If
                            End If
                        Else 'No Good
                            Call ShowComm("Kick\XP", "NoGood", "", False, False)
                            Call SetFilmColor(-5)
                            .NewSpeech = 4 'kick no good XP
                        End If
                    End If
                End If

                ' With a flag down, FinishPlay is skipped and NeedXP stays True, so the try is
                ' still owed.
                If .Play.FlagDown = False Then
                    If glSeasonRules.KO2024 = True Then
                        If .KickMod <> 0 Then .KickMod = 0 'Turn off adjustment if enabled
                    End If

                    Call FinishPlay(False)
                    ' ThisPlay 6 and KoType 0 are set only when the play did not start a new
                    ' quarter.
                    If .NewQTR = False Then .Play.ThisPlay = 6
                    If .NewQTR = False Then .KoType = 0
                    If iDet = 2 And glUserOpt.College = True And .AutoPlay = False Then Call ChangePossession(False, False)

                    .Play.NeedXP = False
                End If

                ' Down and ToGo are cleared whether or not a flag is down.
                .Down = 0
                .ToGo = 0
            End If
        End With
    End Sub
    ''' <summary>
    ''' Picks the defender credited with a block from the team in .Poss (callers change possession
    ''' first). Candidates are players with a defensive position who are not newly injured and not
    ''' either comment-sack UID. Each is weighted by Games - InjRat + 50 * Starter(1). One roll
    ''' across the summed weights chooses among them. For example, weights 10, 60 and 30 sum to 100,
    ''' and a roll of 45 passes 10, stops at 70, and picks the second player.
    ''' </summary>
    Public Sub GetBlockPlayer()
        Dim I As Integer
        Dim Defs(80, 2) As Integer
        Dim iSum As Integer
        Dim iRand As Integer
        Dim iCnt As Integer
        Dim R As Integer
        Dim iPoss As Integer

        With glGame(glGlobal.RTSGame)
            ' Index 0 is never a candidate. Defs uses rows 1..iCnt, so it holds at most 80
            ' candidates.
            For I = 1 To .Players(.Poss).Players.Count - 1
                With .Players(.Poss).Players(I)
                    If .Def.DefPos > 0 And .InjNew_Inj = False Then
                        If .UID <> glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                            If .UID <> glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                                iCnt += 1
                                Defs(iCnt, 1) = I
                                Defs(iCnt, 2) = .Games - .InjRat + (50 * .Def.Starter(1))
                                iSum += Defs(iCnt, 2)
                            End If
                        End If
                    End If
                End With
            Next I

            Call IRN("Block Player")
            iRand = fRand(CUInt(iSum), 1)
            iSum = 0
            ' Cumulative walk: the first player whose running total reaches the roll is chosen.
            For I = 1 To iCnt
                iSum += Defs(I, 2)
                If iRand <= iSum Then
                    .Play.BlockPlayer = Defs(I, 1)
                    Exit For
                End If
            Next I
            .Play.BlockPlayerPos = 10
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BlockPlayer = .Players(.Poss).Players(.Play.BlockPlayer).UID

            .Play.BlockPlayerName = fGetNameP(glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BlockPlayer)
            .Play.BlockPlayerNameS = Trim(.Players(.Poss).Players(.Play.BlockPlayer).sName)
            ' BlockPlayer 0 overrides the names looked up just above with generic wording.
            If .Play.BlockPlayer = 0 Then
                .Play.BlockPlayerName = "a defender"
                .Play.BlockPlayerNameS = "the defender"
            End If
        End With
    End Sub
    ''' <summary>
    ''' Announces a blocked extra point returned without a score. The return is 15 + fRand(70, 1)
    ''' yards, measured from an offset of 3. Each 10-yard mark the runner passes is announced, and
    ''' the call ends with an out-of-bounds or in-bounds tackle chosen by a coin flip.
    ''' </summary>
    Public Sub CommBlkXPNoTD()
        Dim I As Integer
        Dim J As Boolean
        With glGame(glGlobal.RTSGame)
            IRN("CommBlkXPNoTD")
            .Play.ReturnYds = 15 + fRand(70, 1)

            IRN("CommBlkXPNoTD1")
            J = fRand(2, 1) = 1

            ShowComm("Return\Return", "Ret16+", .Play.BlockPlayerNameS, False, False)

            For I = 10 To 90 Step 10
                If 3 < I + 10 Then
                    ' The runner passes mark I + 10 when 3 + ReturnYds is beyond it. For example,
                    ' ReturnYds 40 gives 43, which announces 20, 30 and 40 and stops at 50.
                    If 3 + .Play.ReturnYds > I + 10 Then
                        .Play.SafToDef = True
                        ' Mark 50 is announced as midfield. Later marks are counted down from the
                        ' far end, so mark 60 is read as "Into 40".
                        If I = 40 Then
                            ShowComm("Long\Long", "OverMidField", "", False, False)
                        Else
                            If I < 40 Then
                                ShowComm("Long\Long", "Over", Format(I + 10), False, False)
                            Else
                                ShowComm("Long\Long", "Into", Format(100 - (I + 10)), False, False)
                            End If
                        End If
                        ' SafToDef is True only while each mark's comment is shown.
                        .Play.SafToDef = False
                    Else
                        Exit For
                    End If
                End If
            Next I

            If J = True Then
                ShowComm("Return\Return", "LongTackledOB", .Play.BlockPlayerNameS, False, False)
            Else
                ShowComm("Return\Return", "LongTackledIB", .Play.BlockPlayerNameS, False, False)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Announces a blocked extra point returned for a score. Each 10-yard mark is announced, and I
    ''' = 90 gives the XPTD line. From the fourth mark on, an fRand(10, 2) roll at or below the step
    ''' count ends the narration early with "Gone". Either way it closes with the TDXP score
    ''' comment.
    ''' </summary>
    Public Sub CommBlkXPTD()
        Dim I As Integer, J As Integer
        With glGame(glGlobal.RTSGame)
            ShowComm("Return\Return", "Ret16+", .Play.BlockPlayerNameS, False, False)

            For I = 10 To 90 Step 10
                .Play.SafToDef = True
                If I = 40 Then
                    ShowComm("Long\Long", "OverMidField", "", False, False)
                Else
                    If I = 90 Then
                        ShowComm("Long\Long", "XPTD", "", False, False)
                    Else
                        If I < 40 Then
                            ShowComm("Long\Long", "Over", Format(I + 10), False, False)
                        Else
                            ShowComm("Long\Long", "Into", Format(100 - (I + 10)), False, False)
                        End If
                    End If
                End If
                ' J counts the marks already announced, so the chance of cutting short grows with
                ' each later mark.
                J += 1
                If J > 3 Then
                    If fRand(10, 2) <= J Then
                        ShowComm("Long\Long", "Gone", "", False, False)
                        .Play.SafToDef = False
                        Exit For
                    End If
                End If
                .Play.SafToDef = False
            Next I
            ShowComm("Other\Score", "TDXP", "", False, False)
            Call SetFilmColor(-4)
        End With
    End Sub
    ''' <summary>
    ''' Returns the weather-adjusted field goal range, 100 - (YardLine - FGDist) - KickAdj(0),
    ''' clamped to 1..70. This matches the wind path in fGetFGRating.
    ''' </summary>
    Function fGetLength() As Integer
        Dim W As Integer
        Dim M As Integer, L As Integer
        With glGame(glGlobal.RTSGame)
            L = .YardLine

            'Adjustment for weather
            Call KickAdj(9)

            'KickLength
            W = 100 - (L - .FGDist) - .Play.KickAdj(0)
            If W < 1 Then W = 1
            If W > 70 Then W = 70

            Return W
        End With
    End Function
    ''' <summary>
    ''' Announces the kicker's record and the game situation before a field goal. The record shows
    ''' Data(37) "for" Data(36) from the kicker's stat row. If Data(36) is 0, or the kicker has no
    ''' StatID, it announces a first kick instead. The situation comment depends on the kicking
    ''' team's margin and on overtime rules.
    ''' </summary>
    Public Sub ShowRecord()
        Dim sRecord As String
        Dim iRecord As Integer
        Dim iDiff As Integer
        Dim sP As Integer

        With glGame(glGlobal.RTSGame)
            ' The margin is from the kicking team's side: -3 means a field goal ties, and -1 or -2
            ' means it takes the lead.
            iDiff = glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)
            sP = .Players(.Poss).Players(.Kick(.Poss)).StatID
            If sP > 0 Then iRecord = glGA(glGlobal.RTSGame).GAStats(sP).Data(36)
            If iRecord = 0 Then
                Call ShowComm1("Kick\FG", "FirstKick", "", "", "", False, "")
            Else
                sRecord = Format(glGA(glGlobal.RTSGame).GAStats(sP).Data(37)) & " for " & Format(iRecord)
                Call ShowComm1("Kick\FG", "Record", "", sRecord, "", False, "")
            End If


            If iDiff = 0 Then
                If glGA(glGlobal.RTSGame).Quarter > 4 Then
                    ' And binds tighter than Or here. The line reads as (pro rules without either
                    ' new overtime rule) Or (college rules with equal OTPoss).
                    If glUserOpt.College = False And Not f2010OTNew() And Not f2022OT() Or glUserOpt.College = True And .OTPoss(0) = .OTPoss(1) Then Call ShowComm1("Kick\FG", "SpecialToWin", "", "", "", False, "")
                    If glUserOpt.College = False And (f2010OTNew() Or f2022OT()) Then Call ShowComm1("Kick\FG", "SpecialBreakTie", "", "", "", False, "")
                Else
                    Call ShowComm1("Kick\FG", "SpecialBreakTie", "", "", "", False, "")
                End If
            Else
                If iDiff = -3 Then
                    Call ShowComm1("Kick\FG", "SpecialToTie", "", "", "", False, "")
                ElseIf iDiff = -2 Or iDiff = -1 Then
                    Call ShowComm1("Kick\FG", "SpecialLead", "", "", "", False, "")
                End If
            End If
        End With
    End Sub
    Public Sub KickFG()
        Dim tempRating As Integer = 0 'Rating
        Dim bk As Boolean 'Blocked
        Dim tempDefense As Integer = 0 'Block factor
        Dim tempFgLength As Integer
        Dim FGLength As Integer
        Dim FlavorText As String = ""
        Dim drawnumn As Integer
        Dim drawnumnw As Integer
        Dim iRand As Integer
        Dim iAdd As Integer
        Dim iThresh As Integer
        Dim L30 As Integer

        Dim S As String

        Dim G As c_Game
        G = glGame(glGlobal.RTSGame)

        With G
            If .Play.Player = 0 Then .Play.Player = 0

            'get the FG kicker
            .Play.Player = .Kick(.Poss)
            'Get range from FG
            tempFgLength = fGetLength()
            ' This is the unclamped length shown in commentary and stored on the play. Block odds
            ' and the short-kick wording use it too.
            FGLength = 100 - (.YardLine - .FGDist)
            .Play.FGLength = FGLength

            'Show downs
            Call ShowDD()

            'Select play
            If .Down < 4 And .Seconds > 45 And glGA(glGlobal.RTSGame).OT = False Then FGLength = FGLength
            glGlobal.RollDiceTitle = "FG"
            Call RollDice()
            Call ShowDice("FG", False)

            drawnumn = .Dice(1)

            ' Calculate target number...
            Call KickAdj(9) 'Precipitation

            'iThresh = target from wind and precipitation modifiers
            iThresh = 0
            If .Play.KickAdj(1) < 0 Then iThresh += 2
            If .Play.KickAdj(2) < 0 Then iThresh += 2
            If .Play.KickAdj(3) < 0 Then iThresh += 2

            L30 = .Players(.Poss).Players(.Play.Player).K.R30
            If .Players(.Poss).Players(.Play.Player).K.LNG < glOptions.FGMin Then
                iAdd = glOptions.FGMin + .Play.KickAdj(0) + iThresh
            Else
                iAdd = .Players(.Poss).Players(.Play.Player).K.LNG + .Play.KickAdj(0) + iThresh
            End If
            ' iRand is the spare length. For example, LNG 50 with KickAdj(0) -2 and one negative
            ' part gives iAdd 50, and a 49-yard kick leaves 1, so it is announced as long.
            iRand = iAdd - FGLength
            If iRand < 2 Then
                Call ShowComm("Kick\FG", "Long", Format(FGLength), False, False)
            ElseIf .YardLine > 95 Then
                Call ShowComm("Kick\FG", "Short", Format(FGLength), False, False)
            Else
                Call ShowComm("Kick\FG", "Normal", Format(FGLength), False, False)
            End If

            Call ShowRecord()

            'Actual rating
            tempRating = fGetFGRating(False, 0, True)
            drawnumnw = fGetFGRating(True, 0, False)
            If glUserOpt.ShowDice = True Then FlavorText = FlavorText & " Tgt=" & Format(tempRating)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 7
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FGLength = .Play.FGLength

            ' Odd Dice(1) with Dice(2) and Dice(3) both 0 hands control to fUPFG, which can end
            ' the play here.
            If .Dice(1) Mod 2 = 1 And .Dice(2) = 0 And .Dice(3) = 0 Then
                If fUPFG() = True Then Exit Sub
            End If

            'Probability kick is blocked
            Select Case FGLength
                ' Block chance grows with length: under 30 yards needs a 100 and an odd Dice(3),
                ' and 50 or more blocks on 96 or higher.
                Case Is <= 29
                    If drawnumn > 99 And .Dice(3) Mod 2 = 1 Then bk = True
                Case Is <= 39
                    If drawnumn > 98 Then bk = True
                Case Is <= 44
                    If drawnumn > 97 Then bk = True
                Case Is <= 49
                    If drawnumn > 96 Then bk = True
                Case Else
                    If drawnumn > 95 Then bk = True
            End Select
            ' UP codes override the roll: 2 and 8 force a block, and 3 prevents one.
            If .UP = 2 Then bk = True
            If .UP = 3 Then bk = False
            If .UP = 8 Then bk = True
            '------------------------------------------------

            'Probability penalty is called
            Call IRN("FG Penalty")
            ' Kick penalties need the same dice pattern as on extra points, plus no block and no
            ' UP entry on the play-by-play record.
            If (.Dice(2) = 1 And fRand(3, 1) = 1 And (.Dice(1) Mod 10) <= .PenCheck And bk = False And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = False And .Dice(1) Mod 2 = 1) Or glUserOpt.Test_PenKick Then Call GetPenalty(5) 'PenFG

            .Play.PlayType = 7
            If .Play.NoPlay = True Then Exit Sub

            If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 And (.AutoPlay = False Or .Viewing = True Or glSeasonOpt.GameFilm = True) Then
                Call ShowComm("penalty\Flag", "Flag", "", False, False)
                .Play.NewFlagThrown = -1
            End If

            If bk = False Then 'Not blocked
                .JustKickedFG = True

                If FGLength < 25 Then Call ShowComm("Kick\XP", "XPUp", "", False, False) Else Call ShowComm("Kick\FG", "Up", "", False, False)
                .Play.ReturnYds = FGLength
                ' UP 3 forces a miss even though it prevented a block.
                If .UP = 3 Then tempRating = 0
                If drawnumn <= tempRating Then
                    'Make the kick
                    If FGLength < 25 Then Call ShowComm("Kick\XP", "Good", "", False, False) Else Call ShowComm("Kick\FG", "Good", "", False, False)
                    Call SetFilmColor(-4)
                    .NewSpeech = 1 'kick_good_FG
                    ' A roll above the no-wind rating but within the with-wind rating was made
                    ' only because of the weather, so a weather line is added.
                    If drawnumn > drawnumnw Then 'Due to weather
                        If glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS > 3 Then
                            Call ShowComm("Kick\FGWeather", "Good-Wind", "", False, False)
                        Else
                            Call ShowComm("Kick\FGWeather", "Good-Calm", "", False, False)
                        End If
                    End If
                    .Play.Good = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                    .Play.FG = True
                Else
                    '------------------Miss Kick---------
                    Call IRN("FG Fall Short")

                    ' Misses of more than 45 yards are called short on a 1-in-3 fRand; otherwise
                    ' they are ordinary misses.
                    If FGLength > 45 And fRand(3, 1) = 1 Then
                        Call ShowComm("Kick\FG", "FallShort", "", False, False)
                        Call SetFilmColor(-5)
                        .NewSpeech = 2 'kick_wide_right_FG
                        If .Play.KickAdj(2) < 0 Then Call ShowComm("Kick\FGWeather", "FallShort", "", False, False)
                    Else
                        If FGLength < 25 Then Call ShowComm("Kick\XP", "NoGood", "", False, False) Else Call ShowComm("Kick\FG", "NoGood", "", False, False)
                        Call SetFilmColor(-5)
                        .NewSpeech = 2
                        ' A miss the no-wind rating would have made is explained by weather. The
                        ' roll is split by the negative Weather(9, ...) parts. For example,
                        ' Weather(9,0) -6, (9,1) -2 and (9,2) -3 give 1-2 temperature, 3-5 wind,
                        ' and 6 rain. Wind directions 2 and 6 get no wind line.
                        If drawnumn <= drawnumnw And .Weather(9, 0) < 0 And .Weather(9, 1) + .Weather(9, 2) < 0 Then 'Temperate
                            Call IRN("KickFG-Weather")
                            iRand = fRand(CUInt(-.Weather(9, 0)), 1)
                            If iRand <= -.Weather(9, 1) Then
                                Call ShowComm("Kick\FGWeather", "Miss-Temp", "", False, False) 'fg_miss_mean_temp
                            ElseIf iRand <= -(.Weather(9, 1) + .Weather(9, 2)) Then
                                If glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindD <> 2 And glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindD <> 6 Then Call ShowComm("Kick\FGWeather", "Miss-Wind", "", False, False) 'fg_miss_mean_wind
                            Else
                                Call ShowComm("Kick\FGWeather", "Miss-Rain", "", False, False)
                            End If
                        End If
                    End If
                    ' After the change of possession, FGYL sets the new spot: 1 puts it at the 20,
                    ' 2 makes it at least the 20, and 3 adds 7 and then applies the same minimum.
                    ' Any other value keeps the yard line as it is.
                    Call ChangePossession(True, True)
                    Select Case glSeasonRules.FGYL
                        Case 1 : .YardLine = 20
                        Case 2
                            If .YardLine < 20 Then
                                .YardLine = 20
                            End If
                        Case 3
                            .YardLine += 7
                            If .YardLine < 20 Then
                                .YardLine = 20
                            End If

                    End Select
                End If
                .Play.PlayType = 7
                If .Play.FlagDown = False Then Call FinishPlay(False)
                '------------------Miss Kick End------------------
            Else
                ' Play code 19 replaces 7 in the play-by-play for a blocked field goal.
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Blocked = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 19
                .Play.FGBlocked = True
                If FGLength < 25 Then Call ShowComm("Kick\XP", "XPUp", "", False, False) Else Call ShowComm("Kick\FG", "UpBlocked", "", False, False)

                'Return
                If .UP = 8 Then
                    ' Under UP 8 the spot becomes 99 - 2 * Dice(3). Otherwise the ball is pushed
                    ' back 10 + Dice(3) yards. For example, YardLine 75 with Dice(3) 4 becomes 61,
                    ' recorded as -14 yards.
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = 100 - .YardLine - 1 - (.Dice(3) * 2)
                    .YardLine += (100 - .YardLine) - (.Dice(3) * 2) - 1
                Else
                    .YardLine -= 10 + .Dice(3)
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = -10 - .Dice(3)
                End If

                Call ShowComm("Kick\FG", "Blocked", "", False, False)

                'Announce player, who is not always the kicker, but maybe
                Call ChangePossession(True, False)
                Call GetBlockPlayer()
                ' RetYL keeps the recovery spot before any return yards are added.
                .Play.RetYL = .YardLine
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.BlockPlayer).UID

                If .UP = 8 Then
                    Call ShowComm("Return\Block", "Muff", "", False, False)
                    If .UP = 8 Then .Play.ReturnYds = 0
                Else
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = 0 Then
                        Call ShowComm("Return\Block", "BlockRecoveryNoPlayer", "", False, False)
                    Else
                        Call ShowComm("Return\Block", "BlockRecovery", .Play.BlockPlayerName, False, False)
                    End If

                    glGlobal.RollDiceTitle = "BLK FG"
                    Call RollDice()
                    Call ShowDice("BlK FG", False)

                    ' Return table from a fresh Dice(1): 1-3 runs to the goal line, 4-20 gives
                    ' yardage that shrinks by band, 21-95 gives no return, and higher rolls give
                    ' -5 + Dice(3).
                    Select Case .Dice(1)
                        Case 1, 2, 3 : .Play.ReturnYds = 100 - .YardLine
                        Case 4, 5, 6 : .Play.ReturnYds = 50 + (3 * .Dice(3))
                        Case 7 To 10 : .Play.ReturnYds = 20 + (3 * .Dice(3))
                        Case 11 To 20 : .Play.ReturnYds = 10 + .Dice(3)
                        Case 21 To 95 : .Play.ReturnYds = 0
                        Case Else : .Play.ReturnYds = -5 + .Dice(3)
                    End Select

                    If .UP = 2 Then .Play.ReturnYds = 100 - .YardLine
                    ' The clamps keep the new spot within 0..100. Any return that would pass 99
                    ' ends at exactly 100, which is scored as a touchdown below.
                    If .Play.ReturnYds + .YardLine > 99 Then .Play.ReturnYds = 100 - .YardLine
                    If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = -.YardLine

                    ' Closes the kicking team's current drive with result 15, measuring yards from
                    ' the play's original spot.
                    With glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1)
                        .YardsGained = glGame(glGlobal.RTSGame).Play.OriginalYardLine - .DriveBegan
                        .Result = 15
                    End With
                    .EndDrive = -1

                    'Penalty
                    If glUserOpt.Test_PenKick Or (.Dice(2) = 1 And (.Dice(1) Mod 10) <= .PenCheck And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = False) Then
                        ' Return penalties apply only to returns of 10 or more yards. Penalty
                        ' numbers 13 and 14 are then cancelled, and 11, 12, 15, 16 and 17 are
                        ' marked as occurring on the return.
                        If .Play.ReturnYds >= 10 And .YardLine > 0 Then
                            Call GetPenalty(3)
                            Select Case .Play.PenNo
                                Case 13, 14
                                    .Play.PenNo = 0 : .Play.FlagDown = False : .Play.PenLength = 0 : .Play.PenReturn = 0 : .Play.PenTeam = 0
                            End Select
                            Select Case .Play.PenNo
                                Case 11, 12, 15, 16, 17
                                    .Play.PenReturn = -1
                            End Select
                        End If
                    Else
                        ' Without a return penalty roll, any penalty numbered 11, 12, 15 or 16
                        ' already on the play is cleared.
                        Select Case .Play.PenNo
                            Case 11, 12, 15, 16
                                .Play.PenNo = 0 : .Play.FlagDown = False : .Play.PenLength = 0 : .Play.PenReturn = 0 : .Play.PenTeam = 0
                        End Select
                    End If

                    'Adjust the statistics
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnYds = .Play.ReturnYds

                    'If td
                    .ReturnFG = .Play.ReturnYds
                    ' The return is applied to the spot after possession changed, so reaching 100
                    ' is a touchdown for the blocking team.
                    .YardLine = .YardLine + .Play.ReturnYds

                    If .YardLine = 100 Then
                        .Play.TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = True
                        .Play.BLKTD = True
                    End If
                    .Play.PlayType = 7
                    Call CommBlock()
                End If

                ' UP 8 then runs as a fumble, with the standard fumble display suppressed.
                If .UP = 8 Then
                    .Play.NoShowFumble = True
                    Call FumbleIt(True, False, True, False, False, False, False)
                End If

                If .Play.FlagDown = False Then Call FinishPlay(False)
            End If
        End With
    End Sub

End Module
