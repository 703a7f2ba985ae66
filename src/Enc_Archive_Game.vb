Module Enc_Archive_Game


    ''' <summary>
    ''' Archives one game's team totals into the record books of F1, F2 and the league-wide book at
    ''' franchise index 0. Each side is entered on its own offense list and on the opponent's
    ''' defense list. A game flagged both playoff and championship goes only to the playoff lists,
    ''' because bPlayoff is tested first.
    ''' </summary>
    Public Sub ArchiveEncGame(ByVal iSched As Integer, ByVal F1 As Integer, ByVal F2 As Integer, ByVal T1 As Integer, ByVal T2 As Integer, ByVal mYear As Integer, ByVal bPlayoff As Boolean, ByVal bChamp As Boolean)
        Dim s() As String
        Dim t As Integer
        Dim z As Integer
        Dim F1T As Integer
        Dim F2T As Integer

        ' --- ARCHIVE PROGGY ---
        If bPlayoff Or bChamp Then
            glGlobal.Year = glEncYear(mYear).Name & " Playoffs"
            ' Playoff and championship games both show the "Playoffs" label, and their progress
            ' total is fixed at 31.
            glGlobal.V9Msg.Text = "Archiving - " & glGlobal.Year & " Game " & Format(iSched, "") & "/31"
            glGlobal.V9Msg.Refresh()
        Else
            glGlobal.Year = glEncYear(mYear).Name
            ' Regular-season progress repaints only on games 1, 21, 41 and so on, so the label is
            ' not redrawn for every game.
            If iSched Mod 20 = 1 Then
                glGlobal.V9Msg.Text = "Archiving - " & glGlobal.Year & " Game " & Format(iSched, "") & "/" & Format(glScheduleDB.Count - 1, "")
                glGlobal.V9Msg.Refresh()
            End If
        End If

        glGlobal.RTSGame = 0
        ' If the game cannot be loaded, no record book is touched, but the individual archive call
        ' at the end still runs.
        If fLoad_GA(iSched, True, 0) Then

            ' Books are created on first use with 51 slots (0 to 50). Only GameRecOff is checked,
            ' so the six lists must always be filled together. Slot 0 is never written, because
            ' stats are stored at t + 1.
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

            ' Franchise index 0 is the league-wide book. Its slots are created the same way as a
            ' team's.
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

            ' Pass z = 0 credits the first team's output to F1's offense and F2's defense. Pass z
            ' = 1 swaps the roles and reads the second GATeam column set.
            For z = 0 To 1
                F1T = F1
                F2T = F2

                If z = 1 Then
                    F1T = F2
                    F2T = F1
                End If
                ' Each entry's position gives its record slot (position + 1), so reordering or
                ' inserting entries moves existing records to other slots. The 50 entries fill
                ' slots 1 to 50. One more entry would index past the 51 slots created above.
                ' Values are GATeam columns, except the codes handled in the first Select, which
                ' are computed. Some codes appear twice (35, 36, 32, 39), so the same value is
                ' kept in two slots.
                s = Split("0*19*20*142*21*22*123*34*35*121*39*36*-1*32*40*41*43*44*125*46*45*35*36*32*39*38*115*114*61*62*93*97*150*153*156*50*51*136*137*53*84*85*134*86*87*88*89*133*90*91", "*")
                For t = 0 To UBound(s)
                    Dim i As Single
                    Dim j As Single
                    i = Val(s(t))
                    j = 0.0

                    Select Case i
                        Case -1
                            ' Every computed ratio leaves j at 0 when its denominator is zero, so
                            ' nothing is divided by zero.
                            If glGA(0).GATeam(34, z) > 0 Then j = CType(glGA(0).GATeam(36, z) / glGA(0).GATeam(34, z), Single)
                        Case 0
                            ' Code 0 is column 36 plus column 44 minus column 42. For example, 250
                            ' + 120 - 15 = 355.
                            j = glGA(0).GATeam(36, z) + glGA(0).GATeam(44, z) - glGA(0).GATeam(42, z)
                        ' Code 32 is a computed ratio, so column 32 itself is never read through
                        ' Case Else.
                        Case 32
                            If glGA(0).GATeam(35, z) > 0 Then j = CType(glGA(0).GATeam(36, z) / glGA(0).GATeam(35, z), Single)
                        Case 121
                            If glGA(0).GATeam(34, z) > 0 Then j = CType(glGA(0).GATeam(35, z) / glGA(0).GATeam(34, z), Single)
                        Case 123
                            ' This call has no zero guard of its own. The screen-out below zeroes
                            ' its result when column 34 is under 20.
                            j = CType(fGetQBRate(glGA(0).GATeam(34, z), glGA(0).GATeam(35, z), glGA(0).GATeam(36, z), glGA(0).GATeam(40, z), glGA(0).GATeam(39, z)), Single)
                        Case 125
                            If glGA(0).GATeam(43, z) > 0 Then j = CType(glGA(0).GATeam(44, z) / glGA(0).GATeam(43, z), Single)
                        Case 133
                            If glGA(0).GATeam(88, z) > 0 Then j = CType(glGA(0).GATeam(89, z) / glGA(0).GATeam(88, z), Single)
                        Case 134
                            If glGA(0).GATeam(84, z) > 0 Then j = CType(glGA(0).GATeam(85, z) / glGA(0).GATeam(84, z), Single)
                        Case 136
                            ' Code 136 is (column 51 - column 52) / column 50. For example, (60 -
                            ' 10) / 5 = 10.
                            If glGA(0).GATeam(50, z) > 0 Then j = CType((glGA(0).GATeam(51, z) - glGA(0).GATeam(52, z)) / glGA(0).GATeam(50, z), Single)
                        Case 137
                            If glGA(0).GATeam(50, z) > 0 Then j = CType(glGA(0).GATeam(51, z) / glGA(0).GATeam(50, z), Single)
                        Case Else
                            j = glGA(0).GATeam(CInt((i)), z)
                    End Select

                    ' --- Screen Out ---
                    Select Case i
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


                    If bPlayoff Then
                        With glEncFranchises(F1T).GameRecOffPO(t + 1)
                            ' A strictly higher value resets TieH to 0. An equal value adds one to
                            ' TieH. In both cases the holder fields are overwritten, so a tie
                            ' keeps the latest game, and TieH counts the earlier games that
                            ' matched it.
                            If j >= .RecordH Then
                                If j > .RecordH Then .TieH = 0 Else .TieH += 1
                                .RecordH = j
                                .FIDH = F1T
                                .OppH = F2T
                                .YearH = mYear
                                .GameH = iSched
                            End If
                            ' Zero values are skipped for lows. This also covers stats that were
                            ' screened out or had a zero denominator.
                            If (j <= .RecordL) And j > 0.0 Then
                                If j < .RecordL Then .TieL = 0 Else .TieL += 1
                                .RecordL = j
                                .FIDL = F1T
                                .OppL = F2T
                                .YearL = mYear
                                .GameL = iSched
                            End If
                        End With


                        ' The opponent's defense book records the same value, as the amount
                        ' allowed. Here FID is the defending team and Opp is the team that
                        ' produced the stat.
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

                        ' Championship games keep separate books from the playoff and
                        ' regular-season ones, with the same high, low and tie rules.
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

                        ' Regular-season books follow the same rules. Each value is written to
                        ' four books: the team's offense, the opponent's defense, and the league
                        ' offense and defense at index 0.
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

        ' This runs whether or not the game loaded, so individual archiving does not depend on the
        ' team records being updated.
        Call ArchiveEncGameInd(iSched, F1, F2, T1, T2, mYear, bPlayoff, bChamp)

    End Sub

End Module
