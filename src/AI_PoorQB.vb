''' <summary>
''' Decides whether the team in possession swaps its quarterback. CheckMrHill may put the team's
''' MrHill player in on a random roll and saves the starter in MrHillOld first. CheckSUBQBPoor acts
''' only when the team is trailing and has a season stat line; it calls SubQBPoor when the starter
''' rates below 20. SubQBPoor rates the starter and each listed backup with one attribute formula
''' and puts in the first backup that qualifies. Each path that changes QB(.Poss) then sets
''' Play.OriginalQB, posts commentary and calls SetQBNumbers, in that order.
''' </summary>
Module AI_PoorQB
    Function CheckMrHill() As Boolean
        Dim posT As Integer, chance As Integer, MrHill As Boolean

        With glGame(glGlobal.RTSGame)
            MrHill = False
            If glInternet.Connected = True Then IRN("AI Mr Hill")
            chance = fRand(100, 0)
            posT = 0
            ' posT is the percent threshold for the roll, and later tests overwrite earlier ones:
            ' first down and 5 to go at YardLine 96 ends at 75, not 15, and a hurry-up defence
            ' forces 0.
            If .Down = 1 And .ToGo <= 10 Then posT = 15
            If .Down = 2 And .ToGo < 7 Then posT = 21
            If .Down = 3 And .ToGo < 3 Then posT = 75
            If .YardLine >= 95 And .Down < 3 Then posT = 75
            If AIGetBigHurryDef() = True Then posT = 0
            ' MrHill holds a player index; 0 means the team has none, so no swap is made.
            If chance <= posT And .Teams(.Poss).MrHill > 0 Then
                If .Poss = 1 Then .Poss = 1
                ' The starter's index goes into MrHillOld before QB(.Poss) is overwritten, because
                ' it cannot be recovered afterwards.
                .Teams(.Poss).MrHillOld = .QB(.Poss)
                .QB(.Poss) = .Teams(.Poss).MrHill
                .Play.OriginalQB = .QB(.Poss)
                ' When HillOut is set for this side, only the commentary is skipped; the swap
                ' still happens.
                If glGlobal.HillOut(.Poss) = False Then ShowComm("Injury\Injury", "SubQBMrHill", "", False, False)
                SetQBNumbers(.Poss, True)
                Return True
            End If
        End With
        Return False
    End Function

    Sub CheckSUBQBPoor()
        Dim StatID As Integer, SeasonStat(4) As Single, QBP As Long
        With glGame(glGlobal.RTSGame)
            ' Runs only when the player at index 1 is the quarterback and QBNos has at least two
            ' entries past index 0, since these lists are walked from 1 to Count - 1.
            If .QB(.Poss) = 1 AndAlso .Teams(.Poss).QBNos.Count - 1 > 1 Then
                StatID = .Players(.Poss).Players(.QB(.Poss)).StatID
                ' The team must trail by more than TDValue; for example, 10 to 20 with TDValue 7
                ' qualifies. Test_Lateral bypasses this check and the rating cutoff below.
                If glGA(glGlobal.RTSGame).Pts(0, .Poss) < glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) - .TDValue Or glUserOpt.Test_Lateral = True Then
                    ' QBP starts at 100, above the cutoff, so a quarterback with no StatID, or
                    ' whose Data(2) is not above PoorQB, is kept.
                    QBP = 100
                    If StatID > 0 Then
                        With glGA(glGlobal.RTSGame).GAStats(StatID)
                            If .Data(2) > glOptions.PoorQB Then
                                ' Each of the four terms is clamped to 0..2.375. For example, a
                                ' Data(3)/Data(2) ratio of 0.5 gives (50 - 30) * 0.05 = 1.0.
                                SeasonStat(1) = ((.Data(3) / .Data(2) * 100 - 30) * 0.05)   'completion %
                                If SeasonStat(1) < 0 Then SeasonStat(1) = 0
                                If SeasonStat(1) > 2.375 Then SeasonStat(1) = 2.375
                                SeasonStat(2) = ((.Data(4) / .Data(2) - 3) * 0.25)
                                If SeasonStat(2) < 0 Then SeasonStat(2) = 0
                                If SeasonStat(2) > 2.375 Then SeasonStat(2) = 2.375
                                SeasonStat(3) = (.Data(6) / .Data(2) * 100 * 0.2)
                                If SeasonStat(3) < 0 Then SeasonStat(3) = 0
                                If SeasonStat(3) > 2.375 Then SeasonStat(3) = 2.375
                                ' This term falls as Data(8) grows against Data(2) and reaches 0
                                ' at 9.5 per 100.
                                SeasonStat(4) = (2.375 - .Data(8) * 100 / .Data(2) * 0.25)
                                If SeasonStat(4) < 0 Then SeasonStat(4) = 0
                                If SeasonStat(4) > 2.375 Then SeasonStat(4) = 2.375

                                ' The clamped sum lies in 0..9.5, so QBP runs from 0 to about
                                ' 158.3. All four terms at 1.0 give 4 / 6 * 100, about 66.7, and
                                ' storing this in a Long drops the decimal.
                                QBP = Math.Round((SeasonStat(1) + SeasonStat(2) + SeasonStat(3) + SeasonStat(4)) / 6 * 100, 1)
                            End If
                        End With
                    End If
                    ' SubQBPoor may still find no backup that qualifies, and then the starter
                    ' stays in.
                    If QBP < 20 Or glUserOpt.Test_Lateral = True Then SubQBPoor()
                End If
            End If
        End With
    End Sub

    Sub SubQBPoor()
        Dim QBP As Long, num As Integer, QB As Integer, StatID As Integer, SeasonStat(4) As Integer
        Dim SCR As Single, QBSACK As Single, QBINT As Single, QP As Single, PC2 As Single, PC4 As Single
        Dim PC3 As Single, Int_Rate As Single, RunP As Single, RunY As Single, Tds_Rate As Single, CR As Single
        Dim maxatt As Integer
        Dim name As String
        Dim QBPNew As Long
        maxatt = 0
        With glGame(glGlobal.RTSGame)
            StatID = .Players(.Poss).Players(.QB(.Poss)).StatID
            With .Players(.Poss).Players(.QB(.Poss))
                ' Sacks and scrambles each take up to 200 of 1000 notional plays. For example,
                ' Sack 81 and SCR 50 give 40 and 100, which leaves QP = 860 for passes.
                QBSACK = 200 * ((101 - .QB.Sack) / 100)
                SCR = 200 * (.QB.SCR / 100)
                QP = 1000 - QBSACK - SCR
                QBINT = QP * ((101 - .QB.Intercept) / 100)
                PC2 = QP / 3 * .QB.PC(2) / 100
                PC2 = PC2 + (QP / 3 * .QB.PC(3) / 100)
                PC2 = PC2 + (QP / 3 * .QB.PC(4) / 100)
                ' Passes are split into thirds over PC(2..4), weighted 24.5, 15.5 and 10.8. Each
                ' interception then costs 50 and each sack 14.
                Tds_Rate = QP / 3 * .QB.PC(2) / 100 * 24.5
                Tds_Rate = Tds_Rate + (QP / 3 * .QB.PC(3) / 100 * 15.5)
                Tds_Rate = Tds_Rate + (QP / 3 * .QB.PC(4) / 100 * 10.8)
                Tds_Rate = Tds_Rate - (QBINT * 50) - (QBSACK * 14)
                ' RunP scales the value of scrambles and of RPG above RPGAdd.
                RunP = (70 + (.QBRB.Runs * 20) + 50 + (.RB.LGR * 20)) / 100
                Tds_Rate = Tds_Rate + (RunP * SCR)
                If (.RB.RPG - .RB.RPGAdd) > 0 Then Tds_Rate = Tds_Rate + (RunP * (.RB.RPG - .RB.RPGAdd) * 33)
                Tds_Rate = Tds_Rate + (.QB.RZP * 200)
                ' Dividing by 1000 puts the total on a per-play scale before it is normalised.
                Tds_Rate = Tds_Rate / 1000

                ' The rate is normalised with PVMean(1) and PVSTD(1). One deviation above the mean
                ' gives CR = 1 and QBP = 120 * PVAdj(1).
                CR = (Tds_Rate - glOptions.PVMean(1)) / glOptions.PVSTD(1)
                QBP = (100 + (CR * 20)) * glOptions.PVAdj(1)
                QBP = Math.Round(QBP, 0)
                ' The starter's ATTS and name are kept: only backups with fewer ATTS are
                ' considered, and the name goes to the commentary.
                maxatt = .QB.ATTS
                name = .sName
            End With
            ' Backups are tried in QBNos order and the first that passes is chosen, even if a
            ' later one rates higher. QB stays 0 when none passes.
            For num = 1 To .Teams(.Poss).QBNos.Count - 1
                With .Players(.Poss).Players(.Teams(.Poss).QBNos(num))
                    If .QB.ATTS < maxatt Then
                        If Not .InjNew_Inj Then
                            QBSACK = 200 * ((101 - .QB.Sack) / 100)
                            SCR = 200 * (.QB.SCR / 100)
                            QP = 1000 - QBSACK - SCR
                            QBINT = QP * ((101 - .QB.Intercept) / 100)
                            PC2 = QP / 3 * .QB.PC(2) / 100
                            PC2 = PC2 + (QP / 3 * .QB.PC(3) / 100)
                            PC2 = PC2 + (QP / 3 * .QB.PC(4) / 100)
                            Tds_Rate = QP / 3 * .QB.PC(2) / 100 * 24.5
                            Tds_Rate = Tds_Rate + (QP / 3 * .QB.PC(3) / 100 * 15.5)
                            Tds_Rate = Tds_Rate + (QP / 3 * .QB.PC(4) / 100 * 10.8)
                            Tds_Rate = Tds_Rate - (QBINT * 50) - (QBSACK * 14)
                            RunP = (70 + (.QBRB.Runs * 20) + 50 + (.RB.LGR * 20)) / 100
                            Tds_Rate = Tds_Rate + (RunP * SCR)
                            If (.RB.RPG - .RB.RPGAdd) > 0 Then Tds_Rate = Tds_Rate + (RunP * (.RB.RPG - .RB.RPGAdd) * 33)
                            Tds_Rate = Tds_Rate + (.QB.RZP * 200)
                            Tds_Rate = Tds_Rate / 1000

                            CR = (Tds_Rate - glOptions.PVMean(1)) / glOptions.PVSTD(1)
                            QBPNew = (100 + (CR * 20)) * glOptions.PVAdj(1)
                            QBPNew = Math.Round(QBPNew, 0)
                            ' A backup qualifies if it rates within 10 of the starter (for
                            ' example, 85 against 95) or at 75 or above.
                            If QBPNew + 10 >= QBP Or QBPNew >= 75 Or glUserOpt.Test_Lateral = True Then
                                ' Full paths are used here because the inner With refers to the
                                ' player.
                                QB = glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).QBNos(num)
                                Exit For
                            End If
                        End If
                    End If
                End With
            Next
            ' Nothing changes when no backup qualified or the chosen one is already in.
            If QB > 0 And QB <> .QB(.Poss) Then
                .QB(.Poss) = QB
                If .Players(.Poss).Players(QB).QB.IsQB = False Then QB = QB
                .Play.OriginalQB = .QB(.Poss)
                ShowComm("Injury\Injury", "SubQBPoor", name, False, False)
                SetQBNumbers(.Poss, True)
            End If
        End With

    End Sub

End Module
