''' <summary>
''' Turns each player card into a position draft value (DV) for the start of a draft, and stores the
''' results on the shared player collections glPlayersDB and glDefDB. Each position routine works in
''' passes. A first pass builds a raw rating per player and gathers a qualifying sample in a 1-based
''' array, leaving slot 0 unused. STDEV_Ave then supplies the deviation of that sample. A second
''' pass turns every player's rating into 100 + 20 × (rating − mean) / deviation, times a
''' per-position factor from glDraftOpt. CalculateDVs runs the offensive, kicking, return and
''' defensive routines first and CalculateDVCross last, because the cross step reads the DV and ADV
''' values the others write.
''' </summary>
Module Draft_DV
    ''' <summary>
    ''' Entry point for the whole calculation. The order of calls matters only for CalculateDVCross,
    ''' which must come after every routine whose DV or ADV it reads. The receiver routine runs once
    ''' for position 5 and once for position 6, so each group is normalised against its own sample.
    ''' </summary>
    Public Sub CalculateDVs()
        'used to calculate Defaut DVs for beginning of draft.
        'calculate DV P and DV R as seperate values

        'now run thru each QBs and calculate their DVs
        CalculateQBDV()
        CalculateRBDV()
        CalculateDVWR(5)
        CalculateDVWR(6)

        CalculateDVK()
        CalculateDVP()
        CalculateDVKR()
        CalculateDVPR()

        CalculateDVOL()
        CalculateDVDL()
        CalculateDVLB()
        CalculateDVDB()

        CalculateDVCross()
    End Sub

    ''' <summary>
    ''' Rates quarterbacks by projecting their season yardage from the card, then converts that to a
    ''' DV. The projection covers passing, scrambling, optional designed runs and a red-zone bonus,
    ''' scaled to thousands of yards. The rating is stored for every QB, but only QBs with enough
    ''' card attempts form the sample. ADV is a copy of DV, pulled toward 60 for QBs below the
    ''' glDraftOpt.QBMin attempt count.
    ''' </summary>
    Public Sub CalculateQBDV()

        Dim game As Integer, ATTS As Integer, SACKS As Single, INTS As Single, PSuc As Single, ScrATTS As Single, PComp As Single
        Dim QBrat() As Double, ADVP As Single, STDP As Double, DVP As Single
        Dim TempDev As Single, TempATYL As Integer, TempERRY As Integer, TempAVGY As Single, TempWH As Integer
        Dim TempDevR As Integer, Count As Integer, TempPADI As Integer, PYDS As Single, RDYDS As Single
        Dim b As Integer, PlayDB As c_PlayersDB
        ReDim QBrat(0)

        ' Each pass lowers the card-attempt threshold until at least one QB qualifies or the floor
        ' of 1 (pass 9) has been tried; with no QB in the sample the DVs are left unset. A pass
        ' that finds none adds nothing, so only the first pass that qualifies someone feeds the
        ' mean and deviation.
        Do
            ' game rises before use, so the first pass sets the attempt threshold to 10 − 1 = 9
            ' and each later pass lowers it by one.
            game += 1
            For b = 1 To glPlayersDB.Count - 1
                PlayDB = glPlayersDB(b)
                If PlayDB.QB.IsQB = True Then
                    'first calculate ATTS/SACKS/INTS
                    ATTS = 200 + (10 * (36 - PlayDB.QB.BaseHUR))

                    ' Sacks scale with attempts and inversely with the Sack rating: a Sack of 91
                    ' on 260 attempts gives 260 × 10 / 100 = 26.
                    SACKS = ATTS * ((101 - PlayDB.QB.Sack) / 100)
                    ' SCR is a percentage of attempts that turn into scrambles, e.g. SCR 10 on 260
                    ' attempts gives 26.
                    ScrATTS = ATTS * (PlayDB.QB.SCR / 100)

                    ' Pass plays left after sacks and scrambles, out of a 1000-play base, with 200
                    ' − ATTS added back. Example: ATTS 260, 26 sacks and 26 scrambles give 1000 −
                    ' 26 − 26 − 60 = 888.
                    PSuc = (1000 - SACKS - ScrATTS + (200 - ATTS))
                    ' Interceptions use the same (101 − rating) / 100 scaling as sacks, applied to
                    ' the remaining pass plays.
                    INTS = PSuc * ((101 - PlayDB.QB.Intercept) / 100)
                    ' Pass plays are split evenly over the three completion ranges PC(2) to PC(4),
                    ' and each share is weighted by that range's completion percentage.
                    PComp = PSuc / 3 * PlayDB.QB.PC(2) / 100
                    PComp = PComp + (PSuc / 3 * PlayDB.QB.PC(3) / 100)
                    PComp = PComp + (PSuc / 3 * PlayDB.QB.PC(4) / 100)

                    ' Each range's completions earn a fixed yardage: 24.5, 15.5 and 10.8 yards for
                    ' ranges 2, 3 and 4.
                    PYDS = (PSuc / 3 * PlayDB.QB.PC(2) / 100 * 24.5)
                    PYDS = PYDS + (PSuc / 3 * PlayDB.QB.PC(3) / 100 * 15.5)
                    PYDS = PYDS + (PSuc / 3 * PlayDB.QB.PC(4) / 100 * 10.8)
                    ' Each interception costs 50 yards and each sack 14 yards.
                    PYDS = PYDS - (INTS * 50) - (SACKS * 14)

                    ' Yards per scramble come from the QB run rating and the RB long-gain rating.
                    ' Example: Runs 2, LGR 3 gives (70 + 40 + 50 + 60) / 100 = 2.2.
                    RDYDS = ((70 + (PlayDB.QBRB.Runs * 20) + 50 + (PlayDB.RB.LGR * 20)) / 100)

                    ' Scramble yardage is the per-scramble figure times the scramble count.
                    PYDS = (PYDS + (RDYDS * ScrATTS))

                    ' Only a QB with a positive designed-run rate, after half of RPGAdd is taken
                    ' off, gets a rushing component. It uses the same build as the run rating in
                    ' CalculateRBDV.
                    If (PlayDB.RB.RPG - (PlayDB.RB.RPGAdd / 2)) > 0 Then
                        TempDevR = PlayDB.RB.LGRD
                        ' TempPADI is an Integer here, so the fraction is rounded to even on
                        ' assignment. LGR 3 gives 110 / 20 = 5.5, which becomes 6.
                        TempPADI = ((50 + (PlayDB.RB.LGR * 20)) / 20)
                        ' When LGRD is 1, a fixed long-gain value replaces the formula. Because
                        ' this variable is an Integer, the LGR 4 entry is 8 here, where
                        ' CalculateRBDV uses 7.5.
                        If PlayDB.RB.LGRD = 1 Then
                            Select Case PlayDB.RB.LGR
                                Case Is = 4
                                    TempPADI = 8
                                Case Is = 5
                                    TempPADI = 9
                                Case Is = 6
                                    TempPADI = 11
                                Case Is = 7
                                    TempPADI = 13
                                Case Else
                                    TempPADI = 15
                            End Select
                        End If
                        RDYDS = (PlayDB.RB.RPG - (PlayDB.RB.RPGAdd / 2))
                        ' RPGS = 1 forces a token rate of 0.25 runs, whatever RPG holds.
                        If PlayDB.RB.RPGS = 1 Then
                            RDYDS = 0.25
                        End If
                        TempATYL = (PlayDB.RB.RatA * 2)
                        TempERRY = (7 - PlayDB.RB.RatTD)
                        TempWH = (7 - PlayDB.RB.WH) * 2
                        ' Average yards per carry on a 0–100 style scale divided by 100. Example:
                        ' BaseRat 2, TempPADI 6, RatA 1 gives ((2 + 6 + 6 + 2 + 7) × 20 + 50) /
                        ' 100 = 5.1.
                        TempAVGY = ((PlayDB.RB.BaseRat + 6 + TempPADI + TempATYL + 7) * 20 + 50) / 100
                        ' Yards above 3 per carry times 16 carries per rate unit, plus 10 per
                        ' point of (6 − RatTD), minus 20 per point by which TempWH falls short of
                        ' 4.
                        PYDS = PYDS + CSng(((TempAVGY - 3) * 16 * RDYDS) + ((TempERRY - 1) * 10) - ((4 - TempWH) * 20))
                    End If
                    ' Each red-zone point adds 200 yards before the scale-down.
                    PYDS = (PYDS + (PlayDB.QB.RZP * 200))
                    ' The division by 1000 keeps the rating small; only its position relative to
                    ' the mean matters later.
                    PYDS = PYDS / 1000
                    PlayDB.QB.DVP.Rat = CDbl((PYDS))

                    ' The threshold falls from 9 to 1 over the passes and never goes below 1.
                    Count = (10 - game)
                    If Count < 1 Then Count = 1

                    ' QBs at or under the threshold still keep the rating stored above; they are
                    ' only left out of the mean and deviation.
                    If PlayDB.QB.ATTS > Count Then
                        ReDim Preserve QBrat(UBound(QBrat) + 1)
                        QBrat(UBound(QBrat)) = CDbl(PYDS)
                        ADVP = ADVP + CDbl(PYDS)
                    End If
                End If
                PlayDB = Nothing
            Next
        Loop Until UBound(QBrat) > 0 Or game >= 9
        ' With an empty sample, DV and ADV for every QB are left exactly as they were.
        If UBound(QBrat) = 0 Then Exit Sub
        ' Because slot 0 is unused, UBound equals the number of sampled QBs.
        DVP = ADVP / UBound(QBrat)
        STDP = STDEV_Ave(QBrat)

        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.QB.IsQB = True Then
                ' Example: rating 1.2, mean 1.0, deviation 0.4 gives a z-score of 0.5 and a DV of
                ' 110 before AdjustQB.
                TempDev = ((PlayDB.QB.DVP.Rat - DVP) / STDP)
                PlayDB.QB.DVP.DV = CInt(Math.Round((100 + (TempDev * 20)) * glDraftOpt.AdjustQB, 0))
                PlayDB.QB.DVP.ADV = PlayDB.QB.DVP.DV
                ' The blend applies only when attempts are below QBMin and ADV is above 60, so
                ' weak short-sample QBs are never raised toward 60.
                If PlayDB.QB.ATTS < glDraftOpt.QBMin And PlayDB.QB.DVP.ADV > 60 Then
                    ' Attempt-weighted average of DV and 60. Example: QBMin 100, ATTS 40, DV 120
                    ' gives (4800 + 60 × 60) / 100 = 84.
                    PlayDB.QB.DVP.ADV = CInt(Math.Round(((PlayDB.QB.DVP.DV * PlayDB.QB.ATTS) + ((glDraftOpt.QBMin - PlayDB.QB.ATTS) * 60)) / glDraftOpt.QBMin, 0))
                End If
            End If

            PlayDB = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Rates running backs in three parts. The run rating RatR becomes DVR, the third-down rating
    ''' RatT becomes ADVR, and the receiving rating RatP becomes DVP. Each part uses its own sample,
    ''' mean and deviation; only DVR and DVP take AdjustRB. DV combines DVR and DVP in a 3:1 ratio,
    ''' and ADVR plays no part in it.
    ''' </summary>
    Public Sub CalculateRBDV()

        Dim temp As Integer
        Dim TempDevR As Integer, TempPADI As Single, TempATYL As Integer, TempERRY As Integer, TempAVGY As Single, TempFINL As Single, TempPYDS As Single
        Dim TempSUCR As Single, TempCATR As Single, TempAVGR As Single, TempWH As Integer

        ' LastR is the fixed number of carries per unit of run rate, matching the 16 used in the
        ' QB routine.
        Dim dblTempRunV() As Double, LastR As Single = 16, STDTg As Double
        Dim b As Integer, PlayDB As c_PlayersDB

        'calculate running DV
        'no return third down
        ReDim dblTempRunV(0)
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.RB.Pos > 0 Then
                'figure out Average Yds/ReturnAddjustments
                TempDevR = PlayDB.RB.LGRD
                ' TempPADI is Single here, so LGR 3 keeps 5.5 instead of rounding.
                TempPADI = ((50 + (PlayDB.RB.LGR * 20)) / 20)
                If PlayDB.RB.LGRD = 1 Then
                    Select Case PlayDB.RB.LGR
                        Case Is = 4
                            TempPADI = 7.5
                        Case Is = 5
                            TempPADI = 9
                        Case Is = 6
                            TempPADI = 11
                        Case Is = 7
                            TempPADI = 13
                        Case Else
                            TempPADI = 15
                    End Select
                End If
                ' The run rate here is RPG as it stands; the QB routine subtracts half of RPGAdd
                ' first.
                TempSUCR = PlayDB.RB.RPG
                If PlayDB.RB.RPGS = 1 Then
                    TempSUCR = 0.25
                End If
                TempATYL = (PlayDB.RB.RatA * 2)
                TempERRY = (7 - PlayDB.RB.RatTD)
                TempWH = (7 - PlayDB.RB.WH) * 2
                TempAVGY = ((PlayDB.RB.BaseRat + 6 + TempPADI + TempATYL + 7) * 20 + 50) / 100
                ' Example: TempAVGY 5.1 and rate 10 give (2.1 × 10 × 16) = 336 yards, before the
                ' RatTD and WH terms.
                TempPYDS = CSng(((TempAVGY - 3) * TempSUCR * LastR) + ((TempERRY - 1) * 10) - ((4 - TempWH) * 20))
                ' A Fumble flag of −1 is treated as a rating of 40, which makes the fumble
                ' adjustment below zero.
                If PlayDB.RB.Fumble = -1 Then
                    temp = 40
                Else
                    temp = PlayDB.RB.FumbRat
                End If
                ' Fumble penalty grows with the rating above 40 and with volume. Example: FumbRat
                ' 60, rate 10 gives 2 × 20 / 40 × 160 / 100 × −25 = −40. The result is held in an
                ' Integer.
                temp = CInt(2 * (temp - 40) / 40 * (TempSUCR * 16) / 100 * -25)
                TempPYDS = TempPYDS + temp
                ' A back with no carries rates 0, whatever the other terms added.
                If TempSUCR = 0 Then
                    TempPYDS = 0
                End If
                PlayDB.RB.DVP.RatR = TempPYDS
                ' Only backs with a rate above 3 enter the sample, so a few-carry back cannot drag
                ' down the mean.
                If TempSUCR > 3 Then
                    ReDim Preserve dblTempRunV(UBound(dblTempRunV) + 1)
                    dblTempRunV(UBound(dblTempRunV)) = TempPYDS
                    TempFINL += TempPYDS
                End If
            End If
            PlayDB = Nothing
        Next
        ' No guard for an empty sample here, unlike CalculateDVWR and CalculateQBDV.
        TempAVGR = (TempFINL / UBound(dblTempRunV))
        STDTg = STDEV_Ave(dblTempRunV)

        'calcuate seperate DVR value
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.RB.Pos > 0 Then
                TempSUCR = PlayDB.RB.RPG
                ' The test reads RPG directly, so a back with RPG 0 gets 40 even if RPGS would
                ' have set the rate to 0.25.
                If PlayDB.RB.RPG > 0 Then
                    TempCATR = ((PlayDB.RB.DVP.RatR - TempAVGR) / STDTg)
                    PlayDB.RB.DVP.DVR = CInt(Math.Round((100 + (TempCATR * 20)) * glDraftOpt.AdjustRB, 0))

                Else
                    PlayDB.RB.DVP.DVR = 40
                End If
            End If
            PlayDB = Nothing
        Next

        'calculate Trid Down Runing DVT

        ReDim dblTempRunV(0)
        ' The total and sample are reset so the third-down pass does not reuse the run figures.
        TempFINL = 0
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.RB.Pos > 0 Then
                'figure out Average Yds/ReturnAddjustments
                TempDevR = PlayDB.RB.LGRD
                TempPADI = ((50 + (PlayDB.RB.LGR * 20)) / 20)
                If PlayDB.RB.LGRD = 1 Then
                    Select Case PlayDB.RB.LGR
                        Case Is = 4
                            TempPADI = 7.5
                        Case Is = 5
                            TempPADI = 9
                        Case Is = 6
                            TempPADI = 11
                        Case Is = 7
                            TempPADI = 13
                        Case Else
                            TempPADI = 15
                    End Select
                End If
                TempSUCR = PlayDB.RB.RPG
                If PlayDB.RB.RPGS = 1 Then
                    TempSUCR = 0.25
                End If
                TempATYL = (PlayDB.RB.RatA * 2)
                TempERRY = (7 - PlayDB.RB.RatTD)
                TempWH = (7 - PlayDB.RB.WH) * 2
                ' The third-down version uses Rat instead of BaseRat + 6 and has no run-rate
                ' multiplier.
                TempAVGY = ((PlayDB.RB.Rat + TempPADI + TempATYL + 7) * 20 + 50) / 100
                ' Here the RatTD and WH terms weigh 1 and 2 yards per point, not 10 and 20, so the
                ' carry yardage dominates.
                TempPYDS = CSng(((TempAVGY - 3) * LastR) + ((TempERRY - 1) * 1) - ((4 - TempWH) * 2))
                If TempSUCR = 0 Then
                    TempPYDS = 0
                End If
                PlayDB.RB.DVP.RatT = TempPYDS
                If TempSUCR > 3 Then
                    ReDim Preserve dblTempRunV(UBound(dblTempRunV) + 1)
                    dblTempRunV(UBound(dblTempRunV)) = TempPYDS
                    TempFINL += TempPYDS
                End If
            End If
            PlayDB = Nothing
        Next
        TempAVGR = (TempFINL / UBound(dblTempRunV))
        STDTg = STDEV_Ave(dblTempRunV)

        'calcuate seperate DVT value
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.RB.Pos > 0 Then
                TempSUCR = PlayDB.RB.RPG
                If PlayDB.RB.RPG > 0 Then
                    TempCATR = ((PlayDB.RB.DVP.RatT - TempAVGR) / STDTg)
                    ' ADVR is the third-down DV and is not multiplied by AdjustRB.
                    PlayDB.RB.DVP.ADVR = CInt(Math.Round((100 + (TempCATR * 20)), 0))
                Else
                    PlayDB.RB.DVP.ADVR = 40
                End If
            End If
            PlayDB = Nothing
        Next

        'Calcuate DVP
        ReDim dblTempRunV(0)
        TempFINL = 0
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.RB.Pos > 0 Then
                'figure out Average Yds/ReturnAddjustments
                TempSUCR = (PlayDB.Rec.CPG - (PlayDB.Rec.CPGAdd / 2))
                If PlayDB.Rec.CPGS = 1 Then TempSUCR = 0.25
                TempPYDS = 100 + (PlayDB.Rec.PCRS * 10)
                ' A card with Yds(1) = 5 and Yds(0) = 3 is given an average of 6; any other card
                ' uses Yds(1).
                If PlayDB.Rec.Yds(1) = 5 And PlayDB.Rec.Yds(0) = 3 Then
                    TempAVGY = 6
                Else
                    TempAVGY = PlayDB.Rec.Yds(1)
                End If
                TempPYDS = TempPYDS + ((TempAVGY - 4) * 20)
                TempPYDS = TempPYDS + ((PlayDB.Rec.LGR - 5) * 2) + (PlayDB.Rec.YDSPM * 10) + ((8 - PlayDB.Rec.PRR) * 5)
                TempPYDS += (TempSUCR * 4)
                If TempSUCR = 0 Then
                    TempPYDS = 0
                End If
                PlayDB.RB.DVP.RatP = TempPYDS
                ' A back needs at least one catch per rate unit to join the receiving sample.
                If TempSUCR >= 1 Then
                    ReDim Preserve dblTempRunV(UBound(dblTempRunV) + 1)
                    dblTempRunV(UBound(dblTempRunV)) = TempPYDS
                    TempFINL += TempPYDS
                End If
            End If
            PlayDB = Nothing
        Next
        TempAVGR = (TempFINL / UBound(dblTempRunV))
        STDTg = STDEV_Ave(dblTempRunV)

        'calcuate seperate DVP2 value
        For b = 1 To glPlayersDB.Count - 1
            ' Besides DVP, this loop sets the final DV = (3 × DVR + DVP) / 4, rounded. Example:
            ' DVR 110 and DVP 90 give 420 / 4 = 105.
            PlayDB = glPlayersDB(b)
            If PlayDB.RB.Pos > 0 Then
                TempSUCR = (PlayDB.Rec.CPG - (PlayDB.Rec.CPGAdd / 2))
                If PlayDB.Rec.CPGS = 1 Then TempSUCR = 0.25
                ' A back with no receiving rate gets a DVP of 40, which still counts a quarter in
                ' DV.
                If TempSUCR > 0 Then
                    TempCATR = ((PlayDB.RB.DVP.RatP - TempAVGR) / STDTg)
                    PlayDB.RB.DVP.DVP = CInt(Math.Round((100 + (TempCATR * 20)) * glDraftOpt.AdjustRB, 0))
                Else
                    PlayDB.RB.DVP.DVP = 40
                End If
                'figure out DV
                PlayDB.RB.DVP.DV = CInt(Math.Round(((PlayDB.RB.DVP.DVR * 3) + PlayDB.RB.DVP.DVP) / 4, 0))
            End If
            PlayDB = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Rates the receivers whose Rec.Pos equals sPos and sets DVP and DV for them; ADV is not
    ''' written. The rating starts like the RB receiving rating in CalculateRBDV. It adds 20 when
    ''' PRR is below 3, plus an EAR bonus and a red-zone bonus. Only sPos 5 gets AdjustTE.
    ''' </summary>
    Public Sub CalculateDVWR(sPos As Integer)

        Dim TempAVGY As Single, TempFINL As Single, TempPYDS As Single
        Dim TempSUCR As Single, TempCATR As Single, TempAVGR As Single, STDTg As Double
        Dim DVRTD As Single, dblTempRecv() As Double, DVear As Single
        Dim b As Integer, PlayDB As c_PlayersDB

        ReDim dblTempRecv(0)
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.Rec.Pos = sPos Then

                'first DVP Number
                TempSUCR = (PlayDB.Rec.CPG - (PlayDB.Rec.CPGAdd / 2))
                If PlayDB.Rec.CPGS = 1 Then TempSUCR = 0.25

                ' Base of 100, plus 10 per PCRS point.
                TempPYDS = 100 + (PlayDB.Rec.PCRS * 10)
                If PlayDB.Rec.Yds(1) = 5 And PlayDB.Rec.Yds(0) = 3 Then
                    TempAVGY = 6
                Else
                    TempAVGY = PlayDB.Rec.Yds(1)
                End If
                TempPYDS = TempPYDS + ((TempAVGY - 4) * 20)
                TempPYDS = TempPYDS + ((PlayDB.Rec.LGR - 5) * 2) + (PlayDB.Rec.YDSPM * 10) + ((8 - PlayDB.Rec.PRR) * 5)
                TempPYDS = TempPYDS + (TempSUCR * 4)

                ' A PRR under 3 earns a flat 20 extra.
                If PlayDB.Rec.PRR < 3 Then
                    TempPYDS = TempPYDS + 20
                End If

                DVear = 0
                ' The EAR bonus is (5 − EARRat) / 2 × EARFreq. Example: EARRat 1, EARFreq 3 gives
                ' 6. A zero EARRat gives none.
                If PlayDB.Rec.EARRat > 0 Then
                    DVear = CSng(((5 - PlayDB.Rec.EARRat) / 2 * PlayDB.Rec.EARFreq))
                End If
                ' RZRat only decides whether a bonus applies; its size is 5 + 5 × RZPlus, e.g.
                ' RZPlus 2 gives 15.
                DVRTD = PlayDB.Rec.RZRat
                If DVRTD > 0 Then
                    DVRTD = CSng((5 + (PlayDB.Rec.RZPlus * 5)))
                End If

                TempPYDS = TempPYDS + DVear + DVRTD
                If TempSUCR = 0 Then
                    TempPYDS = 0
                End If
                PlayDB.Rec.DVP.RatP = TempPYDS

                If TempSUCR >= 1 Then
                    ReDim Preserve dblTempRecv(UBound(dblTempRecv) + 1)
                    dblTempRecv(UBound(dblTempRecv)) = TempPYDS
                    TempFINL += TempPYDS
                End If
            End If
            PlayDB = Nothing
        Next
        ' With no receiver of this position at a rate of 1 or more, the routine stops, and their
        ' DVP and DV keep their earlier values.
        If UBound(dblTempRecv) = 0 Then
            Exit Sub
        End If

        TempAVGR = (TempFINL / UBound(dblTempRecv))
        STDTg = STDEV_Ave(dblTempRecv)

        'calcuate seperate DVP2 value
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.Rec.Pos = sPos Then
                'first DVP Number
                TempSUCR = (PlayDB.Rec.CPG - (PlayDB.Rec.CPGAdd / 2))
                If PlayDB.Rec.CPGS = 1 Then TempSUCR = 0.25
                If TempSUCR > 0 Then
                    TempCATR = ((PlayDB.Rec.DVP.RatP - TempAVGR) / STDTg)
                    ' Position 5 is scaled by AdjustTE; other positions take the unscaled value.
                    If sPos = 5 Then
                        PlayDB.Rec.DVP.DVP = CInt(Math.Round((100 + (TempCATR * 20)) * glDraftOpt.AdjustTE, 0))
                    Else
                        PlayDB.Rec.DVP.DVP = CInt(Math.Round(100 + (TempCATR * 20), 0))
                    End If
                Else
                    PlayDB.Rec.DVP.DVP = 40
                End If
                ' DV is simply DVP for receivers, so CalculateDVCross sees this value.
                PlayDB.Rec.DVP.DV = PlayDB.Rec.DVP.DVP
            End If
            PlayDB = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Rates kickers from R30, XP and LNG into DVP.Rat, then sets DV and an attempt-blended ADV.
    ''' Every player with any field goal, kickoff or extra point attempts is rated and sampled, with
    ''' no volume cut.
    ''' </summary>
    Public Sub CalculateDVK()

        Dim STD As Single, ADT As Single, STDev As Double, dblTempKick() As Double, PDVP As Single
        Dim BaseYds As Single
        Dim b As Integer, PlayDB As c_PlayersDB

        ReDim dblTempKick(0)
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            ' Any kicking attempts at all admit the player, in both passes.
            If (PlayDB.K.BaseFG_Att + PlayDB.K.BaseKO_Att + PlayDB.K.BaseXP_Att) > 0 Then
                'first get performance rating for average kickoff yardage
                BaseYds = ((((9 * PlayDB.K.R30) / 10) + ((3 * PlayDB.K.XP) / 10)) + PlayDB.K.LNG - 49)
                ' BaseYds above is 0.9 × R30 + 0.3 × XP + LNG − 49. Example: R30 20, XP 30, LNG 50
                ' gives 18 + 9 + 1 = 28.
                ReDim Preserve dblTempKick(UBound(dblTempKick) + 1)
                dblTempKick(UBound(dblTempKick)) = CDbl(BaseYds)
                ADT += BaseYds
                PlayDB.K.DVP.Rat = CDbl(BaseYds)
            End If
            PlayDB = Nothing
        Next

        'second get average and ave. deviation for kickoff yardage
        STD = (ADT / UBound(dblTempKick))
        STDev = STDEV_Ave(dblTempKick)

        'finally, get Dv for k rating
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If (PlayDB.K.BaseFG_Att + PlayDB.K.BaseKO_Att + PlayDB.K.BaseXP_Att) > 0 Then
                PDVP = ((PlayDB.K.DVP.Rat - STD) / STDev)
                'now, calculate DV for kicking ability
                PlayDB.K.DVP.DV = CInt(Math.Round((100 + (PDVP * 20)) * glDraftOpt.AdjustK, 0))
                PlayDB.K.DVP.ADV = PlayDB.K.DVP.DV
                ' The blend toward 60 uses field goal attempts only, against glDraftOpt.KMin, with
                ' the same formula as the QB ADV.
                If PlayDB.K.BaseFG_Att < glDraftOpt.KMin And PlayDB.K.DVP.ADV > 60 Then
                    PlayDB.K.DVP.ADV = CInt(Math.Round(((PlayDB.K.DVP.DV * PlayDB.K.BaseFG_Att) + ((glDraftOpt.KMin - PlayDB.K.BaseFG_Att) * 60)) / glDraftOpt.KMin, 0))
                End If
            End If
            PlayDB = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Rates punters from Rating, LG and Blk into DVP.Rat as a punt-distance figure, then sets DV
    ''' and an ADV blended on punt attempts. Every player with punt attempts is sampled.
    ''' </summary>
    Public Sub CalculateDVP()

        Dim STD As Single, ADT As Single, STDev As Double, dblTempP() As Double, Tmpp As Single, PDVP As Single
        Dim BaseYds As Single
        Dim b As Integer, PlayDB As c_PlayersDB

        'first, Get DVP
        ReDim dblTempP(0)
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.P.BaseP_Att > 0 Then
                ' A Blk of 0 means no block penalty. A positive Blk gives (Blk − 101) × 120, e.g.
                ' Blk 96 gives −600, which is −6 yards after the division below.
                If PlayDB.P.Blk = 0 Then Tmpp = 0
                If PlayDB.P.Blk > 0 Then Tmpp = (PlayDB.P.Blk - 101) * 120
                ' Example: Rating 5, LG 2, no blocks gives (3410 + 500 + 100) / 100 = 40.1.
                BaseYds = (((3410 + (PlayDB.P.Rating * 100)) + (PlayDB.P.LG * 50)) + Tmpp) / 100

                ReDim Preserve dblTempP(UBound(dblTempP) + 1)
                dblTempP(UBound(dblTempP)) = CDbl(BaseYds)
                ADT += BaseYds
                PlayDB.P.DVP.Rat = BaseYds
            End If
            PlayDB = Nothing
        Next

        'second get average and ave. deviation for punt distance
        STD = (ADT / UBound(dblTempP))
        STDev = STDEV_Ave(dblTempP)

        'finally, get Dv for P rating
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.P.BaseP_Att > 0 Then
                PDVP = ((PlayDB.P.DVP.Rat - STD) / STDev)
                PlayDB.P.DVP.DV = CInt(Math.Round((100 + (PDVP * 20)) * glDraftOpt.AdjustP, 0))
                PlayDB.P.DVP.ADV = PlayDB.P.DVP.DV
                ' ADV is pulled toward 60 when punt attempts are below glDraftOpt.PMin, weighted
                ' by attempts.
                If PlayDB.P.BaseP_Att < glDraftOpt.PMin And PlayDB.P.DVP.ADV > 60 Then
                    PlayDB.P.DVP.ADV = CInt(Math.Round(((PlayDB.P.DVP.DV * PlayDB.P.BaseP_Att) + ((glDraftOpt.PMin - PlayDB.P.BaseP_Att) * 60)) / glDraftOpt.PMin, 0))
                End If
            End If
            PlayDB = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Rates kick returners from Rat, a long-gain value looked up in a fixed table, and a touchdown
    ''' bonus. Each player with kick returns is sampled, and each gets DV and ADV from the shared
    ''' z-score and attempt-blend formulas.
    ''' </summary>
    Public Sub CalculateDVKR()

        Dim STD As Single, ADT As Single, STDev As Double, dblTempKR() As Double, PDVP As Single
        Dim BaseYds As Single, SKRDVA As Integer, TDA As Integer
        Dim b As Integer, PlayDB As c_PlayersDB


        'first get average and Ave. Deviation for Kick ruturn distance Rating
        ReDim dblTempKR(0)
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.KR.BaseKR_Att > 0 Then
                ' Mid picks the four-character field numbered LGR, counting from 0, out of one of
                ' two tables chosen by LGRD; Val turns it into a number. Each table holds ten
                ' fields, so LGR is expected to lie between 0 and 9.
                If PlayDB.KR.LGRD <> 0 Then

                    SKRDVA = Val(Mid("0000000000000000077008800990111013051475", 1 + (PlayDB.KR.LGR * 4), 4))
                Else
                    SKRDVA = Val(Mid("0210031005100570067007500790092010001120", 1 + (PlayDB.KR.LGR * 4), 4))
                End If
                TDA = 0
                ' Only returns beyond 3 touchdowns count, at 70 per extra touchdown.
                If PlayDB.KR.TD > 3 Then
                    TDA = (PlayDB.KR.TD - 3) * 70
                End If

                ' Everything is in hundredths before the division, so each Rat point adds 1 yard
                ' and each extra touchdown 0.7 yards.
                BaseYds = (((780 + (PlayDB.KR.Rat * 100)) + SKRDVA + TDA) / 100)
                ReDim Preserve dblTempKR(UBound(dblTempKR) + 1)
                dblTempKR(UBound(dblTempKR)) = CDbl(BaseYds)
                ADT += BaseYds
                PlayDB.KR.DVP.Rat = CDbl(BaseYds)
            End If
            PlayDB = Nothing
        Next

        'second get average and ave. deviation for kick return yardage
        STD = (ADT / UBound(dblTempKR))
        STDev = STDEV_Ave(dblTempKR)

        'finally, get Dv for KR rating
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.KR.BaseKR_Att > 0 Then
                PDVP = ((PlayDB.KR.DVP.Rat - STD) / STDev)
                PlayDB.KR.DVP.DV = CInt(Math.Round((100 + (PDVP * 20)) * glDraftOpt.AdjustKR, 0))
                PlayDB.KR.DVP.ADV = PlayDB.KR.DVP.DV
                ' ADV is blended toward 60 when return attempts are below glDraftOpt.KRMin.
                If PlayDB.KR.BaseKR_Att < glDraftOpt.KRMin And PlayDB.KR.DVP.ADV > 60 Then
                    PlayDB.KR.DVP.ADV = CInt(Math.Round(((PlayDB.KR.DVP.DV * PlayDB.KR.BaseKR_Att) + ((glDraftOpt.KRMin - PlayDB.KR.BaseKR_Att) * 60)) / glDraftOpt.KRMin, 0))
                End If
            End If
            PlayDB = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Rates punt returners like CalculateDVKR, using its own lookup tables and a 25-per-touchdown
    ''' bonus. The rating is scaled by the card's fc value over 10. DV and ADV follow the shared
    ''' formulas, with the blend threshold glDraftOpt.PRMin.
    ''' </summary>
    Public Sub CalculateDVPR()
        Dim STD As Single, ADT As Single, STDev As Double, dblTempPR() As Double, PDVP As Single
        Dim BaseYds As Single, SKRDVA As Integer, TDA As Integer
        Dim b As Integer, PlayDB As c_PlayersDB

        'first get average and Ave. Deviation for Punt ruturn distance Rating
        ReDim dblTempPR(0)
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.PR.BasePR_Att > 0 Then
                If PlayDB.PR.LGRD <> 0 Then

                    ' Same Mid lookup as the kick-return routine: the field numbered LGR, counting
                    ' from 0, taken from the table chosen by LGRD.
                    SKRDVA = Val(Mid("0000000000000490061007600910103011101110", 1 + (PlayDB.PR.LGR * 4), 4))
                Else
                    SKRDVA = Val(Mid("0090019003100410051006100710083009300990", 1 + (PlayDB.PR.LGR * 4), 4))
                End If
                ' Every punt-return touchdown counts, unlike kick returns where only those beyond
                ' 3 do.
                TDA = PlayDB.PR.TD * 25
                ' fc scales the whole rating: fc 10 leaves it unchanged and fc 5 halves it.
                BaseYds = (((-100 + (PlayDB.PR.Rat * 100)) + SKRDVA + TDA) / 100) * PlayDB.PR.fc / 10

                ReDim Preserve dblTempPR(UBound(dblTempPR) + 1)
                dblTempPR(UBound(dblTempPR)) = CDbl(BaseYds)
                ADT += BaseYds
                PlayDB.PR.DVP.Rat = CDbl(BaseYds)
            End If
            PlayDB = Nothing
        Next

        'second get average and ave. deviation for punt return yardage
        STD = (ADT / UBound(dblTempPR))
        STDev = STDEV_Ave(dblTempPR)

        'finally, get Dv for PR rating
        For b = 1 To glPlayersDB.Count - 1
            PlayDB = glPlayersDB(b)
            If PlayDB.PR.BasePR_Att > 0 Then
                PDVP = ((PlayDB.PR.DVP.Rat - STD) / STDev)
                PlayDB.PR.DVP.DV = CInt(Math.Round((100 + (PDVP * 20)) * glDraftOpt.AdjustPR, 0))
                PlayDB.PR.DVP.ADV = PlayDB.PR.DVP.DV
                ' ADV is pulled toward 60 when punt-return attempts are below glDraftOpt.PRMin.
                If PlayDB.PR.BasePR_Att < glDraftOpt.PRMin And PlayDB.PR.DVP.ADV > 60 Then
                    PlayDB.PR.DVP.ADV = CInt(Math.Round(((PlayDB.PR.DVP.DV * PlayDB.PR.BasePR_Att) + ((glDraftOpt.PRMin - PlayDB.PR.BasePR_Att) * 60)) / glDraftOpt.PRMin, 0))
                End If
            End If
            PlayDB = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Rates defensive-card players who have an offensive line position, using run blocking
    ''' (RunOff) and pass blocking (PROff). Each skill is blended toward a lower fill-in value in
    ''' proportion to the injury rating, then turned into DVR and DVP with AdjustOL. DV is their
    ''' average.
    ''' </summary>
    Public Sub CalculateDVOL()

        Dim OLrat() As Double, ADVP As Single, STDP As Double, DVP As Single
        Dim TempCATR As Single
        Dim TempDevS As Single, PosATTS As Integer, InjR As Integer
        Dim TempOLRat As Single
        Dim b As Integer, PlayDefDB As c_PlayersDefDB
        ReDim OLrat(0)

        ' PVGames is the number of games the blend is weighted over; it is never taken as less
        ' than 12.
        PosATTS = glSeasonOpt.PVGames
        If PosATTS < 12 Then PosATTS = 12

        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.OffPos > 0 Then
                InjR = PlayDefDB.InjRat
                ' Linemen rated under 5 in both skills get no injury blend; they are also kept out
                ' of the sample below.
                If PlayDefDB.Def.RunOff < 5 And PlayDefDB.Def.PROff < 5 Then InjR = 0
                ' The fill-in rating for missed games is glDraftOpt.Min, or half a point below the
                ' player's own rating when that is lower, so an injury never raises a rating.
                TempDevS = glDraftOpt.Min
                If PlayDefDB.Def.RunOff < TempDevS Then TempDevS = CSng(PlayDefDB.Def.RunOff - 0.5)
                ' Games-weighted mix. Example: RunOff 8, 16 games, InjR 4, Min 5 gives (8 × 12 + 5
                ' × 4) / 16 = 7.25.
                TempOLRat = ((PlayDefDB.Def.RunOff * (PosATTS - InjR)) + (TempDevS * InjR)) / PosATTS
                ' A lineman rated above 4 in either skill joins both the run and the pass sample.
                If PlayDefDB.Def.RunOff > 4 Or PlayDefDB.Def.PROff > 4 Then
                    ReDim Preserve OLrat(UBound(OLrat) + 1)
                    OLrat(UBound(OLrat)) = CDbl(TempOLRat)
                    ADVP = ADVP + CDbl(TempOLRat)
                End If

                PlayDefDB.Def.DVPO.RatR = TempOLRat
            End If
            PlayDefDB = Nothing
        Next
        ' No empty-sample guard; UBound is the number of sampled linemen.
        DVP = ADVP / UBound(OLrat)
        STDP = STDEV_Ave(OLrat)

        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.OffPos > 0 Then
                TempCATR = ((PlayDefDB.Def.DVPO.RatR - DVP) / STDP)
                PlayDefDB.Def.DVPO.DVR = CInt(Math.Round((100 + (TempCATR * 20)) * glDraftOpt.AdjustOL, 0))

            End If
            PlayDefDB = Nothing
        Next

        ' The total and sample are reset so the pass-blocking statistics start fresh.
        ADVP = 0
        ReDim OLrat(0)
        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.OffPos > 0 Then
                InjR = PlayDefDB.InjRat
                If PlayDefDB.Def.RunOff < 5 And PlayDefDB.Def.PROff < 5 Then InjR = 0
                TempDevS = glDraftOpt.Min
                If PlayDefDB.Def.PROff < TempDevS Then TempDevS = CSng(PlayDefDB.Def.PROff - 0.5)
                TempOLRat = ((PlayDefDB.Def.PROff * (PosATTS - InjR)) + (TempDevS * InjR)) / PosATTS
                If PlayDefDB.Def.RunOff > 4 Or PlayDefDB.Def.PROff > 4 Then
                    ReDim Preserve OLrat(UBound(OLrat) + 1)
                    OLrat(UBound(OLrat)) = CDbl(TempOLRat)
                    ADVP = ADVP + CDbl(TempOLRat)
                End If

                PlayDefDB.Def.DVPO.RatP = TempOLRat

            End If
            PlayDefDB = Nothing
        Next
        DVP = ADVP / UBound(OLrat)
        STDP = STDEV_Ave(OLrat)

        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.OffPos > 0 Then
                TempCATR = ((PlayDefDB.Def.DVPO.RatP - DVP) / STDP)
                PlayDefDB.Def.DVPO.DVP = CInt(Math.Round((100 + (TempCATR * 20)) * glDraftOpt.AdjustOL, 0))
                ' Equal mix of the two blocking DVs, rounded to even. Example: 105 and 96 give
                ' 100.5, which becomes 100.
                PlayDefDB.Def.DVPO.DV = CInt(Math.Round((PlayDefDB.Def.DVPO.DVP + PlayDefDB.Def.DVPO.DVR) / 2, 0))
            End If
            PlayDefDB = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Rates defensive linemen (DefPos 16 to 17) on run defence and pass rush. Both are
    ''' injury-adjusted and turned into z-scores stored back in RatR and RatP. They are combined 2:3
    ''' into DV with AdjustDL, and the adjusted IntDef is added on top.
    ''' </summary>
    Public Sub CalculateDVDL()
        Dim DLrat() As Double, ADVP As Single, STDP As Double, DVP As Single
        Dim TempCATR As Single, TempCATMP As Single
        Dim TempDevS As Single, TempInDevS As Integer, PosATTS As Integer, InjR As Integer
        Dim b As Integer, PlayDefDB As c_PlayersDefDB
        ReDim DLrat(0)

        PosATTS = glSeasonOpt.PVGames
        If PosATTS < 12 Then PosATTS = 12

        'first get Run Def Rating, STD and STD DeV.
        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            ' DefPos 15 to 17 counts as the line here; CalculateDVLB starts at 18.
            If PlayDefDB.Def.DefPos > 14 And PlayDefDB.Def.DefPos < 18 Then
                InjR = PlayDefDB.InjRat
                ' A lineman under 5 in run, sack and interception ratings gets no injury blend,
                ' and joins no sample.
                If PlayDefDB.Def.RunDef < 5 And PlayDefDB.Def.SackDef < 5 And PlayDefDB.Def.IntDef < 5 Then InjR = 0
                TempDevS = glDraftOpt.Min
                If PlayDefDB.Def.RunDef < TempDevS Then TempDevS = CSng(PlayDefDB.Def.RunDef - 0.5)
                ' TempDevS is reused: after this line it holds the blended run rating, not the
                ' fill-in value.
                TempDevS = ((PlayDefDB.Def.RunDef * (PosATTS - InjR)) + (TempDevS * InjR)) / PosATTS
                ' IntDef is scaled by the healthy share and truncated into an Integer, rounding to
                ' even. Example: IntDef 6, 12 games, InjR 3 gives 4.5, which becomes 4.
                TempInDevS = ((PlayDefDB.Def.IntDef * (PosATTS - InjR)) / PosATTS)
                If PlayDefDB.Def.RunDef > 4 Or PlayDefDB.Def.SackDef > 4 Or PlayDefDB.Def.IntDef > 4 Then
                    ReDim Preserve DLrat(UBound(DLrat) + 1)
                    DLrat(UBound(DLrat)) = CDbl(TempDevS)
                    ADVP = ADVP + CDbl(TempDevS)
                End If

                PlayDefDB.Def.DVPD.RatR = CDbl(TempDevS)
                ' Rat holds the adjusted interception figure until the last loop adds it to DV.
                PlayDefDB.Def.DVPD.Rat = CDbl(TempInDevS)
            End If

            PlayDefDB = Nothing
        Next
        DVP = ADVP / UBound(DLrat)
        STDP = STDEV_Ave(DLrat)


        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 14 And PlayDefDB.Def.DefPos < 18 Then
                TempCATR = ((PlayDefDB.Def.DVPD.RatR - DVP) / STDP)
                ' RatR is overwritten with the z-score, so the final DV loop reads a z-score, not
                ' the raw rating.
                PlayDefDB.Def.DVPD.RatR = TempCATR
            End If
            PlayDefDB = Nothing
        Next

        'next, get pass Def Rating, STD and STD dev.
        ADVP = 0
        ReDim DLrat(0)
        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 14 And PlayDefDB.Def.DefPos < 18 Then
                InjR = PlayDefDB.InjRat
                If PlayDefDB.Def.RunDef < 5 And PlayDefDB.Def.SackDef < 5 And PlayDefDB.Def.IntDef < 5 Then InjR = 0
                ' The sack rating is only reduced by the healthy share; it has no fill-in term,
                ' unlike run defence.
                TempCATMP = ((PlayDefDB.Def.SackDef * (PosATTS - InjR)) / PosATTS)
                If PlayDefDB.Def.RunDef > 4 Or PlayDefDB.Def.SackDef > 4 Or PlayDefDB.Def.IntDef > 4 Then
                    ReDim Preserve DLrat(UBound(DLrat) + 1)
                    DLrat(UBound(DLrat)) = CDbl(TempCATMP)
                    ADVP = ADVP + CDbl(TempCATMP)
                End If

                PlayDefDB.Def.DVPD.RatP = CDbl(TempCATMP)
            End If
            PlayDefDB = Nothing
        Next
        DVP = ADVP / UBound(DLrat)
        STDP = STDEV_Ave(DLrat)


        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 14 And PlayDefDB.Def.DefPos < 18 Then
                TempCATR = ((PlayDefDB.Def.DVPD.RatP - DVP) / STDP)
                PlayDefDB.Def.DVPD.RatP = TempCATR
                ' z-scores weighted 2 for run and 3 for sacks. Example: run 0.5 and sack 1.0 give
                ' (1 + 3) / 5 = 0.8, so DV is 116 before AdjustDL.
                PlayDefDB.Def.DVPD.DV = CInt(Math.Round((100 + (((PlayDefDB.Def.DVPD.RatR * 2) + (PlayDefDB.Def.DVPD.RatP * 3)) / 5 * 20)) * glDraftOpt.AdjustDL, 0))
                ' The interception figure is added in raw points after scaling, so AdjustDL does
                ' not touch it.
                PlayDefDB.Def.DVPD.DV = CInt(PlayDefDB.Def.DVPD.DV + PlayDefDB.Def.DVPD.Rat)
            End If

            PlayDefDB = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Rates linebackers (DefPos 18 and 19) on four skills: run defence, pass coverage, sacks and
    ''' interceptions. Each gets its own sample and z-score, stored in RatR, RatP, RatT and Rat. DV
    ''' is 100 plus 20 times their plain average, times AdjustLB. Rat serves as scratch space: each
    ''' pass writes the raw skill there and the next loop replaces it with the z-score.
    ''' </summary>
    Public Sub CalculateDVLB()
        Dim LBrat() As Double, ADVP As Single, STDP As Double, DVP As Single
        Dim TempCATR As Single, TempCATMP As Single
        Dim TempDevS As Single, TempDevP As Single, PosATTS As Integer, InjR As Integer
        Dim TempPCDEFRaT As Single, TempTDRat As Single
        Dim b As Integer, PlayDefDB As c_PlayersDefDB
        ReDim LBrat(0)

        PosATTS = glSeasonOpt.PVGames
        ' When PVGames is under 12, linebackers use 16 games, not the 12 used for linemen.
        If PosATTS < 12 Then PosATTS = 16

        'first get Run Def Rating, STD and STD DeV.
        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 17 And PlayDefDB.Def.DefPos < 20 Then
                InjR = PlayDefDB.InjRat
                ' The injury blend is dropped only when all four skills are below 5.
                If PlayDefDB.Def.RunDef < 5 And PlayDefDB.Def.SackDef < 5 And PlayDefDB.Def.IntDef < 5 And PlayDefDB.Def.PCDef < 5 Then InjR = 0
                TempDevS = glDraftOpt.Min
                If PlayDefDB.Def.RunDef < TempDevS Then TempDevS = CSng(PlayDefDB.Def.RunDef - 0.5)
                TempDevS = ((PlayDefDB.Def.RunDef * (PosATTS - InjR)) + (TempDevS * InjR)) / PosATTS
                ' A linebacker above 4 in any of the four skills joins every one of the four
                ' samples, so all four share the same members.
                If PlayDefDB.Def.RunDef > 4 Or PlayDefDB.Def.PCDef > 4 Or PlayDefDB.Def.SackDef > 4 Or PlayDefDB.Def.IntDef > 4 Then
                    ReDim Preserve LBrat(UBound(LBrat) + 1)
                    LBrat(UBound(LBrat)) = CDbl(TempDevS)
                    ADVP = ADVP + CDbl(TempDevS)
                End If
                ' Rat holds the raw run rating only until the next loop turns it into RatR.
                PlayDefDB.Def.DVPD.Rat = CDbl(TempDevS)
            End If
            PlayDefDB = Nothing
        Next
        DVP = ADVP / UBound(LBrat)
        STDP = STDEV_Ave(LBrat)

        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 17 And PlayDefDB.Def.DefPos < 20 Then
                TempCATR = ((PlayDefDB.Def.DVPD.Rat - DVP) / STDP)
                PlayDefDB.Def.DVPD.RatR = TempCATR
            End If
            PlayDefDB = Nothing
        Next

        'next, get Pass Coverage Rating, STD and STD DeV.
        ADVP = 0
        ReDim LBrat(0)
        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 17 And PlayDefDB.Def.DefPos < 20 Then
                InjR = PlayDefDB.InjRat
                If PlayDefDB.Def.RunDef < 5 And PlayDefDB.Def.SackDef < 5 And PlayDefDB.Def.IntDef < 5 And PlayDefDB.Def.PCDef < 5 Then InjR = 0
                TempDevP = glDraftOpt.Min
                If PlayDefDB.Def.PCDef < TempDevP Then TempDevP = CSng(PlayDefDB.Def.PCDef - 0.5)
                TempPCDEFRaT = ((PlayDefDB.Def.PCDef * (PosATTS - InjR)) + (TempDevP * InjR)) / PosATTS
                If PlayDefDB.Def.RunDef > 4 Or PlayDefDB.Def.PCDef > 4 Or PlayDefDB.Def.SackDef > 4 Or PlayDefDB.Def.IntDef > 4 Then
                    ReDim Preserve LBrat(UBound(LBrat) + 1)
                    LBrat(UBound(LBrat)) = CDbl(TempPCDEFRaT)
                    ADVP = ADVP + CDbl(TempPCDEFRaT)
                End If
                ' Rat now holds the raw pass-coverage rating, replaced by the z-score in RatP just
                ' below.
                PlayDefDB.Def.DVPD.Rat = CDbl(TempPCDEFRaT)
            End If

            PlayDefDB = Nothing
        Next
        DVP = ADVP / UBound(LBrat)
        STDP = STDEV_Ave(LBrat)

        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 17 And PlayDefDB.Def.DefPos < 20 Then
                TempCATR = ((PlayDefDB.Def.DVPD.Rat - DVP) / STDP)
                PlayDefDB.Def.DVPD.RatP = TempCATR
            End If

            PlayDefDB = Nothing
        Next

        'then get Sack Rating, STD and STD DeV.
        ADVP = 0
        ReDim LBrat(0)
        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 17 And PlayDefDB.Def.DefPos < 20 Then
                InjR = PlayDefDB.InjRat
                If PlayDefDB.Def.RunDef < 5 And PlayDefDB.Def.SackDef < 5 And PlayDefDB.Def.IntDef < 5 And PlayDefDB.Def.PCDef < 5 Then InjR = 0
                ' Sacks are only reduced by the healthy share, with no fill-in term.
                TempCATMP = ((PlayDefDB.Def.SackDef * (PosATTS - InjR)) / PosATTS)
                If PlayDefDB.Def.RunDef > 4 Or PlayDefDB.Def.PCDef > 4 Or PlayDefDB.Def.SackDef > 4 Or PlayDefDB.Def.IntDef > 4 Then
                    ReDim Preserve LBrat(UBound(LBrat) + 1)
                    LBrat(UBound(LBrat)) = CDbl(TempCATMP)
                    ADVP = ADVP + CDbl(TempCATMP)
                End If
                PlayDefDB.Def.DVPD.Rat = CDbl(TempCATMP)
            End If

            PlayDefDB = Nothing
        Next
        DVP = ADVP / UBound(LBrat)
        STDP = STDEV_Ave(LBrat)

        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 17 And PlayDefDB.Def.DefPos < 20 Then
                TempCATR = ((PlayDefDB.Def.DVPD.Rat - DVP) / STDP)
                PlayDefDB.Def.DVPD.RatT = TempCATR
            End If

            PlayDefDB = Nothing
        Next

        'then get Ints Rating, STD and STD DeV.
        ADVP = 0
        ReDim LBrat(0)
        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 17 And PlayDefDB.Def.DefPos < 20 Then
                InjR = PlayDefDB.InjRat
                If PlayDefDB.Def.RunDef < 5 And PlayDefDB.Def.SackDef < 5 And PlayDefDB.Def.IntDef < 5 And PlayDefDB.Def.PCDef < 5 Then InjR = 0
                ' Interceptions are handled the same way as sacks: only reduced by the healthy
                ' share.
                TempTDRat = ((PlayDefDB.Def.IntDef * (PosATTS - InjR)) / PosATTS)
                If PlayDefDB.Def.RunDef > 4 Or PlayDefDB.Def.PCDef > 4 Or PlayDefDB.Def.SackDef > 4 Or PlayDefDB.Def.IntDef > 4 Then
                    ReDim Preserve LBrat(UBound(LBrat) + 1)
                    LBrat(UBound(LBrat)) = CDbl(TempTDRat)
                    ADVP = ADVP + CDbl(TempTDRat)
                End If
                PlayDefDB.Def.DVPD.Rat = CDbl(TempTDRat)
            End If

            PlayDefDB = Nothing
        Next
        DVP = ADVP / UBound(LBrat)
        STDP = STDEV_Ave(LBrat)

        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 17 And PlayDefDB.Def.DefPos < 20 Then
                TempCATR = ((PlayDefDB.Def.DVPD.Rat - DVP) / STDP)
                ' Rat ends as the interception z-score, the last of the four inputs to DV.
                PlayDefDB.Def.DVPD.Rat = TempCATR
                ' Example: z-scores 1, 0, 0.5 and −0.5 average 0.25, so DV is 105 before AdjustLB.
                PlayDefDB.Def.DVPD.DV = CInt(Math.Round((100 + ((PlayDefDB.Def.DVPD.RatR + PlayDefDB.Def.DVPD.RatP + PlayDefDB.Def.DVPD.RatT + PlayDefDB.Def.DVPD.Rat) / 4 * 20)) * glDraftOpt.AdjustLB, 0))
            End If

            PlayDefDB = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Rates defensive backs (DefPos 21 to 27) on PCDef, MPCDef, LPCDef and IntDef. Each is
    ''' injury-adjusted, has its own sample and z-score, and is stored in RatR, RatP, RatT and Rat.
    ''' The final DV weights RatR by 3, RatT by 2 and Rat by 4 over 9, times AdjustDB.
    ''' </summary>
    Public Sub CalculateDVDB()
        Dim DBrat() As Double, ADVP As Single, STDP As Double, DVP As Single
        Dim TempCATR As Single
        Dim TempDevP As Single, PosATTS As Integer, InjR As Integer
        Dim TempPCDEFRaT As Single, TempTDRat As Single
        Dim b As Integer, PlayDefDB As c_PlayersDefDB
        ReDim DBrat(0)

        PosATTS = glSeasonOpt.PVGames
        ' As for linebackers, fewer than 12 PVGames means 16 games are used.
        If PosATTS < 12 Then PosATTS = 16

        'Get Deep Pass Cov Rating, STD and STD DeV.
        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 20 And PlayDefDB.Def.DefPos < 28 Then
                InjR = PlayDefDB.InjRat
                ' The injury blend is dropped only when all five coverage, sack and interception
                ' ratings are below 5.
                If PlayDefDB.Def.MPCDef < 5 And PlayDefDB.Def.LPCDef < 5 And PlayDefDB.Def.SackDef < 5 And PlayDefDB.Def.IntDef < 5 And PlayDefDB.Def.PCDef < 5 Then InjR = 0
                TempDevP = glDraftOpt.Min
                If PlayDefDB.Def.PCDef < TempDevP Then TempDevP = CSng(PlayDefDB.Def.PCDef - 0.5)
                TempPCDEFRaT = ((PlayDefDB.Def.PCDef * (PosATTS - InjR)) + (TempDevP * InjR)) / PosATTS
                ' The sample test does not look at MPCDef, so a back strong only in that skill
                ' stays out of every sample.
                If PlayDefDB.Def.LPCDef > 4 Or PlayDefDB.Def.PCDef > 4 Or PlayDefDB.Def.SackDef > 4 Or PlayDefDB.Def.IntDef > 4 Then
                    ReDim Preserve DBrat(UBound(DBrat) + 1)
                    DBrat(UBound(DBrat)) = CDbl(TempPCDEFRaT)
                    ADVP = ADVP + CDbl(TempPCDEFRaT)
                End If
                PlayDefDB.Def.DVPD.Rat = CDbl(TempPCDEFRaT)
            End If

            PlayDefDB = Nothing
        Next
        DVP = ADVP / UBound(DBrat)
        STDP = STDEV_Ave(DBrat)

        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 20 And PlayDefDB.Def.DefPos < 28 Then
                TempCATR = ((PlayDefDB.Def.DVPD.Rat - DVP) / STDP)
                ' RatR takes the PCDef z-score; Rat is free for the next skill.
                PlayDefDB.Def.DVPD.RatR = TempCATR
            End If

            PlayDefDB = Nothing
        Next

        'Get Med Pass Cov Rating, STD and STD DeV.
        ADVP = 0
        ReDim DBrat(0)
        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 20 And PlayDefDB.Def.DefPos < 28 Then
                InjR = PlayDefDB.InjRat
                If PlayDefDB.Def.MPCDef < 5 And PlayDefDB.Def.LPCDef < 5 And PlayDefDB.Def.SackDef < 5 And PlayDefDB.Def.IntDef < 5 And PlayDefDB.Def.PCDef < 5 Then InjR = 0
                TempDevP = glDraftOpt.Min
                If PlayDefDB.Def.MPCDef < TempDevP Then TempDevP = CSng(PlayDefDB.Def.MPCDef - 0.5)
                TempPCDEFRaT = ((PlayDefDB.Def.MPCDef * (PosATTS - InjR)) + (TempDevP * InjR)) / PosATTS
                If PlayDefDB.Def.LPCDef > 4 Or PlayDefDB.Def.PCDef > 4 Or PlayDefDB.Def.SackDef > 4 Or PlayDefDB.Def.IntDef > 4 Then
                    ReDim Preserve DBrat(UBound(DBrat) + 1)
                    DBrat(UBound(DBrat)) = CDbl(TempPCDEFRaT)
                    ADVP = ADVP + CDbl(TempPCDEFRaT)
                End If
                PlayDefDB.Def.DVPD.Rat = CDbl(TempPCDEFRaT)
            End If

            PlayDefDB = Nothing
        Next
        DVP = ADVP / UBound(DBrat)
        STDP = STDEV_Ave(DBrat)

        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 20 And PlayDefDB.Def.DefPos < 28 Then
                TempCATR = ((PlayDefDB.Def.DVPD.Rat - DVP) / STDP)
                PlayDefDB.Def.DVPD.RatP = TempCATR
            End If

            PlayDefDB = Nothing
        Next


        'Get Low Pass Cov Rating, STD and STD DeV.
        ADVP = 0
        ReDim DBrat(0)
        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 20 And PlayDefDB.Def.DefPos < 28 Then
                InjR = PlayDefDB.InjRat
                If PlayDefDB.Def.MPCDef < 5 And PlayDefDB.Def.LPCDef < 5 And PlayDefDB.Def.SackDef < 5 And PlayDefDB.Def.IntDef < 5 And PlayDefDB.Def.PCDef < 5 Then InjR = 0
                TempDevP = glDraftOpt.Min
                If PlayDefDB.Def.LPCDef < TempDevP Then TempDevP = CSng(PlayDefDB.Def.LPCDef - 0.5)
                TempPCDEFRaT = ((PlayDefDB.Def.LPCDef * (PosATTS - InjR)) + (TempDevP * InjR)) / PosATTS
                If PlayDefDB.Def.LPCDef > 4 Or PlayDefDB.Def.PCDef > 4 Or PlayDefDB.Def.SackDef > 4 Or PlayDefDB.Def.IntDef > 4 Then
                    ReDim Preserve DBrat(UBound(DBrat) + 1)
                    DBrat(UBound(DBrat)) = CDbl(TempPCDEFRaT)
                    ADVP = ADVP + CDbl(TempPCDEFRaT)
                End If
                PlayDefDB.Def.DVPD.Rat = CDbl(TempPCDEFRaT)
            End If

            PlayDefDB = Nothing
        Next
        DVP = ADVP / UBound(DBrat)
        STDP = STDEV_Ave(DBrat)

        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 20 And PlayDefDB.Def.DefPos < 28 Then
                TempCATR = ((PlayDefDB.Def.DVPD.Rat - DVP) / STDP)
                PlayDefDB.Def.DVPD.RatT = TempCATR
            End If

            PlayDefDB = Nothing
        Next

        'then get Ints Rating, STD and STD DeV.
        ADVP = 0
        ReDim DBrat(0)
        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 20 And PlayDefDB.Def.DefPos < 28 Then
                InjR = PlayDefDB.InjRat
                If PlayDefDB.Def.MPCDef < 5 And PlayDefDB.Def.LPCDef < 5 And PlayDefDB.Def.SackDef < 5 And PlayDefDB.Def.IntDef < 5 And PlayDefDB.Def.PCDef < 5 Then InjR = 0
                ' Interceptions are only reduced by the healthy share, with no fill-in term.
                TempTDRat = ((PlayDefDB.Def.IntDef * (PosATTS - InjR)) / PosATTS)
                If PlayDefDB.Def.LPCDef > 4 Or PlayDefDB.Def.PCDef > 4 Or PlayDefDB.Def.SackDef > 4 Or PlayDefDB.Def.IntDef > 4 Then
                    ReDim Preserve DBrat(UBound(DBrat) + 1)
                    DBrat(UBound(DBrat)) = CDbl(TempTDRat)
                    ADVP = ADVP + CDbl(TempTDRat)
                End If
                PlayDefDB.Def.DVPD.Rat = CDbl(TempTDRat)
            End If

            PlayDefDB = Nothing
        Next
        DVP = ADVP / UBound(DBrat)
        STDP = STDEV_Ave(DBrat)

        For b = 1 To glDefDB.Count - 1
            PlayDefDB = glDefDB(b)
            If PlayDefDB.Def.DefPos > 20 And PlayDefDB.Def.DefPos < 28 Then
                TempCATR = ((PlayDefDB.Def.DVPD.Rat - DVP) / STDP)
                PlayDefDB.Def.DVPD.Rat = TempCATR
                ' Example: RatR 1, RatT 0.5 and Rat 0 give (3 + 1 + 0) / 9 ≈ 0.444, so DV is about
                ' 108.9, rounded to 109 before AdjustDB.
                PlayDefDB.Def.DVPD.DV = CInt(Math.Round((100 + ((PlayDefDB.Def.DVPD.RatR * 3) + (PlayDefDB.Def.DVPD.RatT * 2) + (PlayDefDB.Def.DVPD.Rat * 4)) / 9 * 20) * glDraftOpt.AdjustDB, 0))
            End If

            PlayDefDB = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Builds DVCross for every player. It starts from the player's highest position DV and adds a
    ''' bonus for each other role they fill. Slots 1 to 9 of CrossDVArr hold one value per role: ADV
    ''' for QB, kicking, punting, returns and defence, and DV for RB and receivers. Slot 0 holds the
    ''' highest value, and slot 10 counts the roles.
    ''' </summary>
    Public Sub CalculateDVCross()
        'for players who have a crosspos, extra skill or qb/res
        'gather up all POSITION dvs in case a number is duplicated, 
        '  3 or 4 metics, figure out other dvs, if one player, regular DV, if two, add 15% of the second value, if three add 10%, if four add 5

        Dim CrossDVArr(10) As Integer, SKILLDV1 As Integer
        Dim Dupfoud As Boolean, SPCnt As Integer, tmp As Integer
        Dim b As Integer, PlayDB As c_PlayersDB, PlayDefDB As c_PlayersDefDB

        'take care of QBs first
        For b = 1 To glPlayersDB.Count - 1
            ' The array is redimensioned to zeros for each player, so no value carries over from
            ' the previous one.
            ReDim CrossDVArr(10)
            PlayDB = glPlayersDB(b)
            'put in each position dv
            'qb
            If PlayDB.QB.IsQB = True Then
                ' A QB fills both slot 0 and slot 1, so its ADV is the starting maximum.
                CrossDVArr(0) = PlayDB.QB.DVP.ADV
                CrossDVArr(1) = PlayDB.QB.DVP.ADV
                CrossDVArr(10) = 1
            End If
            If PlayDB.RB.Pos > 0 Then
                'rb
                CrossDVArr(2) = PlayDB.RB.DVP.DV
                CrossDVArr(10) = CrossDVArr(10) + 1
                ' Slot 0 takes any role value higher than the current maximum.
                If PlayDB.RB.DVP.DV > CrossDVArr(0) Then CrossDVArr(0) = PlayDB.RB.DVP.DV
            End If
            If PlayDB.Rec.Pos > 0 Then
                'wr
                CrossDVArr(3) = PlayDB.Rec.DVP.DV
                CrossDVArr(10) = CrossDVArr(10) + 1
                If PlayDB.Rec.DVP.DV > CrossDVArr(0) Then CrossDVArr(0) = PlayDB.Rec.DVP.DV
            End If
            'k
            If (PlayDB.K.BaseFG_Att + PlayDB.K.BaseKO_Att + PlayDB.K.BaseXP_Att) > 0 Then
                CrossDVArr(4) = PlayDB.K.DVP.ADV
                CrossDVArr(10) = CrossDVArr(10) + 1
                ' The kicker's maximum check uses the unblended DV while slot 4 keeps ADV, so slot
                ' 0 can exceed every stored slot.
                If PlayDB.K.DVP.DV > CrossDVArr(0) Then CrossDVArr(0) = PlayDB.K.DVP.DV
            End If
            'p
            If PlayDB.P.BaseP_Att > 0 Then
                CrossDVArr(5) = PlayDB.P.DVP.ADV
                CrossDVArr(10) = CrossDVArr(10) + 1
                If PlayDB.P.DVP.DV > CrossDVArr(0) Then CrossDVArr(0) = PlayDB.P.DVP.DV
            End If
            'kr
            If PlayDB.KR.BaseKR_Att > 0 Then
                CrossDVArr(6) = PlayDB.KR.DVP.ADV
                CrossDVArr(10) = CrossDVArr(10) + 1
                If PlayDB.KR.DVP.DV > CrossDVArr(0) Then CrossDVArr(0) = PlayDB.KR.DVP.DV
            End If
            'pr
            If PlayDB.PR.BasePR_Att > 0 Then
                CrossDVArr(7) = PlayDB.PR.DVP.ADV
                CrossDVArr(10) = CrossDVArr(10) + 1
                If PlayDB.PR.DVP.DV > CrossDVArr(0) Then CrossDVArr(0) = PlayDB.PR.DVP.DV
            End If

            If PlayDB.CrossDef > 0 Then
                'defense
                PlayDefDB = glDefDB(PlayDB.CrossDef)
                If PlayDefDB.Def.OffPos > 0 Then
                    'def off
                    CrossDVArr(8) = PlayDefDB.Def.DVPO.ADV
                    CrossDVArr(10) = CrossDVArr(10) + 1
                    If PlayDefDB.Def.DVPO.DV > CrossDVArr(0) Then CrossDVArr(0) = PlayDefDB.Def.DVPO.DV
                End If
                If PlayDefDB.Def.DefPos > 0 Then
                    'def def
                    CrossDVArr(9) = PlayDefDB.Def.DVPD.ADV
                    CrossDVArr(10) = CrossDVArr(10) + 1
                    If PlayDefDB.Def.DVPD.DV > CrossDVArr(0) Then CrossDVArr(0) = PlayDefDB.Def.DVPD.DV
                End If
                PlayDefDB = Nothing
            End If
            PlayDB = Nothing

            'now, re-assign the players position array
            'cardDB, get offensive value, value 1
            PlayDB = glPlayersDB(b)
            Dupfoud = False
            PlayDB.DVCross = CrossDVArr(0)
            ' A player with a single role keeps DVCross equal to that role's value and gets no
            ' bonus.
            If CrossDVArr(10) > 1 Then
                ' When both RB and receiver values are above 90, they merge into one averaged
                ' slot. If either was the maximum, the average becomes the new maximum. Example:
                ' 100 and 94 with a maximum of 100 give 97, and DVCross becomes 97.
                If CrossDVArr(2) > 90 And CrossDVArr(3) > 90 Then
                    If CrossDVArr(0) = CrossDVArr(2) Or CrossDVArr(0) = CrossDVArr(3) Then
                        CrossDVArr(2) = CInt((CrossDVArr(2) + CrossDVArr(3)) / 2)
                        CrossDVArr(3) = 0
                        CrossDVArr(0) = CrossDVArr(2)
                        PlayDB.DVCross = CrossDVArr(0)
                    Else
                        CrossDVArr(2) = CInt((CrossDVArr(2) + CrossDVArr(3)) / 2)
                        CrossDVArr(3) = 0
                    End If
                End If
                ' Slot 10 is also visited, but it holds a role count of at most 9, which falls in
                ' no bonus band.
                For SPCnt = 1 To 10
                    'cycle thru all dvs
                    If CrossDVArr(SPCnt) = CrossDVArr(0) And Dupfoud = False Then
                        Dupfoud = True
                    Else
                        SKILLDV1 = 0
                        tmp = CrossDVArr(SPCnt)
                        Select Case tmp
                            ' Bonus bands: 60–79 gives (value − 60) / 4, 80–99 gives 5 + (value −
                            ' 80) / 2, and over 99 gives 15 plus the excess. Math.Round rounds
                            ' halves to even. Examples: 70 gives 2, 90 gives 10 and 110 gives 25;
                            ' values below 60 give nothing.
                            Case 60 To 79
                                SKILLDV1 = CInt(Math.Round((CrossDVArr(SPCnt) - 60) / 4, 0))
                            Case 80 To 99
                                SKILLDV1 = CInt(5 + Math.Round((CrossDVArr(SPCnt) - 80) / 2, 0))
                            Case Is > 99
                                SKILLDV1 = 15 + CrossDVArr(SPCnt) - 100
                        End Select
                        PlayDB.DVCross += SKILLDV1
                    End If
                Next
            End If

            ' The linked defensive record gets the same DVCross, so the second loop skips it when
            ' its CrossSkill is nonzero.
            If PlayDB.CrossDef > 0 Then glDefDB(PlayDB.CrossDef).DVCross = PlayDB.DVCross

            PlayDB = Nothing
        Next b

        ' Second pass over defence-only records whose CrossSkill is 0. Only slots 8 and 9 can be
        ' filled here, so the RB/receiver merge branch never applies.
        For b = 1 To glDefDB.Count - 1
            ReDim CrossDVArr(10)
            PlayDefDB = glDefDB(b)
            If PlayDefDB.CrossSkill = 0 Then
                If PlayDefDB.Def.OffPos > 0 Then
                    'def off
                    CrossDVArr(8) = PlayDefDB.Def.DVPO.ADV
                    CrossDVArr(10) = CrossDVArr(10) + 1
                    If PlayDefDB.Def.DVPO.DV > CrossDVArr(0) Then CrossDVArr(0) = PlayDefDB.Def.DVPO.DV
                End If
                If PlayDefDB.Def.DefPos > 0 Then
                    'def def
                    CrossDVArr(9) = PlayDefDB.Def.DVPD.ADV
                    CrossDVArr(10) = CrossDVArr(10) + 1
                    If PlayDefDB.Def.DVPD.DV > CrossDVArr(0) Then CrossDVArr(0) = PlayDefDB.Def.DVPD.DV
                End If

                'now, re-assign the players position array
                'cardDB, get offensive value, value 1
                Dupfoud = False
                PlayDefDB.DVCross = CrossDVArr(0)
                If CrossDVArr(10) > 1 Then
                    If CrossDVArr(2) > 90 And CrossDVArr(3) > 90 Then
                        If CrossDVArr(0) = CrossDVArr(2) Or CrossDVArr(0) = CrossDVArr(3) Then
                            CrossDVArr(2) = CInt((CrossDVArr(2) + CrossDVArr(3)) / 2)
                            CrossDVArr(3) = 0
                            CrossDVArr(0) = CrossDVArr(2)
                            PlayDefDB.DVCross = CrossDVArr(0)
                        Else
                            CrossDVArr(2) = CInt((CrossDVArr(2) + CrossDVArr(3)) / 2)
                            CrossDVArr(3) = 0
                        End If
                    End If
                    For SPCnt = 1 To 10
                        'cycle thru all dvs
                        If CrossDVArr(SPCnt) = CrossDVArr(0) And Dupfoud = False Then
                            Dupfoud = True
                        Else
                            SKILLDV1 = 0
                            tmp = CrossDVArr(SPCnt)
                            Select Case tmp
                                Case 60 To 79
                                    SKILLDV1 = CInt(Math.Round((CrossDVArr(SPCnt) - 60) / 4, 0))
                                Case 80 To 99
                                    SKILLDV1 = CInt(5 + Math.Round((CrossDVArr(SPCnt) - 80) / 2, 0))
                                Case Is > 99
                                    SKILLDV1 = 15 + CrossDVArr(SPCnt) - 100
                            End Select
                            PlayDefDB.DVCross += SKILLDV1
                        End If
                    Next
                End If
            End If
            PlayDefDB = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Sample standard deviation of dblData(1) to dblData(UBound), with slot 0 ignored as in every
    ''' routine above. It returns 1 when there is one value, no spread, or no values at all. A
    ''' z-score computed with 1 is then just the difference from the mean, and the division by zero
    ''' is avoided.
    ''' </summary>
    Public Function STDEV_Ave(ByVal dblData() As Double) As Double
        Dim i As Long
        Dim dblSum As Double
        Dim dblSumSq As Double
        Dim dblAvg As Double
        Dim lCount As Long
        Dim lLowerBound As Long
        Dim lUpperBound As Long

        lLowerBound = LBound(dblData)
        lUpperBound = UBound(dblData)

        ' Counting starts at index 1 because each caller keeps slot 0 empty.
        For i = 1 To lUpperBound
            lCount = lCount + 1
            dblSum = dblSum + dblData(i)
        Next i

        ' lCount is 0 when only slot 0 exists; the loop below then adds nothing and the result
        ' falls to 1.
        dblAvg = dblSum / lCount

        For i = 1 To lUpperBound
            dblSumSq = dblSumSq + ((dblData(i) - dblAvg) ^ 2)
        Next i

        If dblSumSq > 0 And (lCount - 1) > 0 Then

            ' Divides by n − 1. Example: values 2, 4 and 6 have mean 4, squared differences
            ' summing to 8, 8 / 2 = 4, and a deviation of 2.
            STDEV_Ave = Math.Sqrt(dblSumSq / (lCount - 1))
        Else
            STDEV_Ave = 1
        End If

    End Function

End Module
