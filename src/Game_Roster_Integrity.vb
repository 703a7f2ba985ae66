''' <summary>
''' Checks whether teams have enough players in each role to play a game. A player counts toward a
''' role when the matching stat block shows use: attempts, a position value or the QB flag.
''' fRosterCheck counts both sides of the current game in glGame(glGlobal.RTSGame) and returns a
''' code naming which side fails. fTradeRosterCheck counts one team's healthy players across
''' glPlayersDB and glDefDB for its upcoming game and returns pass or fail. Both use slots 1 to 10
''' of their count arrays for the same roles, start a flag at True and clear it on any shortfall.
''' </summary>
Module Game_Roster_Integrity
    ''' <summary>
    ''' Returns 0 when both sides pass, 1 when only side 0 fails, 2 when only side 1 fails and 3
    ''' when both fail, since each failing side k adds 1 + k.
    ''' </summary>
    Public Function fRosterCheck() As Integer
        Dim cView As c_Game
        Dim iPos(11) As Integer
        Dim iIR(4) As Integer
        Dim lRosterUpdate As Integer = 0
        Dim bRosterIssue As Boolean

        cView = glGame(glGlobal.RTSGame)

        For k = 0 To 1
            ' Declared inside the k loop, so each side's tallies start at zero.
            Dim iCount(11) As Integer

            ' Index 0 of each side's player list is skipped, and one player can count toward
            ' several slots at once.
            For t = 1 To cView.Players(k).Players.Count - 1
                With cView.Players(k).Players(t)
                    If .QB.IsQB Then
                        iPos(1) += 1 : iCount(1) += 1
                    End If

                    If .RB.Pos > 0 And .RB.RPG > 0 Then
                        iPos(2) += 1 : iCount(2) += 1
                    End If

                    If .Rec.Pos > 0 Then
                        iPos(3) += 1 : iCount(3) += 1
                    End If

                    ' The field goal slot accepts either an attempt or a nonzero R30, and slot 5
                    ' below either an XP_Att or a nonzero XP, so a kicker is found even when only
                    ' one of the two fields is filled.
                    If .K.FG_Att > 0 Or .K.R30 > 0 Then
                        iPos(4) += 1 : iCount(4) += 1
                    End If

                    If .K.XP_Att > 0 Or .K.XP > 0 Then
                        iPos(5) += 1 : iCount(5) += 1
                    End If

                    If .P.P_Att > 0 Then
                        iPos(6) += 1 : iCount(6) += 1
                    End If

                    If .KR.KR_Att > 0 Then
                        iPos(7) += 1 : iCount(7) += 1
                    End If

                    If .PR.PR_Att > 0 Then
                        iPos(8) += 1 : iCount(8) += 1
                    End If

                    If .Def.OffPos > 0 Then
                        iPos(9) += 1 : iCount(9) += 1
                    End If
                    If .Def.DefPos > 0 Then
                        iPos(10) += 1 : iCount(10) += 1
                    End If

                End With
            Next

            ' bRosterIssue starts True and any failed minimum clears it, so True after these
            ' checks means the side passed.
            bRosterIssue = True

            'must have a QB
            If iCount(1) = 0 Then bRosterIssue = False
            'must have two RB's
            If iCount(2) < 2 Then bRosterIssue = False
            'must have three WR/Te
            If glUserOpt.College And glTeamDB(cView.Teams(k).ID).Year = 2019 Then
                ' In college mode the receiver minimum drops to two for a team whose glTeamDB Year
                ' equals the value tested above; every other team needs three.
                If iCount(3) < 2 Then bRosterIssue = False
            Else
                If iCount(3) < 3 Then bRosterIssue = False
            End If

            'must have a K
            If iCount(4) = 0 Then bRosterIssue = False
            If iCount(5) = 0 Then bRosterIssue = False
            'must have a P
            If iCount(6) = 0 Then bRosterIssue = False
            'must have a KR
            If iCount(7) = 0 Then bRosterIssue = False
            If iCount(8) = 0 Then bRosterIssue = False

            'must have a DE and DT
            If iCount(9) = 0 Then bRosterIssue = False
            'must have a LB
            If iCount(10) = 0 Then bRosterIssue = False

            ' Example: side 0 passes and side 1 lacks a punter, so only 1 + 1 = 2 is added and the
            ' function returns 2.
            If Not bRosterIssue Then lRosterUpdate += (1 + k)

        Next

        cView = Nothing
        Return lRosterUpdate
    End Function

    ''' <summary>
    ''' Returns True only when team iT, counting players not injured for its upcoming game, has
    ''' every minimum met. Unlike fRosterCheck, the receiver minimum here has no college exception,
    ''' and the kicker slots look only at attempts.
    ''' </summary>
    Public Function fTradeRosterCheck(ByVal iT As Object) As Boolean
        Dim iPos(11) As Integer
        Dim iIR(4) As Integer
        Dim iWeek As Integer
        Dim bRosterIssue As Boolean
        Dim cView As c_ScheduleDB


        ' iWeek counts iT's schedule entries from index 1 up to and including the first one that
        ' is neither Archived nor InProgress. Example: games at entries 3, 7 and 12, with 3 and 7
        ' archived, stop at entry 12 with iWeek = 3. If every game is played, iWeek ends as the
        ' team's total game count.
        iWeek = 0
        For t = 1 To glScheduleDB.Count - 1
            cView = glScheduleDB(t)
            If cView.t(0) = iT Or cView.t(1) = iT Then
                iWeek += 1
                If Not cView.Archived And Not cView.InProgress Then
                    Exit For
                End If
            End If
            cView = Nothing
        Next t

        For t = 1 To glPlayersDB.Count - 1
            With glPlayersDB(t)
                If .Team = iT Then
                    ' A player counts only when Injured for that week index is zero or below.
                    If .Injured(iWeek) <= 0 Then
                        If .QB.IsQB Then
                            iPos(1) += 1
                        End If
                        If .RB.Pos > 0 And .RB.RPG > 0 Then
                            iPos(2) += 1
                        End If
                        If .Rec.Pos > 0 Then
                            iPos(3) += 1
                        End If
                        If .K.FG_Att > 0 Then
                            iPos(4) += 1
                        End If
                        If .K.XP_Att > 0 Then
                            iPos(5) += 1
                        End If
                        If .P.P_Att > 0 Then
                            iPos(6) += 1
                        End If
                        If .KR.KR_Att > 0 Then
                            iPos(7) += 1
                        End If
                        If .PR.PR_Att > 0 Then
                            iPos(8) += 1
                        End If

                    End If
                End If
            End With
        Next

        ' The two Def slots come from the separate glDefDB list, using the same team and injury
        ' filter.
        For t = 1 To glDefDB.Count - 1
            With glDefDB(t)
                If .Team = iT Then
                    If .Injured(iWeek) <= 0 Then
                        If .Def.OffPos > 0 Then
                            iPos(9) += 1
                        End If
                        If .Def.DefPos > 0 Then
                            iPos(10) += 1
                        End If
                    End If
                End If
            End With
        Next

        ' True after these checks means every minimum was met.
        bRosterIssue = True

        'must have a QB
        If iPos(1) = 0 Then bRosterIssue = False
        'must have two RB's
        If iPos(2) < 2 Then bRosterIssue = False
        'must have three WR/Te
        If iPos(3) < 3 Then bRosterIssue = False

        'must have a K
        If iPos(4) = 0 Then bRosterIssue = False
        If iPos(5) = 0 Then bRosterIssue = False

        'must have a P
        If iPos(6) = 0 Then bRosterIssue = False

        'must have a KR
        If iPos(7) = 0 Then bRosterIssue = False
        If iPos(8) = 0 Then bRosterIssue = False

        'must have a DE and DT
        If iPos(9) = 0 Then bRosterIssue = False

        'must have a LB
        If iPos(10) = 0 Then bRosterIssue = False

        Return bRosterIssue
    End Function
End Module
