''' <summary>
''' Folds one played game into the game-record archive. It covers team highs and lows for each
''' franchise and for franchise 0, then each player's game log, individual game records and
''' highlight lists. ArchiveEncGame loads the box score through fLoad_GA and runs 50 team values for
''' each side through the offense and defense books, then always calls ArchiveEncGameInd.
''' ArchiveEncGameInd checks that glGA(0) really is this game, then handles every player row, using
''' fEncGameLogStats for the log text and AddEncIndHighlights for the ranked highlight lists. All of
''' it reads the shared glGA(0) box score and writes into the global glEncFranchises, glEncPlayers
''' and highlight lists. Callers must therefore pass franchise, team, year and schedule indices that
''' belong to the same game.
''' </summary>
Module Enc_Archive_Game


    ''' <summary>
    ''' F1/F2 index glEncFranchises and T1/T2 the teams handed on to the individual archive. mYear
    ''' indexes glEncYear and is stored as YearH/YearL. iSched is both the id loaded through
    ''' fLoad_GA and the GameH/GameL stored with each record.
    ''' </summary>
    Public Sub ArchiveEncGame(ByVal iSched As Integer, ByVal F1 As Integer, ByVal F2 As Integer, ByVal T1 As Integer, ByVal T2 As Integer, ByVal mYear As Integer, ByVal bPlayoff As Boolean, ByVal bChamp As Boolean)
        Dim s() As String
        Dim t As Integer
        Dim z As Integer
        Dim F1T As Integer
        Dim F2T As Integer

        ' --- ARCHIVE PROGGY ---
        If bPlayoff Or bChamp Then
            ' Playoff and championship games share one progress line with a fixed total of 31.
            ' glGlobal.Year is overwritten here as a side effect in both branches.
            glGlobal.Year = glEncYear(mYear).Name & " Playoffs"
            glGlobal.V9Msg.Text = "Archiving - " & glGlobal.Year & " Game " & Format(iSched, "") & "/31"
            glGlobal.V9Msg.Refresh()
        Else
            glGlobal.Year = glEncYear(mYear).Name
            ' Regular-season progress repaints only on games 1, 21, 41 and so on, to keep
            ' refreshes rare. The total shown is glScheduleDB.Count - 1.
            If iSched Mod 20 = 1 Then
                glGlobal.V9Msg.Text = "Archiving - " & glGlobal.Year & " Game " & Format(iSched, "") & "/" & Format(glScheduleDB.Count - 1, "")
                glGlobal.V9Msg.Refresh()
            End If
        End If

        glGlobal.RTSGame = 0
        ' Team books are updated only when fLoad_GA returns True, and everything below reads side
        ' z of glGA(0).GATeam.
        If fLoad_GA(iSched, True, 0) Then

            ' Books are created lazily. The first game a franchise appears in gives each of its
            ' six team books 51 entries, with slot 0 unused because values land at t + 1. Only
            ' GameRecOff's count is tested, so the six lists have to grow together.
            If glEncFranchises(F1).GameRecOff.Count = 0 Then
                For t = 0 To 50
                    glEncFranchises(F1).GameRecOff.Add(New c_EncTR)
                    glEncFranchises(F1).GameRecOffPO.Add(New c_EncTR)
                    glEncFranchises(F1).GameRecDef.Add(New c_EncTR)
                    glEncFranchises(F1).GameRecDefPO.Add(New c_EncTR)
                    glEncFranchises(F1).GameRecDefChamp.Add(New c_EncTR)
                    glEncFranchises(F1).GameRecOffChamp.Add(New c_EncTR)

                Next
            End If

            If glEncFranchises(F2).GameRecOff.Count = 0 Then
                For t = 0 To 50
                    glEncFranchises(F2).GameRecOff.Add(New c_EncTR)
                    glEncFranchises(F2).GameRecOffPO.Add(New c_EncTR)
                    glEncFranchises(F2).GameRecDef.Add(New c_EncTR)
                    glEncFranchises(F2).GameRecDefPO.Add(New c_EncTR)
                    glEncFranchises(F2).GameRecDefChamp.Add(New c_EncTR)
                    glEncFranchises(F2).GameRecOffChamp.Add(New c_EncTR)
                Next
            End If

            ' Franchise 0 holds the league-wide books and is sized the same way, once.
            If glEncFranchises(0).GameRecOff.Count = 0 Then
                For t = 0 To 50
                    glEncFranchises(0).GameRecOff.Add(New c_EncTR)
                    glEncFranchises(0).GameRecOffPO.Add(New c_EncTR)
                    glEncFranchises(0).GameRecDef.Add(New c_EncTR)
                    glEncFranchises(0).GameRecDefPO.Add(New c_EncTR)
                    glEncFranchises(0).GameRecDefChamp.Add(New c_EncTR)
                    glEncFranchises(0).GameRecOffChamp.Add(New c_EncTR)
                Next
            End If

            ' Each side is handled in turn. Pass z = 0 credits side 0's figures to F1's offense
            ' book and the same figures to F2's defense book, as what F2 allowed. Pass z = 1 swaps
            ' the franchises and reads side 1.
            For z = 0 To 1
                F1T = F1
                F2T = F2

                If z = 1 Then
                    F1T = F2
                    F2T = F1
                End If
                ' The 50 codes fill record slots 1 to 50 in order. Most codes are GATeam rows read
                ' straight. The ten codes caught by the next Select (-1, 0, 32, 121, 123, 125,
                ' 133, 134, 136, 137) are sums, ratios or a rating instead, so row 32 itself is
                ' never read raw. Example: t = 0 reads code 0, and the sum of rows 36 and 44 less
                ' row 42 goes to slot 1.
                s = Split("0*19*20*142*21*22*123*34*35*121*39*36*-1*32*40*41*43*44*125*46*45*35*36*32*39*38*115*114*61*62*93*97*150*153*156*50*51*136*137*53*84*85*134*86*87*88*89*133*90*91", "*")
                For t = 0 To UBound(s)
                    Dim i As Single
                    Dim j As Single
                    i = Val(s(t))
                    j = 0.0

                    ' Every ratio stays at 0 when its divisor row is 0 or less, so no division by
                    ' zero reaches the books.
                    Select Case i
                        Case -1
                            If glGA(0).GATeam(34, z) > 0 Then j = CType(glGA(0).GATeam(36, z) / glGA(0).GATeam(34, z), Single)
                        Case 0
                            j = glGA(0).GATeam(36, z) + glGA(0).GATeam(44, z) - glGA(0).GATeam(42, z)
                        Case 32
                            If glGA(0).GATeam(35, z) > 0 Then j = CType(glGA(0).GATeam(36, z) / glGA(0).GATeam(35, z), Single)
                        Case 121
                            If glGA(0).GATeam(34, z) > 0 Then j = CType(glGA(0).GATeam(35, z) / glGA(0).GATeam(34, z), Single)
                        Case 123
                            ' Passer rating from fGetQBRate, with rows 34, 35, 36, 40 and 39
                            ' passed in that order.
                            j = CType(fGetQBRate(glGA(0).GATeam(34, z), glGA(0).GATeam(35, z), glGA(0).GATeam(36, z), glGA(0).GATeam(40, z), glGA(0).GATeam(39, z)), Single)
                        Case 125
                            If glGA(0).GATeam(43, z) > 0 Then j = CType(glGA(0).GATeam(44, z) / glGA(0).GATeam(43, z), Single)
                        Case 133
                            If glGA(0).GATeam(88, z) > 0 Then j = CType(glGA(0).GATeam(89, z) / glGA(0).GATeam(88, z), Single)
                        Case 134
                            If glGA(0).GATeam(84, z) > 0 Then j = CType(glGA(0).GATeam(85, z) / glGA(0).GATeam(84, z), Single)
                        Case 136
                            If glGA(0).GATeam(50, z) > 0 Then j = CType((glGA(0).GATeam(51, z) - glGA(0).GATeam(52, z)) / glGA(0).GATeam(50, z), Single)
                        Case 137
                            If glGA(0).GATeam(50, z) > 0 Then j = CType(glGA(0).GATeam(51, z) / glGA(0).GATeam(50, z), Single)
                        Case Else
                            j = glGA(0).GATeam(CInt((i)), z)
                    End Select

                    ' --- Screen Out ---
                    Select Case i
                        ' Derived rates count only with enough volume behind them. For example,
                        ' with row 34 at 19, codes -1, 123, 121 and 32 all become 0. Since lows
                        ' need j > 0, a zeroed rate can never become a low record.
                        Case -1, 123, 121, 32
                            If glGA(0).GATeam(34, z) < 20 Then j = 0.0
                        Case 125
                            If glGA(0).GATeam(43, z) < 10 Then j = 0.0
                        Case 136, 137
                            If glGA(0).GATeam(50, z) < 4 Then j = 0.0
                        Case 134
                            If glGA(0).GATeam(84, z) < 3 Then j = 0.0
                        Case 133
                            If glGA(0).GATeam(88, z) < 3 Then j = 0.0
                    End Select


                    ' bPlayoff is tested first, so a game flagged both playoff and championship
                    ' goes only to the playoff books here. Each branch updates four books: F1T's
                    ' offense, F2T's defense, and the same pair under franchise 0.
                    If bPlayoff Then
                        With glEncFranchises(F1T).GameRecOffPO(t + 1)
                            ' An equal value counts as a tie: TieH rises by one and the holder
                            ' fields move to this game, so the latest of the tied games is kept. A
                            ' strictly higher value resets TieH to 0. Example: high 30, TieH 0;
                            ' another 30 gives TieH 1; a 31 then gives TieH 0. A zero j also
                            ' passes whenever the stored high is 0 or less.
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F1T
                                .OppH = F2T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            ' Lows mirror highs but skip zero and negative values, so screened-out
                            ' rates and categories with nothing recorded never set a low.
                            If (j <= .RecordL) And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .FIDL = F1T
                                .OppL = F2T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With


                        ' The same value seen from the defense side: F2T holds the record and F1T
                        ' is the opponent.
                        With glEncFranchises(F2T).GameRecDefPO(t + 1)
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F2T
                                .OppH = F1T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            If j <= .RecordL And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .FIDL = F2T
                                .OppL = F1T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With

                        ' M2003
                        With glEncFranchises(0).GameRecOffPO(t + 1)
                            ' League book: the same tests against every franchise's games, so
                            ' holder and opponent must be stored here as well as the value.
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F1T
                                .OppH = F2T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            If (j <= .RecordL) And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .FIDL = F1T
                                .OppL = F2T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With


                        With glEncFranchises(0).GameRecDefPO(t + 1)
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F2T
                                .OppH = F1T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            If j <= .RecordL And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .OppL = F1T
                                .FIDL = F2T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With
                    ElseIf bChamp Then

                        ' Championship books follow exactly the tie and low rules of the playoff
                        ' branch.
                        With glEncFranchises(F1T).GameRecOffChamp(t + 1)
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F1T
                                .OppH = F2T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            If j <= .RecordL And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .FIDL = F1T
                                .OppL = F2T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With


                        With glEncFranchises(F2T).GameRecDefChamp(t + 1)
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F2T
                                .OppH = F1T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            If j <= .RecordL And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .OppL = F1T
                                .FIDL = F2T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With

                        ' M2003
                        With glEncFranchises(0).GameRecOffChamp(t + 1)
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F1T
                                .OppH = F2T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            If (j <= .RecordL) And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .FIDL = F1T
                                .OppL = F2T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With


                        With glEncFranchises(0).GameRecDefChamp(t + 1)
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .OppH = F1T
                                .FIDH = F2T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            If j <= .RecordL And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .OppL = F1T
                                .FIDL = F2T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With
                    Else

                        ' Regular-season books follow the same rules again.
                        With glEncFranchises(F1T).GameRecOff(t + 1)
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F1T
                                .OppH = F2T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            If j <= .RecordL And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .OppL = F2T
                                .FIDL = F1T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With


                        With glEncFranchises(F2T).GameRecDef(t + 1)
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F2T
                                .OppH = F1T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            If j <= .RecordL And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .FIDL = F2T
                                .OppL = F1T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With

                        ' M2003
                        With glEncFranchises(0).GameRecOff(t + 1)
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F1T
                                .YearH = mYear
                                .OppH = F2T
                                .GameH = iSched
                            End If
                            If (j <= .RecordL) And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .FIDL = F1T
                                .OppL = F2T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With


                        With glEncFranchises(0).GameRecDef(t + 1)
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F2T
                                .OppH = F1T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            If j <= .RecordL And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .FIDL = F2T
                                .OppL = F1T
                                .YearL = mYear
                                .GameL = iSched

                            End If
                        End With
                    End If

                Next
            Next
        End If

        ' Runs even when fLoad_GA failed, because ArchiveEncGameInd returns on its own when
        ' glGA(0) is not game iSched.
        Call ArchiveEncGameInd(iSched, F1, F2, T1, T2, mYear, bPlayoff, bChamp)

    End Sub

    ''' <summary>
    ''' Archives each player's line of the loaded box score: a game log entry, the 45 individual
    ''' game records of his franchise and of the league (franchise 0), and the individual game
    ''' highlights. Nothing is done when the box score in glGA(0) is not this game's.
    ''' </summary>
    Public Sub ArchiveEncGameInd(ByVal iSched As Integer, ByVal F1 As Integer, ByVal F2 As Integer, ByVal T1 As Integer, ByVal T2 As Integer, ByVal mYear As Integer, ByVal bPlayoff As Boolean, ByVal bChamp As Boolean)
        ' Any guard failing ends the whole individual archive. The guards are: no box score, one
        ' for another schedule id, fewer than three stat rows (rows 0 and 1 are skipped below), or
        ' a side-0 team name that differs from T1's.
        If glGA.Count = 0 Then Exit Sub
        If glGA(0).id <> iSched Or glGA(0).GAStats.Count < 3 Then Exit Sub
        ' Names are compared after Trim, so padding alone cannot block a match. Only side 0 is
        ' checked against T1; T2 is not compared.
        If Trim(glTeamDB(glGA(0).TeamID(0)).Name) <> Trim(glEncTeams(T1).Name) Then Exit Sub

        ' The league entry and both franchises go through SizeEncIndRecords before their
        ' individual books are indexed with lRec(w) below.
        For Each f As Integer In {0, F1, F2}
            SizeEncIndRecords(glEncFranchises(f))
        Next
        ' bChamp is assigned last, so it overrides bPlayoff. This is the opposite precedence to
        ' the team books, where bPlayoff is tested first.
        Dim lHigh = glEncIndHigh
        If bPlayoff Then lHigh = glEncIndHighPO
        If bChamp Then lHigh = glEncIndHighChamp

        ' Rows from index 2 on are player lines, with column 0 read as the UID and column 1 as the
        ' side. A row is skipped when its UID is outside 1 to glUIDDB.Count - 1 or its side is not
        ' 0 or 1.
        For i As Integer = 2 To glGA(0).GAStats.Count - 1
            Dim iUID As Integer = CInt(glGA(0).GAStats(i).Data(0))
            Dim iSide As Integer = CInt(glGA(0).GAStats(i).Data(1))
            If iUID < 1 Or iUID > glUIDDB.Count - 1 Or iSide < 0 Or iSide > 1 Then Continue For
            Dim P As Integer = fGetEncPlayerByUID(iUID)
            ' Side 0 belongs to T1 and F1 and side 1 to T2 and F2; the other pair becomes the
            ' opponent for logs, records and highlights.
            Dim T As Integer = If(iSide = 0, T1, T2), TOpp As Integer = If(iSide = 0, T2, T1)
            Dim F As Integer = If(iSide = 0, F1, F2), FOpp As Integer = If(iSide = 0, F2, F1)

            ' The game line with its rates worked out the way season totals are.
            Dim d As New c_Stats1_COL(150)
            ' Only columns 0 to 90 are copied, or fewer when the row is shorter. Columns above 90
            ' that are read later (91, 92, 95 and so on) therefore depend on the AddStats call.
            For k As Integer = 0 To Math.Min(90, UBound(glGA(0).GAStats(i).Data))
                d.Data(k) = glGA(0).GAStats(i).Data(k)
            Next
            AddStats(d, d, True)
            Dim D1() As Single = d.Data

            Dim gl As New c_EncGameLog
            gl.gID = iSched
            gl.Year = mYear
            gl.Team = T
            gl.StatS = fEncGameLogStats(D1)
            ' Playoff and championship games both go to GameLogPO. A championship game is also
            ' added to GameLogChamp, so it appears in both logs.
            If bPlayoff Or bChamp Then glEncPlayers(P).GameLogPO.Add(gl) Else glEncPlayers(P).GameLog.Add(gl)
            If bChamp Then glEncPlayers(P).GameLogChamp.Add(gl)

            ' Records 1 to 45 in the order the record screens list them. Rates need a few
            ' attempts behind them.
            Dim v(45) As Single
            ' Entry w - 1 names the D1 column for record w, and Val drops the leading zeros. So w
            ' = 1 reads D1(91) and w = 2 reads D1(2); v(0) is never used.
            Dim sR() As String = Split("091*002*003*092*006*004*095*096*007*008*010*011*099*013*012*078*079*102*081*080*111*112*036*037*050*020*024*033*030*035*068*069*108*107*071*059*060*109*061*062*063*064*110*065*066", "*")
            For w As Integer = 1 To 45
                v(w) = D1(Val(sR(w - 1)))
            Next
            ' In a single-line If, every colon-separated statement after Then is conditional. With
            ' D1(2) at 9, v(1), v(4) and v(7) all become 0.
            If D1(2) < 10 Then v(1) = 0 : v(4) = 0 : v(7) = 0
            If D1(3) < 5 Then v(8) = 0
            If D1(10) < 10 Then v(13) = 0
            If D1(78) < 3 Then v(18) = 0
            If D1(68) < 3 Then v(33) = 0 : v(34) = 0
            If D1(59) < 3 Then v(38) = 0
            If D1(63) < 3 Then v(43) = 0
            ' Records go only to the league entry and the player's own franchise F; the opponent
            ' franchise's individual books are untouched.
            For Each iFr As Integer In {0, F}
                With glEncFranchises(iFr)
                    Dim lRec = .GameRecInd
                    If bPlayoff Then lRec = .GameRecIndPO
                    If bChamp Then lRec = .GameRecIndChamp
                    For w As Integer = 1 To 45
                        With lRec(w)
                            ' Same rule as the team books: a tie moves the record to the latest
                            ' game and counts the earlier ones in Tie.
                            If v(w) > 0 And v(w) >= .RecordH Then
                                If v(w) > .RecordH Then .Tie = 0 Else .Tie += 1
                                .RecordH = v(w)
                                .PID = P
                                .YearH = mYear
                                .GameH = iSched
                                .FIDH = F
                                .TIDH = T
                                .OppH = FOpp
                            End If
                        End With
                    Next
                End With
            Next

            ' A championship game is ranked in the championship highlights and, through the next
            ' line, again in the playoff highlights.
            AddEncIndHighlights(lHigh, D1, P, T, TOpp, mYear, iSched)
            If bChamp Then AddEncIndHighlights(glEncIndHighPO, D1, P, T, TOpp, mYear, iSched)
        Next
    End Sub

    ''' <summary>
    ''' The game log text: sections "PA", "RU", "RE", "KI", "PU", "KR", "PR", "DF" and "SC", each
    ''' followed by the values the player screens show, all joined with "*". Passing, when there
    ''' is any, comes first.
    ''' </summary>
    Private Function fEncGameLogStats(ByVal D() As Single) As String
        Dim s As New List(Of String)
        ' Each section reads NAME:gate columns:value entries. An entry starting with = prints the
        ' column with one decimal, and one starting with - prints it times 100 with one decimal. A
        ' bare number prints the column in Format's default form. Each kept section adds its name
        ' plus a fixed count of values: PA 8, RU 4, RE 4, KI 4, PU 4, KR 4, PR 4, DF 2, SC 11.
        Dim sSec() As String = Split("PA:2:2,3,-92,4,=95,6,7,=91|RU:10:10,11,=99,13|RE:78:78,79,=102,81|KI:36,48:37,36,49,48|PU:68:68,69,=107,71|KR:59:59,60,=109,61|PR:63:63,64,=110,65|DF:20,24:20,24|SC:111,112:13,81,61,65,22,0,111,26,49,37,112", "|")
        For Each sS As String In sSec
            Dim a() As String = Split(sS, ":")
            Dim fGate As Single = 0
            For Each sG As String In Split(a(1), ",")
                ' The gate is the sum of its columns. Example: the KI gate adds D(36) and D(48),
                ' so a player with both at 0 gets no KI section.
                fGate += D(Val(sG))
            Next
            ' A gate sum of 0 or less drops the section together with its name. Example: DF with
            ' D(20) = 3 and D(24) = 0 still passes and writes DF*3*0.
            If fGate <= 0 Then Continue For
            s.Add(a(0))
            For Each sV As String In Split(a(2), ",")
                Select Case Left(sV, 1)
                    Case "=" : s.Add(Format(D(Val(Mid(sV, 2))), "0.0"))
                    Case "-" : s.Add(Format(D(Val(Mid(sV, 2))) * 100, "0.0"))
                    Case Else
                        ' 0 is the other touchdowns: all touchdowns less the five kinds before it.
                        If Val(sV) = 0 Then
                            ' Example: D(111) = 4 with D(13) = 1, D(81) = 1 and 0 in D(61), D(65)
                            ' and D(22) writes 2.
                            s.Add(Format(D(111) - D(13) - D(81) - D(61) - D(65) - D(22)))
                        Else
                            s.Add(Format(D(Val(sV))))
                        End If
                End Select
            Next
        Next
        ' When no section passes its gate, the list is empty and the result is an empty string.
        Return Join(s.ToArray, "*")
    End Function

    ''' <summary>
    ''' Individual highlights 1 to 48 (titles in glEncIndTitleMain): 1-10 passing, 11-14 rushing,
    ''' 15-18 receiving, 19-26 kicking, 27-31 punting, 32-35 kickoff returns, 36-39 punt returns,
    ''' 40-43 all returns, 44-46 defense, 47-48 scoring. SortNo is the Stats column ranked, and a
    ''' line is kept when that column passes the loosest of the highlight's three minimums.
    ''' </summary>
    Private Sub AddEncIndHighlights(ByVal lHigh As IList(Of c_EncGameRec), ByVal D() As Single, ByVal P As Integer, ByVal T As Integer, ByVal TOpp As Integer, ByVal mYear As Integer, ByVal iSched As Integer)
        ' Digit id of this string picks the st slot that ranks highlight id. Id 1 reads 2, so it
        ' ranks on st(2) = D(2); id 11 reads 1 and ranks on st(1) = D(10).
        Dim sIndex As String = "213457829612341234213246561234512341234123412384"
        For id As Integer = 1 To 48
            ' st is rebuilt from D for every id, with slot 0 unused. Slots the id's group does not
            ' set stay 0 but are still copied into rec.Stats.
            Dim st(10) As Single
            Select Case id
                Case 1 To 10
                    st(1) = D(3) : st(2) = D(2) : st(3) = D(92) * 100 : st(4) = D(4) : st(5) = D(95)
                    st(6) = D(91) : st(7) = D(6) : st(8) = D(7) : st(9) = D(8)
                Case 11 To 14
                    st(1) = D(10) : st(2) = D(11) : st(3) = D(99) : st(4) = D(13) : st(5) = D(12)
                Case 15 To 18
                    st(1) = D(78) : st(2) = D(79) : st(3) = D(102) : st(4) = D(81) : st(5) = D(80)
                Case 19 To 26
                    st(1) = D(37) : st(2) = D(36) : st(3) = D(50) : st(4) = D(47) : st(5) = D(49) : st(6) = D(48)
                Case 27 To 31
                    st(1) = D(68) : st(2) = D(69) : st(3) = D(107) : st(4) = D(108) : st(5) = D(75)
                Case 32 To 35
                    st(1) = D(59) : st(2) = D(60) : st(3) = D(109) : st(4) = D(61) : st(5) = D(62)
                Case 36 To 39
                    st(1) = D(63) : st(2) = D(64) : st(3) = D(110) : st(4) = D(65) : st(5) = D(66)
                Case 40 To 43
                    ' Combined returns add the two return groups' columns and take the larger of
                    ' D(62) and D(66). st(3) is set to st(2) / st(1) only when st(1) > 0,
                    ' otherwise it stays 0.
                    st(1) = D(59) + D(63) : st(2) = D(60) + D(64) : st(4) = D(61) + D(65) : st(5) = Math.Max(D(62), D(66))
                    If st(1) > 0 Then st(3) = st(2) / st(1)
                Case 44 To 46
                    st(1) = D(24) : st(2) = D(20) : st(3) = D(22)
                Case 47 To 48
                    st(1) = D(13) : st(2) = D(81) : st(3) = D(111) - D(13) - D(81) : st(4) = D(111)
                    st(5) = D(49) : st(6) = D(37) : st(7) = D(26) : st(8) = D(112)
            End Select
            Dim iSort As Integer = CInt(Val(Mid(sIndex, id, 1)))
            Dim v As Single = st(iSort)
            ' Rates need attempts behind them; 8 is attempts without an interception, 22 and 26
            ' perfect kicking.
            Select Case id
                ' Example: id 13 with st(1) = 5 passes the 3-attempt test but fails the id = 13
                ' test, so v = 0. Ids 17, 34, 38 and 42 need only 3.
                Case 3, 5, 10 : If st(2) < 15 Then v = 0
                Case 8 : If st(8) > 0 Then v = 0
                Case 13, 17, 34, 38, 42 : If st(1) < 3 Or (id = 13 And st(1) < 10) Then v = 0
                ' For id 22, v survives only when st(1) is at least st(2); id 26 applies the same
                ' test to st(5) and st(6).
                Case 22 : If st(1) < st(2) Then v = 0
                Case 26 : If st(5) < st(6) Then v = 0
                Case 29, 30 : If st(1) < 3 Then v = 0
            End Select
            ' Example: minimums 100, 250 and 300 give fMin 100, so a v of 120 is kept. v must also
            ' be above 0, which keeps screened values out even when every minimum is 0 or less.
            Dim fMin As Single = Math.Min(glEncIndMin(id, 0), Math.Min(glEncIndMin(id, 1), glEncIndMin(id, 2)))
            If v > 0 And v >= fMin Then
                ' Every qualifying id adds a new entry to lHigh without trimming or sorting it, so
                ' one player's game can land in several highlights.
                Dim rec As New c_EncGameRec
                rec.Year = mYear
                rec.Game = iSched
                rec.Player = P
                rec.Team = T
                ' Team and ForT both receive the player's team; the opponent goes only to
                ' AgainstT.
                rec.ForT = T
                rec.AgainstT = TOpp
                rec.id = id
                rec.SortNo = iSort
                For k As Integer = 1 To 10
                    rec.Stats(k) = st(k)
                Next
                lHigh.Add(rec)
            End If
        Next
    End Sub

End Module
