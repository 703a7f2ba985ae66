''' <summary>
''' Scores each player's part in one simulated game and adds those scores to season award tallies.
''' SetGameMVP walks every player row of the current game's GAStats table. For each row it sums
''' category points from the fGetMVP functions, writes offense, defense, special-teams and total
''' scores back into that row, and adds them to the player's season buckets in glUIDDB. It then
''' calls FinalizeMVP, which adds late go-ahead bonuses, picks the game MVP and copies its stat
''' line; unless running as an internet client, it also updates the weekly leaders and the schedule
''' entry. ArchiveOLDB separately spreads two team-level ratios from GATeam over a team's top-ranked
''' glDefDB players as SeasonOL credit.
''' </summary>
Module Archive_MVP
    ''' <summary>
    ''' sT is the side index used with TeamID and GATeam. Two passes each rank one team's glDefDB
    ''' players and share a weight among the top five. Credit goes to both the overall bucket
    ''' SeasonOL(0) and the conference bucket SeasonOL(iConf).
    ''' </summary>
    Public Sub ArchiveOLDB(ByVal sT As Integer)

        Dim D(,) As Integer
        Dim DT As Integer
        Dim I As Integer
        Dim J As Integer
        Dim iMax As Integer

        Dim iConf As Integer
        iConf = glTeamDB(glGA(glGlobal.RTSGame).TeamID(sT)).Conf
        ' Exhibitions, or a league with more than two conferences (Count - 1 > 2), put all
        ' conference credit in bucket 1 instead of the team's own conference.
        If glSeasonOpt.Exhibition Or glConfDB.Count - 1 > 2 Then iConf = 1
        Dim Avg As Single
        ' Avg stays 0 when GATeam(43) is 0, which avoids a divide by zero.
        If glGA(glGlobal.RTSGame).GATeam(43, sT) > 0 Then Avg = Math.Round(glGA(glGlobal.RTSGame).GATeam(44, sT) / glGA(glGlobal.RTSGame).GATeam(43, sT), 2)

        ' Each point of Avg below 6 takes 20 from a base of 120. For example, Avg 4.5 gives 120 -
        ' 30 = 90, and Avg 0 gives 0.
        Dim pOL As Integer = 120 - (20 * (6 - Avg))
        Dim Pass As Single
        ' Pass is GATeam(41) as a percentage of GATeam(34) + GATeam(41), rounded to two decimals
        ' before scaling. For example, 4 of 50 gives 8.
        If glGA(glGlobal.RTSGame).GATeam(34, sT) + glGA(glGlobal.RTSGame).GATeam(41, sT) > 0 Then Pass = Math.Round(glGA(glGlobal.RTSGame).GATeam(41, sT) / (glGA(glGlobal.RTSGame).GATeam(34, sT) + glGA(glGlobal.RTSGame).GATeam(41, sT)), 2) * 100
        ' Each percentage point takes 5 from 110, so Pass 8 gives 70, Pass 22 gives 0, and higher
        ' values turn the weight negative.
        Dim pDL As Integer = 110 - (5 * (Pass - 0))

        ' Column 0 holds the ranked stat and column 1 the glDefDB index; row 0 stays unused. A
        ' team needs at most 80 matching players, or the fill loop runs past the array.
        ReDim D(80, 1)

        J = 0
        For I = 1 To glDefDB.Count - 1
            If glDefDB(I).Team = glGA(glGlobal.RTSGame).TeamID(sT) Then
                J = J + 1
                D(J, 0) = glDefDB(I).Def.RunOff
                D(J, 1) = I
            End If
        Next
        Dim done As Boolean
        Dim Top3 As Integer

        ' Bubble sort into descending order by column 0, swapping the glDefDB index along with the
        ' value. It repeats full passes until one pass makes no swap.
        Do
            done = True
            For I = 1 To J - 1
                If D(I, 0) < D(I + 1, 0) Then
                    DT = D(I, 0)
                    D(I, 0) = D(I + 1, 0)
                    D(I + 1, 0) = DT
                    DT = D(I, 1)
                    D(I, 1) = D(I + 1, 1)
                    D(I + 1, 1) = DT

                    done = False
                End If
            Next
        Loop Until done = True

        ' Only the top five count, whatever the name Top3 says. iMax becomes the fifth-highest
        ' value, or the lowest one when the team has fewer. With no players at all, J is 0 and
        ' iMax reads the unused row 0.
        If J > 5 Then J = 5
        iMax = D(J, 0)

        ' Top3 sums the values of those top rows and serves as the denominator for each player's
        ' share.
        For I = 1 To J
            Top3 = Top3 + D(I, 0)
        Next
        ' Every row at or above the cutoff gets its share, so players tied with the fifth value
        ' also get credit. Example: values 10, 8, 6, 4, 2 give Top3 = 30, and with pOL 90 the top
        ' player adds 10 / 30 * 90 = 30.
        For I = 1 To 80
            If D(I, 0) >= iMax And D(I, 1) > 0 And Top3 > 0 Then
                glUIDDB(glDefDB(D(I, 1)).UID).MVP.SeasonOL(0) = glUIDDB(glDefDB(D(I, 1)).UID).MVP.SeasonOL(0) + (glDefDB(D(I, 1)).Def.RunOff / Top3) * pOL
                glUIDDB(glDefDB(D(I, 1)).UID).MVP.SeasonOL(iConf) = glUIDDB(glDefDB(D(I, 1)).UID).MVP.SeasonOL(iConf) + (glDefDB(D(I, 1)).Def.RunOff / Top3) * pOL
            End If
        Next

        ' The second pass reuses D, so the array and the running sum must be cleared first;
        ' otherwise rows and totals from the first ranking would leak in.
        J = 0
        ReDim D(80, 1)
        Top3 = 0
        For I = 1 To glDefDB.Count - 1
            ' Only players with OffPos above zero are ranked here. They are ranked by PROff
            ' instead of RunOff.
            If glDefDB(I).Def.OffPos > 0 And glDefDB(I).Team = glGA(glGlobal.RTSGame).TeamID(sT) Then

                J = J + 1
                D(J, 0) = glDefDB(I).Def.PROff
                D(J, 1) = I
            End If
        Next

        Do
            done = True
            For I = 1 To J - 1
                If D(I, 0) < D(I + 1, 0) Then
                    DT = D(I, 0)
                    D(I, 0) = D(I + 1, 0)
                    D(I + 1, 0) = DT
                    DT = D(I, 1)
                    D(I, 1) = D(I + 1, 1)
                    D(I + 1, 1) = DT

                    done = False
                End If
            Next
        Loop Until done = True

        If J > 5 Then J = 5
        iMax = D(J, 0)

        For I = 1 To J
            Top3 = Top3 + D(I, 0)
        Next
        ' Same sharing rule as the first pass, but weighted by pDL. The result also goes into
        ' SeasonOL, so a player can collect from both passes.
        For I = 1 To 80
            If D(I, 0) >= iMax And Top3 > 0 Then
                glUIDDB(glDefDB(D(I, 1)).UID).MVP.SeasonOL(0) = glUIDDB(glDefDB(D(I, 1)).UID).MVP.SeasonOL(0) + (glDefDB(D(I, 1)).Def.PROff / Top3) * pDL
                glUIDDB(glDefDB(D(I, 1)).UID).MVP.SeasonOL(iConf) = glUIDDB(glDefDB(D(I, 1)).UID).MVP.SeasonOL(iConf) + (glDefDB(D(I, 1)).Def.PROff / Top3) * pDL
            End If
        Next

    End Sub

    ''' <summary>
    ''' Order matters inside each row. fGetMVPFumble lowers the offense sum it receives, so it must
    ''' run after pO is complete and before Data(85) is written. FinalizeMVP runs last, because it
    ''' reads the Data(85) to Data(88) values written here.
    ''' </summary>
    Public Sub SetGameMVP()
        Dim pW, pO, pD, pR, pK, iC As Integer
        ' Rows 0 and 1 of GAStats are skipped; Data(0) is a player UID and Data(1) the side index
        ' into TeamID.
        For X As Integer = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
            With glGA(glGlobal.RTSGame).GAStats(X)
                pW = 0 : pO = 0 : pD = 0 : pR = 0 : pK = 0
                ' Same conference rule as in ArchiveOLDB: bucket 1 for exhibitions or more than
                ' two conferences, otherwise the player's team conference.
                If glSeasonOpt.Exhibition Or glConfDB.Count - 1 > 2 Then
                    iC = 1
                Else
                    iC = glTeamDB(glGA(glGlobal.RTSGame).TeamID(.Data(1))).Conf
                End If
                pW = fGetMVPWin(X)
                pO = fGetMVPQB(X)
                pO = pO + fGetMVPRB(X)
                pO = pO + fGetMVPWR(X)
                ' fGetMVPKick ranks Data(87) before it is overwritten below, so it sees the value
                ' the row held on entry. Kicking points are then counted again inside the
                ' special-teams sum pR.
                pK = fGetMVPKick(X)
                pR = pK
                pR = pR + fGetMVPReturn(X, iC)
                pD = fGetMVPFumble(X, iC, pO)
                pD = pD + fGetMVPDef(X)
                ' The win bonus pW is added into each of the three category scores as well as into
                ' the total.
                .Data(88) = pW + pO + pD + pR
                .Data(85) = pW + pO
                .Data(86) = pW + pD
                .Data(87) = pW + pR
                glUIDDB(.Data(0)).MVP.SeasonO(0) += .Data(85)
                glUIDDB(.Data(0)).MVP.SeasonO(iC) += .Data(85)
                ' pW is reused to hold Star(1) from the first glDefDB entry with this UID, or 0
                ' when none matches. It feeds only the season defense buckets, not the game's
                ' Data(86).
                pW = 0
                For Y As Integer = 1 To glDefDB.Count - 1
                    If glGA(glGlobal.RTSGame).GAStats(X).Data(0) = glDefDB(Y).UID Then
                        pW = glDefDB(Y).Def.Star(1)
                        Exit For
                    End If
                Next
                glUIDDB(.Data(0)).MVP.SeasonD(0) += (pD + pW)
                glUIDDB(.Data(0)).MVP.SeasonD(iC) += (pD + pW)
                glUIDDB(.Data(0)).MVP.SeasonK(0) += pK
                glUIDDB(.Data(0)).MVP.SeasonK(iC) += pK
                ' Season special-teams credit is the full Data(87), which already includes the win
                ' bonus and kicking points.
                glUIDDB(.Data(0)).MVP.SeasonST(0) += .Data(87)
                glUIDDB(.Data(0)).MVP.SeasonST(iC) += .Data(87)
            End With
        Next
        FinalizeMVP()
    End Sub

    ''' <summary>
    ''' Linear search of the game rows from index 2. It returns 0 when the UID is absent, so callers
    ''' then write into row 0.
    ''' </summary>
    Public Function fFindUID(ByVal iD As Integer) As Integer
        For I As Integer = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
            If glGA(glGlobal.RTSGame).GAStats(I).Data(0) = iD Then
                Return I
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' FinalizeMVP mirrors the go-ahead records into GAS and adds a clutch bonus to the players
    ''' behind them. It then crowns the highest Data(88) as game MVP and records that player's line.
    ''' </summary>
    Public Sub FinalizeMVP()
        With glGA(glGlobal.RTSGame)
            .GAS.Def = .MVP.DefTD
            .GAS.fg = .MVP.GAFG
            .GAS.QB = .MVP.GAQB
            .GAS.Qtr = .MVP.GAQtr
            .GAS.Safety = .MVP.GASaf
            .GAS.Sec = .MVP.GASec
            .GAS.TD = .MVP.GATD

            Dim pC As Integer
            ' pC is the late-game bump. It is 1 in the third quarter with GASec at most 450. In
            ' the fourth quarter it is 1 for 451 to 900, 2 for 120 to 450, and 3 otherwise. Any
            ' later quarter gets 3. Example: fourth quarter with GASec 300 gives 2.
            If .MVP.GAQtr = 3 And .MVP.GASec <= 450 Then pC = 1
            If .MVP.GAQtr = 4 Then
                Select Case .MVP.GASec
                    Case 451 To 900
                        pC = 1
                    Case 120 To 450
                        pC = 2
                    Case Else
                        pC = 3
                End Select
            End If
            If .MVP.GAQtr > 4 Then pC = 3

            Dim iU As Integer
            ' Go-ahead bonuses apply only after the second quarter. Each one is added to the
            ' matching category score and to the total Data(88).
            If .MVP.GAQtr > 2 Then
                If .MVP.GATD > 0 Then
                    ' A go-ahead touchdown scores as defense when flagged DefTD and as special
                    ' teams when flagged STTD. When neither flag is set, it scores as offense.
                    If .MVP.DefTD Then
                        iU = fFindUID(.MVP.GATD)
                        .GAStats(iU).Data(86) += glMVP.DefGoAhead + pC
                        .GAStats(iU).Data(88) += glMVP.DefGoAhead + pC
                    ElseIf .MVP.STTD Then
                        iU = fFindUID(.MVP.GATD)
                        .GAStats(iU).Data(87) += glMVP.STGoAhead + pC
                        .GAStats(iU).Data(88) += glMVP.STGoAhead + pC
                    Else
                        iU = fFindUID(.MVP.GATD)
                        .GAStats(iU).Data(85) += glMVP.OffGoAhead + pC
                        .GAStats(iU).Data(88) += glMVP.OffGoAhead + pC
                    End If
                End If
                If .MVP.GAQB > 0 Then
                    iU = fFindUID(.MVP.GAQB)
                    .GAStats(iU).Data(85) += glMVP.OffGoAhead + pC
                    .GAStats(iU).Data(88) += glMVP.OffGoAhead + pC
                End If
                If .MVP.GASaf > 0 Then
                    iU = fFindUID(.MVP.GASaf)
                    .GAStats(iU).Data(86) += glMVP.DefGoAhead + pC
                    .GAStats(iU).Data(88) += glMVP.DefGoAhead + pC
                End If
                If .MVP.GAFG > 0 Then
                    iU = fFindUID(.MVP.GAFG)
                    .GAStats(iU).Data(87) += glMVP.KGoAhead + pC
                    .GAStats(iU).Data(88) += glMVP.KGoAhead + pC
                End If
            End If
            Dim iP As Integer
            Dim pMVP As Integer
            Dim [iS] As Integer
            ' Keeps the highest Data(88), starting from 0. On an equal total, the player on the
            ' winning side (MVP.win) takes over only if the current holder is not on that side. If
            ' no total beats zero and no winner ties at zero, iP and [iS] stay 0.
            For X As Integer = 2 To .GAStats.Count - 1
                With .GAStats(X)
                    If .Data(88) > pMVP Then
                        iP = .Data(0)
                        [iS] = X
                        pMVP = .Data(88)
                    ElseIf .Data(88) = pMVP And (.Data(1) = glGA(glGlobal.RTSGame).MVP.win And Not (glGA(glGlobal.RTSGame).GAStats([iS]).Data(1) = glGA(glGlobal.RTSGame).MVP.win)) Then
                        iP = .Data(0)
                        pMVP = .Data(88)
                        [iS] = X
                    End If
                End With
            Next
            .MVP.MVPStats(0) = pMVP

            .MVP.MVPPlayer = iP
            ' The MVP count is bumped on whatever row was chosen, including row 0 when no player
            ' qualified.
            glUIDDB(.MVP.MVPPlayer).MVP.Game += 1
            .MVP.MVPTeam = .GAStats([iS]).Data(1)

            ' MVPStats slots are filled from the chosen row's Data fields in a fixed mapping. Slot
            ' 3 is computed by GetQBRating rather than copied.
            .MVP.MVPStats(1) = .GAStats([iS]).Data(4)
            .MVP.MVPStats(2) = .GAStats([iS]).Data(6)
            .MVP.MVPStats(3) = GetQBRating([iS])
            .MVP.MVPStats(4) = .GAStats([iS]).Data(11)
            .MVP.MVPStats(5) = .GAStats([iS]).Data(13)
            .MVP.MVPStats(6) = .GAStats([iS]).Data(78)
            .MVP.MVPStats(7) = .GAStats([iS]).Data(79)
            .MVP.MVPStats(8) = .GAStats([iS]).Data(81)
            .MVP.MVPStats(9) = .GAStats([iS]).Data(20)
            .MVP.MVPStats(10) = .GAStats([iS]).Data(24)

            .MVP.MVPStats(13) = .GAStats([iS]).Data(22)
            .MVP.MVPStats(14) = .GAStats([iS]).Data(26)
            .MVP.MVPStats(18) = .GAStats([iS]).Data(33)
            .MVP.MVPStats(19) = .GAStats([iS]).Data(29)
            .MVP.MVPStats(20) = .GAStats([iS]).Data(31)
            .MVP.MVPStats(21) = .GAStats([iS]).Data(30)
            .MVP.MVPStats(22) = .GAStats([iS]).Data(35)
            .MVP.MVPStats(11) = .GAStats([iS]).Data(90)
            .MVP.MVPStats(12) = .GAStats([iS]).Data(19)
            ' Slots 15 and 16 combine Data(60) with Data(64) and Data(61) with Data(65), the same
            ' pairs fGetMVPReturn scores together.
            .MVP.MVPStats(15) = .GAStats([iS]).Data(60) + .GAStats([iS]).Data(64)
            .MVP.MVPStats(16) = .GAStats([iS]).Data(61) + .GAStats([iS]).Data(65)
            .MVP.MVPStats(17) = .GAStats([iS]).Data(37)
            Dim iWeek As Integer = glGA(glGlobal.RTSGame).ID
            ' Weekly leaders and the schedule copy are written only when this instance is not an
            ' internet client.
            If glInternet.AmIClient = False Then
                'Set Weekly MVP
                For X As Integer = 2 To .GAStats.Count - 1
                    With .GAStats(X)
                        ' Slots 0, 1 and 2 of the week track the best offense, defense and
                        ' special-teams scores. The strict comparison keeps the earlier holder
                        ' when scores tie.
                        If .Data(85) > glSeasonOpt.MVPWeekTot(glScheduleDB(iWeek).Week, 0) Then
                            glSeasonOpt.MVPWeekTot(glScheduleDB(iWeek).Week, 0) = .Data(85)
                            glSeasonOpt.MVPWeek(glScheduleDB(iWeek).Week, 0) = .Data(0)
                            glSeasonOpt.MVPWeekTm(glScheduleDB(iWeek).Week, 0) = glGA(glGlobal.RTSGame).TeamID(.Data(1))
                        End If
                        If .Data(86) > glSeasonOpt.MVPWeekTot(glScheduleDB(iWeek).Week, 1) Then
                            glSeasonOpt.MVPWeekTot(glScheduleDB(iWeek).Week, 1) = .Data(86)
                            glSeasonOpt.MVPWeek(glScheduleDB(iWeek).Week, 1) = .Data(0)
                            glSeasonOpt.MVPWeekTm(glScheduleDB(iWeek).Week, 1) = glGA(glGlobal.RTSGame).TeamID(.Data(1))
                        End If
                        If .Data(87) > glSeasonOpt.MVPWeekTot(glScheduleDB(iWeek).Week, 2) Then
                            glSeasonOpt.MVPWeekTot(glScheduleDB(iWeek).Week, 2) = .Data(87)
                            glSeasonOpt.MVPWeek(glScheduleDB(iWeek).Week, 2) = .Data(0)
                            glSeasonOpt.MVPWeekTm(glScheduleDB(iWeek).Week, 2) = glGA(glGlobal.RTSGame).TeamID(.Data(1))
                        End If
                    End With
                Next
                'END WEEKLY MVP

                For X As Integer = 0 To 25
                    ' Copies 26 stat slots (0 to 25) into the schedule entry for this game ID,
                    ' along with the MVP player and side.
                    glScheduleDB(iWeek).MVPStats(X) = .MVP.MVPStats(X)
                    glScheduleDB(iWeek).MVPTeam = .MVP.MVPTeam
                    glScheduleDB(iWeek).MVP = .MVP.MVPPlayer
                Next
            End If

        End With
    End Sub

    ''' <summary>
    ''' Winners get glMVP.win. Losers get a value banded by the final margin, with 2 more taken off
    ''' when Is_Def holds for the player and team. iP has no declared type, so it arrives as Object.
    ''' </summary>
    Public Function fGetMVPWin(ByVal iP) As Integer
        Dim pMVP As Integer
        With glGA(glGlobal.RTSGame).GAStats(iP)
            If .Data(1) = glGA(glGlobal.RTSGame).MVP.win Then
                pMVP = glMVP.win
            Else
                ' A margin of 0 matches no band, so pMVP stays 0. Example: 24 to 17 is a margin of
                ' 7 and gives Lose7.
                Dim pDif As Integer = Math.Abs(glGA(glGlobal.RTSGame).Pts(0, 0) - glGA(glGlobal.RTSGame).Pts(0, 1))
                Select Case pDif
                    Case 1 To 7
                        pMVP = glMVP.Lose7
                    Case 8 To 21
                        pMVP = glMVP.Lose14
                    Case Is > 21
                        pMVP = glMVP.Lose21
                End Select
                If Is_Def(.Data(0), glGA(glGlobal.RTSGame).TeamID(.Data(1))) Then pMVP = pMVP - 2
            End If
        End With
        Return pMVP
    End Function

    ''' <summary>
    ''' Scores only rows with Data(2) above 8. It adds yard, touchdown and rating points, then
    ''' subtracts interception points.
    ''' </summary>
    Public Function fGetMVPQB(ByVal iP As Integer) As Integer
        Dim pC, pTotal, pQBR As Integer
        pTotal = 0
        With glGA(glGlobal.RTSGame).GAStats(iP)
            If .Data(2) > 8 Then
                ' Threshold pattern used throughout: the string holds fixed three-character
                ' numbers, and pC starts as their count. The loop stops at the first threshold not
                ' below the stat and leaves that threshold's position minus one. Example:
                ' thresholds 5, 10, 20 with a stat of 12 give 2, and a stat of 25 never matches
                ' and keeps 3.
                pC = Len(glMVP.PassYards) / 3
                For X As Integer = 1 To pC
                    If .Data(4) <= Val(Mid(glMVP.PassYards, 1 + (X - 1) * 3, 3)) Then
                        pC = X - 1
                        Exit For
                    End If
                Next
                ' Bonus steps on top of the banded yard score: one more at each of 300, 400 and
                ' 500 in Data(4).
                If .Data(4) >= 300 Then pC += 1
                If .Data(4) >= 400 Then pC += 1
                If .Data(4) >= 500 Then pC += 1
                pTotal = pTotal + pC

                pC = Len(glMVP.OffTD) / 3
                For X As Integer = 1 To pC
                    If .Data(6) <= Val(Mid(glMVP.OffTD, 1 + (X - 1) * 3, 3)) Then
                        pC = X - 1
                        Exit For
                    End If
                Next
                pTotal = pTotal + pC

                pQBR = GetQBRating(iP)
                If .Data(2) > 15 Then 'To give max rating player who didn't throw that much (3 for example who complete 3 TDs without ints.
                    pC = Len(glMVP.PassRating) / 3
                    For X As Integer = 1 To pC
                        If Math.Round(pQBR, 0) <= Val(Mid(glMVP.PassRating, 1 + (X - 1) * 3, 3)) Then
                            pC = X - 1
                            Exit For
                        End If
                    Next
                    ' Completion share adds 1 above 70, 2 above 80 and 3 above 90. Example: 20 of
                    ' 25 is exactly 80, so it adds just 1.
                    Dim pC2 As Single = .Data(3) / .Data(2) * 100
                    If pC2 > 70 Then pC += 1
                    If pC2 > 80 Then pC += 1
                    If pC2 > 90 Then pC += 1
                    pTotal = pTotal + pC
                End If

                ' Data(7) is ranked on the OffInt thresholds, and that rank is taken away from the
                ' total.
                pC = Len(glMVP.OffInt) / 3
                For X As Integer = 1 To pC
                    If .Data(7) <= Val(Mid(glMVP.OffInt, 1 + (X - 1) * 3, 3)) Then
                        pC = X - 1
                        Exit For
                    End If
                Next
                pTotal = pTotal - pC 'sHOULD Be NEGATIVE

            End If
        End With
        Return pTotal
    End Function

    ''' <summary>
    ''' Adds nothing unless Data(10) is above zero. Data(11) is ranked on Rushing and Data(13) on
    ''' OffTD.
    ''' </summary>
    Public Function fGetMVPRB(ByVal iP As Integer) As Integer
        'SR
        Dim pC As Integer = Len(glMVP.Rushing) / 3
        Dim X As Integer
        Dim pTotal As Integer
        With glGA(glGlobal.RTSGame).GAStats(iP)
            If .Data(10) > 0 Then
                'SR (First = BONUS) - Scheme
                For X = 1 To pC
                    If .Data(11) <= Val(Mid(glMVP.Rushing, 1 + (X - 1) * 3, 3)) Then
                        pC = X - 1
                        Exit For
                    End If
                Next
                'Bonus SR
                If .Data(10) >= 100 Then pC = pC + 1
                If .Data(10) >= 150 Then pC = pC + 1
                If .Data(10) >= 200 Then pC = pC + 1
                ' Steps at 100, 150 and 200 in Data(10) add up to 3 more on top of the Data(11)
                ' rank.
                pTotal = pC

                pC = Len(glMVP.OffTD) / 3
                For X = 1 To pC
                    If .Data(13) <= Val(Mid(glMVP.OffTD, 1 + (X - 1) * 3, 3)) Then
                        pC = X - 1
                        Exit For
                    End If
                Next
                pTotal = pTotal + pC
            End If
        End With
        Return pTotal
    End Function

    ''' <summary>
    ''' No gate here, so every row is scored. A row with zeros gets 0 for a category whenever that
    ''' category's first threshold is zero or more.
    ''' </summary>
    Public Function fGetMVPWR(ByVal iP As Integer) As Integer
        Dim X As Integer
        With glGA(glGlobal.RTSGame).GAStats(iP)
            'Receive (First = BONUS)
            Dim pC As Integer = Len(glMVP.Catches) / 3
            For X = 1 To pC
                If .Data(78) <= Val(Mid(glMVP.Catches, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            Dim pTotal As Integer = pC

            'OFF TD
            pC = Len(glMVP.OffTD) / 3
            For X = 1 To pC
                If .Data(81) <= Val(Mid(glMVP.OffTD, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            pTotal = pTotal + pC

            'RECEIVING YARDS
            pC = Len(glMVP.Receiving) / 3
            For X = 1 To pC
                If .Data(79) <= Val(Mid(glMVP.Receiving, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            pTotal = pTotal + pC
            Return pTotal
        End With
    End Function

    ''' <summary>
    ''' Returns the rank of Data(87) on the Kicking thresholds; see SetGameMVP for when Data(87) is
    ''' read.
    ''' </summary>
    Public Function fGetMVPKick(ByVal iP As Integer) As Integer
        Dim X As Integer
        Dim pC As Integer
        With glGA(glGlobal.RTSGame).GAStats(iP)
            pC = Len(glMVP.Kicking) / 3
            For X = 1 To pC
                If .Data(87) <= Val(Mid(glMVP.Kicking, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            Return pC
        End With
    End Function

    ''' <summary>
    ''' Returns points for combined return yards plus 3 per return touchdown. As a side effect, it
    ''' also adds separate punt-return and kick-return scores to the season SeasonPR and SeasonKR
    ''' buckets.
    ''' </summary>
    Public Function fGetMVPReturn(ByVal iP As Integer, ByVal iConf As Integer) As Integer
        Dim X As Integer
        Dim pC As Integer
        With glGA(glGlobal.RTSGame).GAStats(iP)
            pC = Len(glMVP.STYards) / 3
            For X = 1 To pC
                If .Data(60) + .Data(64) <= Val(Mid(glMVP.STYards, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            ' Each positive rank is lowered by one, so the first band above the lowest earns
            ' nothing. Example: rank 4 with one return touchdown gives 3 + 3 = 6.
            If pC > 0 Then pC = pC - 1
            Dim pTotal As Integer = pC

            pTotal = pTotal + ((.Data(61) + .Data(65)) * 3) 'TDs
            pC = Len(glMVP.PRet) / 3
            For X = 1 To pC
                If .Data(64) <= Val(Mid(glMVP.PRet, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            If pC > 0 Then pC = pC - 1
            pC = pC + (.Data(65) * 3)
            ' The punt-return and kick-return sub-scores go only to season buckets; they do not
            ' change the returned value.
            glUIDDB(.Data(0)).MVP.SeasonPR(0) = glUIDDB(.Data(0)).MVP.SeasonPR(0) + pC
            glUIDDB(.Data(0)).MVP.SeasonPR(iConf) = glUIDDB(.Data(0)).MVP.SeasonPR(iConf) + pC

            pC = Len(glMVP.KRet) / 3
            For X = 1 To pC
                If .Data(60) <= Val(Mid(glMVP.KRet, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            If pC > 0 Then pC = pC - 1
            pC = pC + (.Data(61) * 3)
            glUIDDB(.Data(0)).MVP.SeasonKR(0) = glUIDDB(.Data(0)).MVP.SeasonKR(0) + pC
            glUIDDB(.Data(0)).MVP.SeasonKR(iConf) = glUIDDB(.Data(0)).MVP.SeasonKR(iConf) + pC
            Return pTotal
        End With
    End Function

    ''' <summary>
    ''' MVPO is ByRef: the OffFumb rank of Data(16) is subtracted from the caller's offense sum. The
    ''' returned value holds only the Data(90) and Data(19) ranks, which count toward defense.
    ''' </summary>
    Public Function fGetMVPFumble(ByVal iP As Integer, ByVal iConf As Integer, ByRef MVPO As Integer) As Integer
        Dim X As Integer
        Dim pC As Integer
        Dim pT As Integer
        With glGA(glGlobal.RTSGame).GAStats(iP)
            'Fumble
            pC = Len(glMVP.Fumb) / 3
            For X = 1 To pC
                If .Data(90) <= Val(Mid(glMVP.Fumb, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            pT = pT + pC

            'Defensive TD
            pC = Len(glMVP.DefTD) / 3
            For X = 1 To pC
                If .Data(19) <= Val(Mid(glMVP.DefTD, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            pT = pT + pC

            'OffFumb
            pC = Len(glMVP.OffFumb) / 3
            For X = 1 To pC
                If .Data(16) <= Val(Mid(glMVP.OffFumb, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            ' Changing MVPO here is what lowers Data(85) and Data(88) in SetGameMVP.
            MVPO = MVPO - pC
            Return pT
        End With
    End Function

    ''' <summary>
    ''' Starts at -3, so a row with no defensive stats and zero-or-higher first thresholds ends at
    ''' -3. SetGameMVP adds that into every player's defense score.
    ''' </summary>
    Public Function fGetMVPDef(ByVal iP As Integer) As Integer
        Dim X As Integer
        Dim pC As Integer
        Dim pT As Integer = -3 'Position weight and base to 0
        With glGA(glGlobal.RTSGame).GAStats(iP)
            pC = Len(glMVP.Tackles) / 3
            For X = 1 To pC
                ' Two tackles are taken off before ranking, so a player needs more than two for
                ' the count to exceed what zero tackles would get.
                If .Data(33) - 2 <= Val(Mid(glMVP.Tackles, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            pT = pT + pC

            'STUFF
            pC = Len(glMVP.Stuffs) / 3
            For X = 1 To pC
                If .Data(29) <= Val(Mid(glMVP.Stuffs, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            pT = pT + pC

            'Interception
            pC = Len(glMVP.Intercept) / 3
            For X = 1 To pC
                If .Data(20) <= Val(Mid(glMVP.Intercept, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            pT = pT + pC

            'Sacks
            pC = Len(glMVP.Sack) / 3
            For X = 1 To pC
                If .Data(24) <= Val(Mid(glMVP.Sack, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            pT = pT + pC

            'Defensive TD
            pC = Len(glMVP.DefTD) / 3
            For X = 1 To pC
                If .Data(22) <= Val(Mid(glMVP.DefTD, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            pT = pT + pC

            'TO
            pC = Len(glMVP.DefTD) / 3
            ' Data(26) is ranked on the DefTD thresholds, not a table of its own.
            For X = 1 To pC
                If .Data(26) <= Val(Mid(glMVP.DefTD, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            pT = pT + pC

            pC = Len(glMVP.FF) / 3
            For X = 1 To pC
                If .Data(35) <= Val(Mid(glMVP.FF, 1 + (X - 1) * 3, 3)) Then
                    pC = X - 1
                    Exit For
                End If
            Next
            pT = pT + pC

            ' The total is seven ranks added to the -3 base.
            Return pT
        End With
    End Function


End Module
