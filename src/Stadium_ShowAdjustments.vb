' Builds a read-only breakdown, in the season window's g_OtherStuff grid, of how the current
' game's ratings were put together for one matchup. The defense section covers the team opposite
' the argument sT, listing base, game, variance, strength-of-schedule, era, adjustment and injury
' rows that lead to its GAME ratings. sT is then flipped back so the offense section covers sT's
' team. That section sums QB, line, weather, defense, red-zone, clutch, receiver, fatigue and
' usage terms into rounded pass totals, and ends with a running-back rating line. One Row counter
' is advanced by hand through both sections and decides where every cell lands.
Imports System.Windows

Module Stadium_ShowAdjustments

    Public Sub ShowAdjustments(sT As Integer)
        ClearPCGrid(True)

        Dim tX(4) As Single
        Dim tSOS As Single
        Dim Info As String

        ' Everything reads the current game's record; Teams and Players are indexed by side 0 or
        ' 1, so "1 - x" always picks the other side.
        With glGame(glGlobal.RTSGame)

            MakeSureNoPreview()

            .StadiumShowing = 4

            ' Both yards-per-play values are taken for the side not in possession (1 - .Poss).
            ' Argument 1 gives the pass value and 2 the rush value.
            Dim tPass As Single = fGetYPP(1 - .Poss, 1)
            Dim tRush As Single = fGetYPP(1 - .Poss, 2)

            ' tCGF feeds the pass columns of the CGF row later on. tCGF2 is subtracted in the
            ' running-back line.
            Dim tCGF As Single = fGetCGF(sT, 1)
            Dim tCGF2 As Single = fGetCGF(sT, 2)

            Dim tOppSack As Single = .Teams(1 - sT).Ratings.Sack

            ' The YPP and CGF terms count only when the team passed in has the ball. Otherwise
            ' they become zero, so the CGF row is skipped and the rush and CGF cells of the RB
            ' line show 0.00.
            If sT <> .Poss Then
                tPass = 0
                tRush = 0
                tCGF2 = 0
                tCGF = 0
            End If

            'Die Team
            sT = 1 - sT

            ' Row 0 is resized below and row 1 holds the header, so data rows start at 2.
            Dim Row As Integer = 2

            'Defense
            Dim Offset As Integer = 1
            ' sT was flipped just above, so this header names the defending team, not the team
            ' passed in.
            Dim tHeader As String = glTeamDB(.Teams(sT).ID).Name & " - Defense"

            ' The first grid row is made 1.5 times a normal row height. For example, an
            ' ActualHeight of 800 gives 800 / 40 * 1.5 = 30.
            SetGrid(glSeasonW.g_OtherStuff, 40, 11, glSeasonW.ActualHeight / 41, "12222222221")
            glSeasonW.bdr_playcall.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
            glSeasonW.g_OtherStuff.RowDefinitions(0).Height = New GridLength(glSeasonW.ActualHeight / 40 * 1.5)


            ShowPCButtons(True)

            ' The header sits in grid row 1, above the first data row.
            AddGridTB(glSeasonW.g_OtherStuff, tHeader, glGlobal.hbrush, 1, 0 + Offset, "LB", 16, 1, 9)      'Ratings Label

            ' The whole-number Base/Game/Var/Def Inj block appears only outside college mode. In
            ' college mode Row jumps from 2 straight to 4.
            If glUserOpt.College = False Then
                Dim tHead() As String = Split("Run*PC*LPD*Int*Sack", "*")

                For i = 0 To UBound(tHead)
                    AddGridTB(glSeasonW.g_OtherStuff, tHead(i), glGlobal.hbrush, Row, 1 + i + Offset, "RB", 16)
                Next
                Row += 1

                AddGridTB(glSeasonW.g_OtherStuff, "Base", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                With glTeamDB(.Teams(sT).ID)
                    ' Base values come from the team database and are shown as whole numbers.
                    AddGridTB(glSeasonW.g_OtherStuff, Format(.DefRun, "#0"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                    AddGridTB(glSeasonW.g_OtherStuff, Format(.DefPC, "#0"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                    AddGridTB(glSeasonW.g_OtherStuff, Format(.DefLPC, "#0"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                    AddGridTB(glSeasonW.g_OtherStuff, Format(.DefInt, "#0"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                    AddGridTB(glSeasonW.g_OtherStuff, Format(.DefSack, "#0"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
                End With
                Row += 1


                Dim tTeam As c_GameTeams = glGame(glGlobal.RTSGame).Teams(sT)
                AddGridTB(glSeasonW.g_OtherStuff, "Game", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                ' Game values are the per-game copies held on the game's team record, laid out in
                ' the same column order as the Base row.
                AddGridTB(glSeasonW.g_OtherStuff, Format(tTeam.Game_DefRun, "#0"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tTeam.Game_DefPC, "#0"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tTeam.Game_DefLPC, "#0"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tTeam.Game_DefInt, "#0"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tTeam.Game_DefSack, "#0"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
                tTeam = Nothing
                Row += 1

                AddGridTB(glSeasonW.g_OtherStuff, "Var", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                ' Var is Game minus Base for each column. For example, a Game_DefRun of 45 against
                ' a DefRun of 50 shows -5.
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Game_DefRun - glTeamDB(.Teams(sT).ID).DefRun, "#0"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Game_DefPC - glTeamDB(.Teams(sT).ID).DefPC, "#0"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Game_DefLPC - glTeamDB(.Teams(sT).ID).DefLPC, "#0"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Game_DefInt - glTeamDB(.Teams(sT).ID).DefInt, "#0"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Game_DefSack - glTeamDB(.Teams(sT).ID).DefSack, "#0"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
                Row += 1

                AddGridTB(glSeasonW.g_OtherStuff, "Def Inj", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                ' Def Inj scales each variance onto the decimal scale. Run is negated and divided
                ' by 5, PC and LPD are negated and divided by 3, Int is divided by 10 without
                ' negation, and Sack is the raw difference. A run variance of -5 gives -(-5)/5 =
                ' 1.00.
                AddGridTB(glSeasonW.g_OtherStuff, Format(-(glGame(glGlobal.RTSGame).Teams(sT).Game_DefRun - glTeamDB(.Teams(sT).ID).DefRun) / 5, "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(-(glGame(glGlobal.RTSGame).Teams(sT).Game_DefPC - glTeamDB(.Teams(sT).ID).DefPC) / 3, "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(-(glGame(glGlobal.RTSGame).Teams(sT).Game_DefLPC - glTeamDB(.Teams(sT).ID).DefLPC) / 3, "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format((glGame(glGlobal.RTSGame).Teams(sT).Game_DefInt - glTeamDB(.Teams(sT).ID).DefInt) / 10, "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Game_DefSack - glTeamDB(.Teams(sT).ID).DefSack, "#0"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)

            End If
            ' Def Inj does not advance Row, so this +2 leaves one blank row. In the non-college
            ' layout the decimal table starts at row 8.
            Row += 2


            Dim tStr2() As String = Split("Run*PC*LPD*Int*Sack", "*")
            For i = 0 To UBound(tStr2)
                AddGridTB(glSeasonW.g_OtherStuff, tStr2(i), glGlobal.hbrush, Row, 1 + i + Offset, "RB", 16)
            Next

            Row += 1

            ' These are the decimal base ratings that the following rows adjust toward the GAME
            ' row.
            With glTeamDB(.Teams(sT).ID)
                AddGridTB(glSeasonW.g_OtherStuff, "Base", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.RunDef, "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.PC, "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.LPD, "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.Intercept, "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.Sack, "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
            End With

            ' A nonzero SOSDiff counts as True here. When it is zero, tX stays all zeros, so the
            ' ERA Adj row subtracts nothing for schedule strength.
            If .SOSDiff Then
                Row += 1
                AddGridTB(glSeasonW.g_OtherStuff, "SOS/HFA", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)

                ' Each SOSCollege entry is a fixed-width string of 3-character fields. The SOS
                ' team reads the fields at positions 7, 1 and 19, and the other team reads
                ' positions 10, 4 and 22.
                If sT = .SOSTeam Then
                    tX(1) = Val(Mid(glTables.SOSCollege(.SOSDiff), 7, 3))
                    tSOS = Val(Mid(glTables.SOSCollege(.SOSDiff), 1, 3))
                    tX(2) = tSOS
                    tX(3) = Val(Mid(glTables.SOSCollege(.SOSDiff), 19, 3))
                    ' The Sack term reuses the same field as the PC term, with the sign flipped.
                    tX(4) = -Val(Mid(glTables.SOSCollege(.SOSDiff), 1, 3))
                Else
                    tX(1) = Val(Mid(glTables.SOSCollege(.SOSDiff), 10, 3))
                    tSOS = Val(Mid(glTables.SOSCollege(.SOSDiff), 4, 3))
                    tX(2) = tSOS
                    tX(3) = Val(Mid(glTables.SOSCollege(.SOSDiff), 22, 3))
                    tX(4) = -Val(Mid(glTables.SOSCollege(.SOSDiff), 4, 3))
                End If
                AddGridTB(glSeasonW.g_OtherStuff, Format(tX(1), "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tSOS, "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                ' The LPD column is left empty on this row, and LPD gets no schedule term in ERA
                ' Adj either.
                AddGridTB(glSeasonW.g_OtherStuff, Format(tX(3), "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tX(4), "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
            End If

            ' ERA Adj is whatever remains after taking from the game rating its base value, the
            ' SOS term and the game-time adjustment glGA DefAdj(k, sT). With those three rows and
            ' the two rows below, each column adds up to the GAME row.
            If .Teams(sT).Recalculated Then
                Row += 1
                AddGridTB(glSeasonW.g_OtherStuff, "ERA Adj", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                With glTeamDB(.Teams(sT).ID)

                    ' Example: a game RunDef of 12, base 10, SOS 1 and DefAdj(3, sT) of 0.5 show
                    ' 0.50. Adjustment indices 3, 4, 6, 7 and 8 map to Run, PC, LPD, Int and Sack.
                    AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Ratings.RunDef - .RunDef - tX(1) - glGA(glGlobal.RTSGame).DefAdj(3, sT), "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                    AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Ratings.PC - .PC - tX(2) - glGA(glGlobal.RTSGame).DefAdj(4, sT), "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                    AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Ratings.LPD - .LPD - glGA(glGlobal.RTSGame).DefAdj(6, sT), "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                    AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Ratings.Intercept - .Intercept - tX(3) - glGA(glGlobal.RTSGame).DefAdj(7, sT), "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                    AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Ratings.Sack - .Sack - tX(4) - glGA(glGlobal.RTSGame).DefAdj(8, sT), "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)

                End With
            End If

            ' Def Adj is the team database adjustment. Def Inj is the game-time adjustment minus
            ' it, so the two rows together equal glGA DefAdj(k, sT).
            With glTeamDB(.Teams(sT).ID)
                Row += 1

                AddGridTB(glSeasonW.g_OtherStuff, "Def Adj", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.DefAdj(3), "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.DefAdj(4), "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.DefAdj(6), "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.DefAdj(7), "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.DefAdj(8), "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
                Row += 1

                AddGridTB(glSeasonW.g_OtherStuff, "Def Inj", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGA(glGlobal.RTSGame).DefAdj(3, sT) - .DefAdj(3), "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGA(glGlobal.RTSGame).DefAdj(4, sT) - .DefAdj(4), "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGA(glGlobal.RTSGame).DefAdj(6, sT) - .DefAdj(6), "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGA(glGlobal.RTSGame).DefAdj(7, sT) - .DefAdj(7), "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGA(glGlobal.RTSGame).DefAdj(8, sT) - .DefAdj(8), "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)

            End With

            'Total
            With .Teams(sT)
                ' GAME shows the game's final decimal ratings in the header brush, as the target
                ' the rows above build to.
                Row += 1
                AddGridTB(glSeasonW.g_OtherStuff, "GAME", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.Ratings.RunDef, "#0.00"), glGlobal.hbrush, Row, 1 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.Ratings.PC, "#0.00"), glGlobal.hbrush, Row, 2 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.Ratings.LPD, "#0.00"), glGlobal.hbrush, Row, 3 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.Ratings.Intercept, "#0.00"), glGlobal.hbrush, Row, 4 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.Ratings.Sack, "#0.00"), glGlobal.hbrush, Row, 5 + Offset, "R", 16)
            End With

            'Offense
            sT = 1 - sT

            ' sT is back to the team passed in, so this section describes its offense against the
            ' defense shown above.
            Dim QB As Integer = .QB(sT)

            Dim recNo As Integer
            Dim tWR As Integer, tI As Integer, tPlay As Integer

            ' Takes the first receiver in RecNos, from slot 1 on, whose InjNew_Inj is False. If
            ' all are injured, the last one is kept. If RecNos has one entry or fewer, the loop
            ' never runs and tWR stays 0.
            For recNo = 1 To .Teams(sT).RecNos.Count - 1

                tWR = .Teams(sT).RecNos(recNo)
                ' tI is the slot in RecNos, not the player index; fIsFatigued takes the player
                ' index tWR for the receiver.
                tI = recNo

                With .Players(sT).Players(.Teams(sT).RecNos(recNo))
                    If .InjNew_Inj = False Then Exit For
                End With

            Next

            ' The section header reads "QB to receiver".
            Info = fGetNameP(.Players(sT).Players(QB).UID) & " to " & fGetNameP(.Players(sT).Players(tWR).UID)
            ' tPlay compares the receiver's CPG with his Intended counts. For example, CPG 3,
            ' Intended(1) 3 and Intended(2) 2 give 8 - 6 - 2 = 0. Only a negative result adds a
            ' Usage row.
            tPlay = (.Players(sT).Players(tWR).Rec.CPG + 1) * 2 - .Players(sT).Players(tWR).Intended(1) * 2 - .Players(sT).Players(tWR).Intended(2)

            Dim tDEF(5) As Single

            ' Defensive pass values by depth come from the opposing team. L adds LPD to PC, ML
            ' adds MLPD to PC, and M, MS and S use PC alone.
            tDEF(1) = .Teams(1 - sT).Ratings.PC + .Teams(1 - sT).Ratings.LPD
            tDEF(2) = .Teams(1 - sT).Ratings.PC + .Teams(1 - sT).Ratings.MLPD
            tDEF(3) = .Teams(1 - sT).Ratings.PC
            tDEF(4) = .Teams(1 - sT).Ratings.PC
            tDEF(5) = .Teams(1 - sT).Ratings.PC

            Row += 2

            AddGridTB(glSeasonW.g_OtherStuff, Info, glGlobal.hbrush, Row, 0 + Offset, "LB", 16, 1, 9)

            Row += 1

            ' Columns 1–8 (plus Offset) are the five pass depths, then Int, Sack and HUR. tTOT
            ' uses the same 1–8 indexes.
            Dim tStr() As String = Split("L*ML*M*MS*S*Int*Sack*HUR", "*")
            For i = 0 To UBound(tStr)
                AddGridTB(glSeasonW.g_OtherStuff, tStr(i), glGlobal.hbrush, Row, 1 + i + Offset, "RB", 16)
            Next

            Row += 1

            'Quarterback
            AddGridTB(glSeasonW.g_OtherStuff, "Base", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
            ' The QB base already includes the team's own Weather entries. Index 2 applies to
            ' every depth, 4 adds to L only, and 3 adds to ML only.
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Players(sT).Players(QB).QB.PC(1) + .Teams(sT).Weather(2) + .Teams(sT).Weather(4), "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Players(sT).Players(QB).QB.PC(2) + .Teams(sT).Weather(2) + .Teams(sT).Weather(3), "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Players(sT).Players(QB).QB.PC(3) + .Teams(sT).Weather(2), "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Players(sT).Players(QB).QB.PC(4) + .Teams(sT).Weather(2), "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Players(sT).Players(QB).QB.PC(5) + .Teams(sT).Weather(2), "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Players(sT).Players(QB).QB.Intercept - .Teams(sT).Weather(5), "#0.00"), glGlobal.fBrush, Row, 6 + Offset, "R", 16)
            ' A QB Sack value of 20 is shown as 101 - 20 = 81.
            AddGridTB(glSeasonW.g_OtherStuff, Format(101 - .Players(sT).Players(QB).QB.Sack, "#0.00"), glGlobal.fBrush, Row, 7 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Players(sT).Players(QB).QB.BaseHUR, "#0.00"), glGlobal.fBrush, Row, 8 + Offset, "R", 16)

            ' tTOT(0) is never used. Each row below adds into tTOT exactly the values it displays,
            ' except where noted.
            Dim tTOT(8) As Single
            tTOT(1) += .Players(sT).Players(QB).QB.PC(1) + .Teams(sT).Weather(2) + .Teams(sT).Weather(4)
            tTOT(2) += .Players(sT).Players(QB).QB.PC(2) + .Teams(sT).Weather(2) + .Teams(sT).Weather(3)
            tTOT(3) += .Players(sT).Players(QB).QB.PC(3) + .Teams(sT).Weather(2)
            tTOT(4) += .Players(sT).Players(QB).QB.PC(4) + .Teams(sT).Weather(2)
            tTOT(5) += .Players(sT).Players(QB).QB.PC(5) + .Teams(sT).Weather(2)
            tTOT(6) += .Players(sT).Players(QB).QB.Intercept - .Teams(sT).Weather(5)
            tTOT(7) += 101 - .Players(sT).Players(QB).QB.Sack
            tTOT(8) += .Players(sT).Players(QB).QB.BaseHUR
            Row += 1

            'OL PR
            AddGridTB(glSeasonW.g_OtherStuff, "OL", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
            ' Only the HUR column gets offensive-line rows. Base OffPR, its injury change and the
            ' OL adjustment add up to BaseHUR + Game_OffPR + DefAdj(2).
            tTOT(8) += .Teams(sT).OffPR
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Teams(sT).OffPR, "#0.00"), glGlobal.fBrush, Row, 8 + Offset, "R", 16)

            'OL PR Adj
            Row += 1
            AddGridTB(glSeasonW.g_OtherStuff, "Inj", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Teams(sT).Game_OffPR - .Teams(sT).OffPR, "#0.00"), glGlobal.fBrush, Row, 8 + Offset, "R", 16)
            tTOT(8) += .Teams(sT).Game_OffPR - .Teams(sT).OffPR

            Row += 1
            AddGridTB(glSeasonW.g_OtherStuff, "OL Adj", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(glTeamDB(.Teams(sT).ID).DefAdj(2), "#0.00"), glGlobal.fBrush, Row, 8 + Offset, "R", 16)
            tTOT(8) += glTeamDB(.Teams(sT).ID).DefAdj(2)

            ' This pass-rush total also includes AllS_OffPR, which has no row of its own. It feeds
            ' only the tOL figure below.
            Dim tOffPR As Integer = fRoundMe0(.Players(sT).Players(QB).QB.BaseHUR + .Teams(sT).Game_OffPR + .Teams(sT).AllS_OffPR + glTeamDB(.Teams(sT).ID).DefAdj(2))

            'Calculate OL
            Dim defVal As Single = .Teams(1 - sT).Ratings.Sack
            ' The opponent's sack rating is scaled by how far tOffPR falls short of 101. A Sack of
            ' 20 with tOffPR 61 gives 20 * 40 / 100 = 8, which the Def row shows as -8.
            Dim tOL As Integer = fRoundMe0(defVal * (101 - tOffPR) / 100)

            'Weather
            Row += 1
            AddGridTB(glSeasonW.g_OtherStuff, "Wthr", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
            ' These weather values come from column 0 of the game-level Weather table whatever sT
            ' is. They are added on top of the team Weather terms already in the Base row.
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Weather(2, 0) + .Weather(4, 0), "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Weather(2, 0) + .Weather(3, 0), "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Weather(2, 0), "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Weather(2, 0), "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Weather(2, 0), "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(-.Weather(5, 0), "#0.00"), glGlobal.fBrush, Row, 6 + Offset, "R", 16)

            tTOT(1) += .Weather(2, 0) + .Weather(4, 0)
            tTOT(2) += .Weather(2, 0) + .Weather(3, 0)
            tTOT(3) += .Weather(2, 0)
            tTOT(4) += .Weather(2, 0)
            tTOT(5) += .Weather(2, 0)
            ' Weather(5, 0) lowers the Int total, matching its negated display.
            tTOT(6) -= .Weather(5, 0)

            'Defense
            Row += 1
            AddGridTB(glSeasonW.g_OtherStuff, "Def", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(tDEF(1), "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(tDEF(2), "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(tDEF(3), "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(tDEF(4), "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(tDEF(5), "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(-.Teams(1 - sT).Ratings.Intercept, "#0.00"), glGlobal.fBrush, Row, 6 + Offset, "R", 16)
            AddGridTB(glSeasonW.g_OtherStuff, Format(.Teams(1 - sT).Ratings.Sack, "#0.00"), glGlobal.fBrush, Row, 7 + Offset, "R", 16)
            ' Along with the sign of the Int column, this negated tOL is the part of the Def row
            ' taken away from the totals.
            AddGridTB(glSeasonW.g_OtherStuff, Format(-tOL, "#0.00"), glGlobal.fBrush, Row, 8 + Offset, "R", 16)

            tTOT(1) += tDEF(1)
            tTOT(2) += tDEF(2)
            tTOT(3) += tDEF(3)
            tTOT(4) += tDEF(4)
            tTOT(5) += tDEF(5)
            tTOT(6) -= .Teams(1 - sT).Ratings.Intercept
            tTOT(7) += .Teams(1 - sT).Ratings.Sack
            tTOT(8) -= tOL

            'RZ
            If .YardLine > 79 And sT = .Poss Then
                Dim tRZ As Single = .Players(sT).Players(QB).QB.RZP + FGetRZOpt(.YardLine)
                Row += 1
                AddGridTB(glSeasonW.g_OtherStuff, "RZ", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tRZ, "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tRZ, "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tRZ, "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tRZ, "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tRZ, "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
                tTOT(1) += tRZ
                tTOT(2) += tRZ
                tTOT(3) += tRZ
                tTOT(4) += tRZ
                tTOT(5) += tRZ
            End If


            'CGF
            If tCGF Then
                Row += 1
                AddGridTB(glSeasonW.g_OtherStuff, "CGF", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(-tCGF, "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(-tCGF, "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(-tCGF, "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(-tCGF, "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(-tCGF, "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(fGetINTCGF(sT), "#0.00"), glGlobal.fBrush, Row, 6 + Offset, "R", 16)
                tTOT(1) += -tCGF
                tTOT(2) += -tCGF
                tTOT(3) += -tCGF
                tTOT(4) += -tCGF
                tTOT(5) += -tCGF
                tTOT(6) += fGetINTCGF(sT)
            End If

            'Reciever
            Row += 1

            AddGridTB(glSeasonW.g_OtherStuff, "REC", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
            With .Players(sT).Players(tWR).Rec

                ' PCRL is shown under L only when Yds(1) is 5, and under ML when it is 4 or 5.
                ' Short depths always show PCRS.
                If .Yds(1) = 5 Then AddGridTB(glSeasonW.g_OtherStuff, Format(.PCRL, "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                If .Yds(1) > 3 Then AddGridTB(glSeasonW.g_OtherStuff, Format(.PCRL, "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.PCRS, "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.PCRS, "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(.PCRS, "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
                ' The totals take PCRL whatever Yds(1) is. The GAME row hides the L and ML totals
                ' with N/A when the receiver doesn't qualify.
                tTOT(1) += .PCRL
                tTOT(2) += .PCRL
                tTOT(3) += .PCRS
                tTOT(4) += .PCRS
                tTOT(5) += .PCRS

                Dim IAF As Integer = 0
                ' A fatigued receiver loses 8. Otherwise he loses twice his RedPlays, capped at 8.
                ' For example, 3 RedPlays give -6, and 5 give -10 capped to -8.
                If fIsFatigued(sT, tWR) = True Then
                    IAF = -8
                Else
                    Dim tRed As Integer = glGame(glGlobal.RTSGame).Players(sT).Players(tWR).RedPlays * 2
                    If tRed > 8 Then tRed = 8
                    If tRed > 0 Then IAF = -tRed
                End If

                ' A nonzero IAF counts as True, so the FAT row appears only when some penalty
                ' applies.
                If IAF Then
                    Row += 1
                    AddGridTB(glSeasonW.g_OtherStuff, "FAT", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                    If .Yds(1) = 5 Then AddGridTB(glSeasonW.g_OtherStuff, Format(IAF, "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                    If .Yds(1) > 3 Then AddGridTB(glSeasonW.g_OtherStuff, Format(IAF, "#0.00"), glGlobal.fBrush, Row, 2 + Offset, "R", 16)
                    AddGridTB(glSeasonW.g_OtherStuff, Format(IAF, "#0.00"), glGlobal.fBrush, Row, 3 + Offset, "R", 16)
                    AddGridTB(glSeasonW.g_OtherStuff, Format(IAF, "#0.00"), glGlobal.fBrush, Row, 4 + Offset, "R", 16)
                    AddGridTB(glSeasonW.g_OtherStuff, Format(IAF, "#0.00"), glGlobal.fBrush, Row, 5 + Offset, "R", 16)
                    tTOT(1) += IAF
                    tTOT(2) += IAF
                    tTOT(3) += IAF
                    tTOT(4) += IAF
                    tTOT(5) += IAF
                End If
                ' The Usage value is shown under L only, but is added to all five depth totals.
                If tPlay < 0 Then

                    Row += 1
                    AddGridTB(glSeasonW.g_OtherStuff, "Usage", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                    ' The penalty is 4 times |tPlay - 1|, negated. For example, tPlay -1 gives -(4
                    ' * 2) = -8.
                    AddGridTB(glSeasonW.g_OtherStuff, Format(-(4 * Math.Abs(tPlay - 1)), "#0.00"), glGlobal.fBrush, Row, 1 + Offset, "R", 16)
                    tTOT(1) += -(4 * Math.Abs(tPlay - 1))
                    tTOT(2) += -(4 * Math.Abs(tPlay - 1))
                    tTOT(3) += -(4 * Math.Abs(tPlay - 1))
                    tTOT(4) += -(4 * Math.Abs(tPlay - 1))
                    tTOT(5) += -(4 * Math.Abs(tPlay - 1))

                End If
                Row += 1
                AddGridTB(glSeasonW.g_OtherStuff, "GAME", glGlobal.hbrush, Row, 0 + Offset, "LB", 16)
                ' The L and ML totals are shown only under the same Yds(1) tests used for the REC
                ' cells.
                If .Yds(1) = 5 Then
                    AddGridTB(glSeasonW.g_OtherStuff, Format(fRoundMe0(tTOT(1)), "#0"), glGlobal.hbrush, Row, 1 + Offset, "RB", 16)
                Else
                    AddGridTB(glSeasonW.g_OtherStuff, "N/A", glGlobal.hbrush, Row, 1 + Offset, "R", 16)
                End If

                If .Yds(1) > 3 Then
                    AddGridTB(glSeasonW.g_OtherStuff, Format(fRoundMe0(tTOT(2)), "#0"), glGlobal.hbrush, Row, 2 + Offset, "RB", 16)
                Else
                    AddGridTB(glSeasonW.g_OtherStuff, "N/A", glGlobal.hbrush, Row, 2 + Offset, "R", 16)
                End If

                ' Totals are rounded through fRoundMe0 and shown in bold as whole numbers.
                AddGridTB(glSeasonW.g_OtherStuff, Format(fRoundMe0(tTOT(3)), "#0"), glGlobal.hbrush, Row, 3 + Offset, "RB", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(fRoundMe0(tTOT(4)), "#0"), glGlobal.hbrush, Row, 4 + Offset, "RB", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(fRoundMe0(tTOT(5)), "#0"), glGlobal.hbrush, Row, 5 + Offset, "RB", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(fRoundMe0(tTOT(6)), "#0"), glGlobal.hbrush, Row, 6 + Offset, "RB", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(fRoundMe0(tTOT(7)), "#0"), glGlobal.hbrush, Row, 7 + Offset, "RB", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(fRoundMe0(tTOT(8)), "#0"), glGlobal.hbrush, Row, 8 + Offset, "RB", 16)

            End With

            Row += 2

            ' The runner is chosen as the receiver was: the first RBNos entry from slot 1 without
            ' InjNew_Inj. If the list has one entry or fewer, RB stays 0.
            Dim RB As Integer = 0
            Dim j As Integer
            For j = 1 To .Teams(sT).RBNos.Count - 1

                RB = .Teams(sT).RBNos(j)

                If .Players(sT).Players(RB).InjNew_Inj = False Then Exit For
            Next

            With .Players(sT).Players(RB)
                AddGridTB(glSeasonW.g_OtherStuff, fGetNameP(.UID), glGlobal.hbrush, Row, 0 + Offset, "LB", 16, 1, 9)
                Row += 1
                ' tStr is reused for the nine RB column titles. This line has no row label in
                ' column 0.
                tStr = Split("Base*OL*OL Adj*Wthr*Def*Rest*RZ*CGF*RAT", "*")


                'Recalculate
                Dim tBackRat As Integer = .RB.Rat
                ' The current Rat and LGR are saved before RecalcRB so that tAdj can measure the
                ' change it made.
                Dim LGR As Integer = .RB.LGR

                RecalcRB(RB, sT, tBackRat, LGR)

                ' tAdj is the saved rating minus .RB.Rat after RecalcRB. Fatigue then takes off 5,
                ' or else one point per RedPlay capped at 5.
                Dim tAdj As Integer = tBackRat - .RB.Rat
                Dim i2 As Integer
                If fIsFatigued(sT, RB) Then
                    tAdj = tAdj - 5
                Else
                    i2 = .RedPlays
                    If i2 > 5 Then i2 = 5
                    If i2 > 0 Then tAdj = tAdj - i2
                End If


                ' Titles go in columns i3 + 1, the same as i3 + Offset while Offset is 1. The
                ' value cells below use those fixed column numbers directly.
                For i3 = 0 To UBound(tStr)
                    AddGridTB(glSeasonW.g_OtherStuff, tStr(i3), glGlobal.hbrush, Row, i3 + 1, "RB", 16)
                Next

                Row += 1

                ' tBase stacks base rating, team OffRun / 6.5, team run weather, opponent RunDef,
                ' the game-time run adjustment glGA DefAdj(1, sT), tAdj and the YPP/CGF terms.
                Dim tBase As Single = .RB.BaseRat + glTeamDB(glGA(glGlobal.RTSGame).TeamID(sT)).OffRun / 6.5 + glGame(glGlobal.RTSGame).Teams(sT).Weather(1)
                tBase += glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.RunDef + glGA(glGlobal.RTSGame).DefAdj(1, sT)
                tBase += tAdj + tRush - tCGF2
                ' vs is the game rating the RAT column shows before rounding: current Rat plus
                ' opponent RunDef, tRush and -tCGF2.
                Dim vs As Single = .RB.Rat + glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.RunDef + tRush - tCGF2
                Dim tDiff As Single = tBase - vs

                AddGridTB(glSeasonW.g_OtherStuff, Format(.RB.BaseRat, "#0.00"), glGlobal.fBrush, Row, 1, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glTeamDB(glGA(glGlobal.RTSGame).TeamID(sT)).OffRun / 6.5, "#0.00"), glGlobal.fBrush, Row, 2, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(sT).Weather(1), "#0.00"), glGlobal.fBrush, Row, 4, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.RunDef, "#0.00"), glGlobal.fBrush, Row, 5, "R", 16)

                ' The OL Adj column shows vs - tBase. For example, tBase 60 and vs 57 show -3.00.
                ' tBase includes glGA DefAdj(1, sT), which has no column of its own.
                AddGridTB(glSeasonW.g_OtherStuff, Format(-tDiff, "#0.00"), glGlobal.fBrush, Row, 3, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tAdj, "#0.00"), glGlobal.fBrush, Row, 6, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(tRush, "#0.00"), glGlobal.fBrush, Row, 7, "R", 16)
                AddGridTB(glSeasonW.g_OtherStuff, Format(-tCGF2, "#0.00"), glGlobal.fBrush, Row, 8, "R", 16)
                ' Math.Round with 0 digits uses .NET's default round-half-to-even, so 56.5 shows
                ' as 56 and 57.5 as 58.
                AddGridTB(glSeasonW.g_OtherStuff, Format(Math.Round(.RB.Rat + glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.RunDef + tRush - tCGF2, 0), "#0"), glGlobal.hbrush, Row, 9, "RB", 16)

            End With

        End With

        ' Only after the grid is filled is the breakdown panel shown and the play-call panel
        ' collapsed.
        glSeasonW.bdr_OtherStuff.Visibility = Visibility.Visible
        glSeasonW.bdr_playcall.Visibility = Visibility.Collapsed

    End Sub

End Module
