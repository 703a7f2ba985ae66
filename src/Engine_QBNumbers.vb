''' <summary>
''' Builds the passing numbers for one team, where index 1 - sT (or 1 - sWhich) is the opponent.
''' SetQBNumbers derives short-yardage, red-zone and pass-depth figures from the current QB,
''' uninjured backs and receivers, weather and opposing ratings. It fills Teams().Pass(1..5) from
''' glQBMatrix and then calls SetPassMatrixNew. SetPassMatrixNew turns each catching back and
''' receiver into a PassMatrix row of target shares per pass type, then refreshes their DCNew. Both
''' work on glGame(glGlobal.RTSGame), so that index must point at the game in play.
''' </summary>
Module Engine_QBNumbers



    Public Sub SetQBNumbers(ByVal sT As Integer, Optional ByVal sForm As Boolean = False)
        With glGame(glGlobal.RTSGame)

            ' MaxSY starts at 10 and only goes down. It ends as the smallest RB.RatTD among
            ' uninjured backs, or the QB sneak value if that is lower. Depth lists are read from
            ' index 1, so entry 0 is skipped.
            .Teams(sT).MaxSY = 10
            For i As Integer = 1 To .Teams(sT).RBNos.Count - 1
                With .Players(sT).Players(.Teams(sT).RBNos(i))
                    If Not .InjNew_Inj Then If .RB.RatTD < glGame(glGlobal.RTSGame).Teams(sT).MaxSY Then glGame(glGlobal.RTSGame).Teams(sT).MaxSY = .RB.RatTD
                End With
            Next

            ' WHRZ is the highest Rec.RZPlus of any uninjured receiver, or 0 when none is
            ' positive.
            .Teams(sT).WHRZ = 0
            For i As Integer = 1 To .Teams(sT).RecNos.Count - 1
                With .Players(sT).Players(.Teams(sT).RecNos(i))
                    If Not .InjNew_Inj Then If .Rec.RZPlus > glGame(glGlobal.RTSGame).Teams(sT).WHRZ Then glGame(glGlobal.RTSGame).Teams(sT).WHRZ = .Rec.RZPlus
                End With
            Next


            Dim nQB As Integer = .QB(sT)
            If .Players(sT).Players(nQB).QBRB.Sneak < .Teams(sT).MaxSY Then .Teams(sT).MaxSY = .Players(sT).Players(nQB).QBRB.Sneak

            Dim Y50 As Boolean = .Teams(sT).Y50

            Dim PP As Single
            ' Each value is a QB PC rating with the team weather term swapped for the game weather
            ' term; L32 also swaps the fourth weather entry and feeds the long-pass value LP
            ' below.
            Dim ST3 As Single = .Players(sT).Players(nQB).QB.PC(3) - .Teams(sT).Weather(2)
            Dim S32 As Single = .Players(sT).Players(nQB).QB.PC(4) - .Teams(sT).Weather(2)
            Dim L32 As Single = .Players(sT).Players(nQB).QB.PC(1) - .Teams(sT).Weather(2) - .Teams(sT).Weather(4)

            ST3 += glGame(glGlobal.RTSGame).Weather(2, 0)
            S32 += glGame(glGlobal.RTSGame).Weather(2, 0)
            L32 = L32 + glGame(glGlobal.RTSGame).Weather(2, 0) + glGame(glGlobal.RTSGame).Weather(4, 0)

            ' ST3 and S32 get the same weather change, so PP reduces to PC(4) minus PC(3); that
            ' spread, held to 3..18, becomes Gap.
            PP = S32 - ST3

            .Gap(sT) = PP
            If .Gap(sT) < 3 Then .Gap(sT) = 3
            If .Gap(sT) > 18 Then .Gap(sT) = 18

            PP = PP - glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.MLPD
            PP = PP + glGame(glGlobal.RTSGame).WeatherRun(1 - sT)

            Dim nStat As Integer = .Players(sT).Players(nQB).StatID
            If nStat > 0 Then
                ' nChoice is three times Data(7), so Data(7) of 2, 3, 4 and 5 or more add 1, 2, 3
                ' and 4 to PP; 0 or 1 add nothing.
                Dim nChoice As Integer = glGA(glGlobal.RTSGame).GAStats(nStat).Data(7) * 2 + glGA(glGlobal.RTSGame).GAStats(nStat).Data(7)
                Select Case nChoice
                    Case 6 To 8 : PP += 1
                    Case 9 To 11 : PP += 2
                    Case 12 To 14 : PP += 3
                    Case Is > 14 : PP += 4
                End Select
            End If
            ' Clamping to 3..18 keeps the glQBMatrix row (PP - 2) within 1 to 16; a PP of 20
            ' becomes 18 and reads row 16.
            PP = fRoundMe0(PP)
            If PP < 3 Then PP = 3
            If PP > 18 Then PP = 18

            Dim Y5 As Integer
            Dim Y5Adj As Integer
            Dim TP As Single
            Dim LP As Single = -100

            .Teams(sT).MMLDiff = PP
            .Teams(sT).Pass(5) = glQBMatrix(PP - 2, 5) * 10
            .Teams(sT).Pass(4) = glQBMatrix(PP - 2, 4) * 10
            .Teams(sT).Pass(3) = glQBMatrix(PP - 2, 3) * 10
            .Teams(sT).Pass(2) = glQBMatrix(PP - 2, 2) * 10
            .Teams(sT).Pass(1) = glQBMatrix(PP - 2, 1) * 10

            ' LP keeps the best long-pass value among uninjured receivers with Yds(1) = 5. Backs
            ' with Yds(1) = 5 set UseLong but never raise LP from -100, so if only a back
            ' qualifies, Pass(1) is still moved out below.
            Dim UseLong As Boolean = False
            For i As Integer = 1 To .Teams(sT).RecNos.Count - 1
                With .Players(sT).Players(.Teams(sT).RecNos(i))
                    If Not .InjNew_Inj Then
                        If .Rec.Yds(1) = 5 Then
                            Y5 = .Rec.YDSPM
                            Y5 += fGetYPM(5, sT)
                            If Y5 > 0 Then Y5Adj += 2
                            If Y5 < 0 Then Y5Adj -= 2
                            TP = L32 + glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.PC + glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.LPD + .Rec.PCRL
                            If TP > LP Then LP = TP
                            UseLong = True
                        End If
                    End If
                End With
            Next i

            For i As Integer = 1 To .Teams(sT).RBNos.Count - 1
                With .Players(sT).Players(.Teams(sT).RBNos(i))
                    If Not .InjNew_Inj Then
                        If .Rec.Yds(1) = 5 Then
                            Y5 = .Rec.YDSPM
                            Y5 += fGetYPM(5, sT)
                            If Y5 > 0 Then Y5Adj += 2
                            If Y5 < 0 Then Y5Adj -= 2
                            UseLong = True
                        End If
                    End If
                End With
            Next i

            .Teams(sT).LPAvailable = UseLong

            ' LP caps the long share: below 5, or with no long option, Pass(1) is split evenly
            ' into Pass(2) and Pass(3); below 10 it is capped at 40, below 15 at 80. For example,
            ' Pass(1) = 100 with LP = 12 leaves 80 and adds 10 to each of the other two.
            If Not UseLong Or LP < 5 Then
                .Teams(sT).Pass(2) = .Teams(sT).Pass(2) + .Teams(sT).Pass(1) / 2
                .Teams(sT).Pass(3) = .Teams(sT).Pass(3) + .Teams(sT).Pass(1) / 2
                .Teams(sT).Pass(1) = 0
            Else
                If LP < 10 Then
                    If .Teams(sT).Pass(1) > 40 Then
                        .Teams(sT).Pass(2) = .Teams(sT).Pass(2) + (.Teams(sT).Pass(1) - 40) / 2
                        .Teams(sT).Pass(3) = .Teams(sT).Pass(3) + (.Teams(sT).Pass(1) - 40) / 2
                        .Teams(sT).Pass(1) = 40
                    End If
                ElseIf LP < 15 Then
                    If .Teams(sT).Pass(1) > 80 Then
                        .Teams(sT).Pass(2) = .Teams(sT).Pass(2) + (.Teams(sT).Pass(1) - 80) / 2
                        .Teams(sT).Pass(3) = .Teams(sT).Pass(3) + (.Teams(sT).Pass(1) - 80) / 2
                        .Teams(sT).Pass(1) = 80
                    End If
                End If
            End If
            ' With Y50 set, a further 50 moves from Pass(1) to Pass(3), but only when Pass(1) is
            ' above 50.
            If Y50 Then
                If .Teams(sT).Pass(1) > 50 Then
                    .Teams(sT).Pass(1) = .Teams(sT).Pass(1) - 50
                    .Teams(sT).Pass(3) = .Teams(sT).Pass(3) + 50
                End If
            End If
            ' Uses the same current QB and depth lists to rebuild PassMatrix and DCNew.
            SetPassMatrixNew(sT)

            ' Outside college play, when the playing QB is not first on the QB list, a PV more
            ' than 19, 39 or 59 below that QB gives -1, -2 or -3.
            .TTAdj(sT) = 0
            If .QB(sT) <> .Teams(sT).QBNos(1) And Not glUserOpt.College Then
                Dim nPV As Integer = .Players(sT).Players(.QB(sT)).QB.PV
                Dim nPV2 As Integer = .Players(sT).Players(.Teams(sT).QBNos(1)).QB.PV
                Dim nDiff As Integer = nPV2 - nPV
                Select Case nDiff
                    Case Is > 59 : .TTAdj(sT) = -3
                    Case Is > 39 : .TTAdj(sT) = -2
                    Case Is > 19 : .TTAdj(sT) = -1
                End Select
            End If

            .TTDAdj(sT) = 0
            If .QB(sT) <> .Teams(sT).QBNos(1) And Not glUserOpt.College Then
                Dim nPV As Integer = .Players(sT).Players(.QB(sT)).QB.PV
                Dim nPV2 As Integer = .Players(sT).Players(.Teams(sT).QBNos(1)).QB.PV
                Dim nDiff As Integer = nPV2 - nPV
                Select Case nDiff
                    Case Is > 59 : .TTDAdj(sT) = -2
                    Case Is > 29 : .TTDAdj(sT) = -1
                End Select
                nPV = .Players(sT).Players(.QB(sT)).QB.ATTS
                nPV2 = .Players(sT).Players(.Teams(sT).QBNos(1)).QB.ATTS
                ' nDiff becomes the playing QB's percent of the two QBs' attempts, or 0 with no
                ' attempts. For example, 120 against 80 gives 60, so a -2 is eased to -1.
                If nPV + nPV2 > 0 Then nDiff = 100 * nPV / (nPV + nPV2) Else nDiff = 0

                If nDiff >= 50 Then
                    If .TTDAdj(sT) = -2 Then .TTDAdj(sT) = -1
                    If .TTDAdj(sT) = 2 Then .TTDAdj(sT) = 1
                End If
            End If

            ' With sForm set, a QB who is also a picked back or receiver is passed to AddRB or
            ' AddWR again.
            If sForm Then
                For i As Integer = 1 To .Teams(sT).RBNos.Count - 1
                    If .QB(sT) = .Teams(sT).RBNos(i) Then If .Players(sT).Players(.Teams(sT).RBNos(i)).PickedRB Then AddRB(.Teams(sT).RBNos(i))
                Next
                For i As Integer = 1 To .Teams(sT).RecNos.Count - 1
                    If .QB(sT) = .Teams(sT).RecNos(i) Then If .Players(sT).Players(.Teams(sT).RecNos(i)).PickedRec Then AddWR(.Teams(sT).RecNos(i))
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rows go backs first, then receivers. Column 6 holds the player index, 7 the kind (2 back, 3
    ''' receiver), 0 the catch weight, 8 and 9 the short and long ratings, and 10 the yardage
    ''' category. The local arrays stop at row 24, so nC must not pass 24.
    ''' </summary>
    Public Sub SetPassMatrixNew(ByVal sWhich As Integer)
        With glGame(glGlobal.RTSGame)
            Dim i As Integer
            Dim nC As Integer
            Dim C5 As Integer
            Dim TCAYC As Integer
            Dim TotCatch As Integer
            Dim C40(24, 5) As Single
            Dim CV(5) As Single
            Dim CF(24, 5) As Single
            Dim ST(24, 5) As Single
            Dim n As Integer
            Dim nP1 As Integer = .QB(sWhich)
            ' CV(n) is the base completion value for pass type n, plus the opponent PC rating.
            ' Types 5 and 4 are long and use PC(1) and PC(2) with LPD or whole MLPD; types 3 to 1
            ' use PC(3) to PC(5).
            CV(5) = .Players(sWhich).Players(nP1).QB.PC(1) + .Teams(1 - sWhich).Ratings.PC + .Teams(1 - sWhich).Ratings.LPD
            Dim ST3 As Integer = .Players(sWhich).Players(nP1).QB.PC(2) - .Teams(sWhich).Weather(3)
            CV(4) = ST3 + .Teams(1 - sWhich).Ratings.PC + Int(.Teams(1 - sWhich).Ratings.MLPD)
            CV(3) = .Players(sWhich).Players(nP1).QB.PC(3) + .Teams(1 - sWhich).Ratings.PC
            CV(2) = .Players(sWhich).Players(nP1).QB.PC(4) + .Teams(1 - sWhich).Ratings.PC
            CV(1) = .Players(sWhich).Players(nP1).QB.PC(5) + .Teams(1 - sWhich).Ratings.PC
            nC = 0

            Dim nP2 As Integer
            For i = 1 To .Teams(sWhich).RBNos.Count - 1
                nP2 = .Teams(sWhich).RBNos(i)
                With .Players(sWhich).Players(nP2)
                    If .Rec.CPG > 0 Then
                        ' A back that also has a receiver position weighs a flat GamesPT. Other
                        ' backs weigh catches per game times GamesPT, halved for SeasonWR players
                        ' on RUN3 or Navy teams.
                        If .RB.Pos > 0 And .Rec.Pos > 0 Then
                            TotCatch = TotCatch + 1
                            C5 = glSeasonOpt.GamesPT
                        Else
                            TotCatch = TotCatch + .Rec.CPG
                            C5 = .Rec.CPG * glSeasonOpt.GamesPT
                            If glGame(glGlobal.RTSGame).Teams(sWhich).RUN3 Or glGame(glGlobal.RTSGame).Teams(sWhich).Navy Then If .SeasonWR Then C5 = .Rec.CPG * glSeasonOpt.GamesPT / 2
                        End If
                        nC = nC + 1
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 6) = nP2
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 7) = 2
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 0) = C5
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 8) = .Rec.PCRS
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 9) = .Rec.PCRL
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = .Rec.Yds(1)
                        ' Later tests win, mapping certain Yds(0), Yds(1), YDSPM sets to
                        ' categories 6 to 11; for example, 3, 5, 2 gives 11 for a back.
                        If .Rec.Yds(0) = 4 Then If .Rec.Yds(1) = 5 Then If .Rec.YDSPM = -1 Then glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = 6
                        If .Rec.Yds(0) = 3 Then If .Rec.Yds(1) = 4 Then If .Rec.YDSPM = 1 Then glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = 10
                        If .Rec.Yds(0) = 3 Then If .Rec.Yds(1) = 5 Then If .Rec.YDSPM = 2 Then glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = 11
                        If .Rec.Yds(0) = 4 Then If .Rec.Yds(1) = 5 Then If .Rec.YDSPM = 1 Then glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = 7
                        If .Rec.Yds(0) = 3 Then If .Rec.Yds(1) = 5 Then If .Rec.YDSPM = 1 Then glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = 8
                        If .Rec.Yds(0) = 1 Then If .Rec.Yds(1) = 2 Then If .Rec.YDSPM = -1 Then glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = 9
                    End If
                End With
            Next i

            For i = 1 To .Teams(sWhich).RecNos.Count - 1
                nP2 = .Teams(sWhich).RecNos(i)
                With .Players(sWhich).Players(nP2)
                    If .Rec.CPG > 0 Then
                        TotCatch = TotCatch + .Rec.CPG
                        C5 = .Rec.CPG * glSeasonOpt.GamesPT
                        nC = nC + 1
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 6) = nP2
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 7) = 3
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 0) = C5
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 8) = .Rec.PCRS
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 9) = .Rec.PCRL
                        glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = .Rec.Yds(1)
                        If .Rec.Yds(0) = 4 Then If .Rec.Yds(1) = 5 Then If .Rec.YDSPM = -1 Then glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = 6
                        If .Rec.Yds(0) = 4 Then If .Rec.Yds(1) = 5 Then If .Rec.YDSPM = 1 Then glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = 7
                        ' Receivers send any positive YDSPM with Yds 3 and 5 to 8 and never reach
                        ' categories 10 or 11.
                        If .Rec.Yds(0) = 3 Then If .Rec.Yds(1) = 5 Then If .Rec.YDSPM > 0 Then glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = 8
                        If .Rec.Yds(0) = 1 Then If .Rec.Yds(1) = 2 Then If .Rec.YDSPM = -1 Then glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(nC, 10) = 9
                    End If
                End With
            Next i

            ' CF is the completion fraction, using the short rating for types 1 to 3 and the long
            ' rating for 4 and 5, divided by 100 and held to 0..1.
            For i = 1 To nC
                CF(i, 1) = (CV(1) + glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(i, 8)) / 100
                If CF(i, 1) > 1 Then CF(i, 1) = 1
                If CF(i, 1) < 0 Then CF(i, 1) = 0
                CF(i, 2) = (CV(2) + glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(i, 8)) / 100
                If CF(i, 2) > 1 Then CF(i, 2) = 1
                If CF(i, 2) < 0 Then CF(i, 2) = 0
                CF(i, 3) = (CV(3) + glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(i, 8)) / 100
                If CF(i, 3) > 1 Then CF(i, 3) = 1
                If CF(i, 3) < 0 Then CF(i, 3) = 0
                CF(i, 4) = (CV(4) + glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(i, 9)) / 100
                If CF(i, 4) > 1 Then CF(i, 4) = 1
                If CF(i, 4) < 0 Then CF(i, 4) = 0
                CF(i, 5) = (CV(5) + glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(i, 9)) / 100
                If CF(i, 5) > 1 Then CF(i, 5) = 1
                If CF(i, 5) < 0 Then CF(i, 5) = 0
            Next i

            For i = 1 To nC
                For n = 1 To 5
                    ' AIRec(n) is read as 3-character fields by yardage category: category c
                    ' starts at character 1 + (c - 1) * 3, so category 6 reads characters 16 to
                    ' 18.
                    If n <> 6 Then C40(i, n) = glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(i, 0) * Val(Mid$(glTables.AIRec(n), 1 + (glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(i, 10) - 1) * 3, 3)) / 100
                Next n
            Next i

            ' Dividing expected catches by the completion fraction gives expected targets; rows
            ' with CF 0 get none. Row 0 collects the column totals.
            For i = 1 To nC
                For n = 1 To 5
                    If n <> 6 Then
                        If CF(i, n) > 0 Then
                            ST(i, n) = C40(i, n) / CF(i, n)
                            ST(0, n) = ST(0, n) + ST(i, n)
                            ST(0, 0) = ST(0, 0) + ST(i, n)
                        End If
                    End If
                Next
            Next i

            For i = 1 To nC
                For n = 1 To 5
                    ' Type n lands in column 6 - n as parts per thousand, so each filled column
                    ' sums to about 1000. A type with no targets keeps its old column.
                    If n <> 6 Then If ST(0, n) > 0 Then glGame(glGlobal.RTSGame).Teams(sWhich).PassMatrix(i, 6 - n) = 10 * ST(i, n) / ST(0, n) * 100
                Next
            Next

            ' C5 now holds the team YPM value, not a catch weight.
            C5 = fGetYPM(5, sWhich)
            TCAYC = fGetYPM(4, sWhich)

            For i = 1 To .Teams(sWhich).RecNos.Count - 1
                With .Players(sWhich).Players(.Teams(sWhich).RecNos(i))
                    If .Rec.Pos > 0 And Trim$(.sName) <> "Blocking TE" Then
                        ' Base DCNew is PCRS halved with .5 rounding up; PCRS 7 gives 4. Blocking
                        ' TEs and receivers without a position keep theirs.
                        .DCNew = Int(.Rec.PCRS / 2 + 0.5)

                        ' The team value plus YDSPM selects NewDC(1) to NewDC(4) for -1, 0, 1 and
                        ' above 1; below -1 adds nothing.
                        If .Rec.Yds(1) = 5 Then
                            If C5 + .Rec.YDSPM = -1 Then
                                .DCNew = .DCNew + glOptions.NewDC(1)
                            ElseIf C5 + .Rec.YDSPM = 0 Then
                                .DCNew = .DCNew + glOptions.NewDC(2)
                            ElseIf C5 + .Rec.YDSPM = 1 Then
                                .DCNew = .DCNew + glOptions.NewDC(3)
                            ElseIf C5 + .Rec.YDSPM > 1 Then
                                .DCNew = .DCNew + glOptions.NewDC(4)
                            End If
                        End If
                        If .Rec.Yds(1) = 4 Then
                            If TCAYC + .Rec.YDSPM > 0 Then .DCNew = .DCNew + TCAYC + .Rec.YDSPM
                        End If
                        If .DCNew < 1 Then .DCNew = 1
                    End If
                End With
            Next i

            ' Backs add one each for Yds(1) = 3 and LGR of 3 or more, and floor at 0 instead of 1.
            For i = 1 To .Teams(sWhich).RBNos.Count - 1
                With .Players(sWhich).Players(.Teams(sWhich).RBNos(i))
                    If .UID > 0 Then
                        .DCNew = Int(.Rec.PCRS / 2 + 0.5)
                        If .Rec.Yds(1) = 5 Then
                            If C5 + .Rec.YDSPM = -1 Then
                                .DCNew = .DCNew + glOptions.NewDC(1)
                            ElseIf C5 + .Rec.YDSPM = 0 Then
                                .DCNew = .DCNew + glOptions.NewDC(2)
                            ElseIf C5 + .Rec.YDSPM = 1 Then
                                .DCNew = .DCNew + glOptions.NewDC(3)
                            ElseIf C5 + .Rec.YDSPM > 1 Then
                                .DCNew = .DCNew + glOptions.NewDC(4)
                            End If
                        End If
                        If .Rec.Yds(1) = 4 Then
                            If TCAYC + .Rec.YDSPM > 0 Then .DCNew = .DCNew + TCAYC + .Rec.YDSPM
                        End If
                        If .Rec.Yds(1) = 3 Then .DCNew = .DCNew + 1
                        If .Rec.LGR >= 3 Then .DCNew = .DCNew + 1
                        If .DCNew < 0 Then .DCNew = 0
                    End If
                End With
            Next i
        End With

        If glUserOpt.PassMatrix Then OutPutPassMatrix(sWhich)
    End Sub


End Module
