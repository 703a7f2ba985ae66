''' <summary>
''' Decides whether a player may be injured in a given game without leaving his team short of
''' healthy players in a role he fills. fOKToInjure records the target's roles and counts healthy
''' teammates in each role, using only players on the roster for the game's week. It then applies a
''' minimum for each role, and some of these depend on the team's Y50 flag. For defensive groups on
''' a team with Draft set, it calls fCoveredDraft, which weighs the group's defenders by games minus
''' InjRat across the season. When that check returns False, the shortage rule for the group is not
''' applied.
''' </summary>
Module Game_InjureFuture
    ''' <summary>
    ''' Each team defender in the group adds iGames - InjRat to the covered games. The group counts
    ''' as covered when the total reaches iRequired * iGames. For example, with 16 games and iW 2
    ''' the target is 32, and players with InjRat 2 and 4 give 14 + 12 = 26, so the result is False.
    ''' </summary>
    Public Function fCoveredDraft(ByVal iW As Integer, ByVal iT As Integer) As Boolean

        ' Sum of games each matching defender is expected to be available, measured in
        ' player-games.
        Dim iCovered As Integer
        Dim iRequired As Integer
        Dim iGames As Integer

        ' Counts every scheduled game where the team is either side.
        For C = 1 To glScheduleDB.Count - 1
            ' Entries are read from index 1 upward, so index 0 of the schedule is never counted.
            With glScheduleDB(C)
                If .t(0) = iT Then
                    iGames += 1
                End If
                If .t(1) = iT Then
                    iGames += 1
                End If
            End With
        Next

        ' The season is treated as at least 14 games long.
        If iGames < 14 Then iGames = 14


        ' Group membership by iW: 1 is OffPos 7 or 8, 2 is OffPos 9 to 12, 3 is OffPos 12 to 14, 5
        ' is any OffPos above 0, 6 is DefPos 18 to 20, and 7 is DefPos 21 to 27. OffPos 12 counts
        ' toward both groups 2 and 3.
        For C = 1 To glDefDB.Count - 1
            With glDefDB(C)
                If .Team = iT Then
                    ' An iW of 4, or a team with no defenders, leaves iRequired at 0, so the
                    ' result is always True.
                    If iW = 1 Then
                        If .Def.OffPos = 8 Then
                            iCovered += (iGames - .InjRat)
                        End If
                        If .Def.OffPos = 7 Then
                            iCovered += (iGames - .InjRat)
                        End If
                        iRequired = 1
                    ElseIf iW = 2 Then
                        If .Def.OffPos > 8 And .Def.OffPos < 12 Then
                            iCovered += (iGames - .InjRat)
                        End If
                        If .Def.OffPos = 12 Then iCovered += (iGames - .InjRat)
                        iRequired = 2
                    ElseIf iW = 3 Then
                        If .Def.OffPos > 12 And .Def.OffPos < 15 Then
                            iCovered += (iGames - .InjRat)
                        End If
                        If .Def.OffPos = 12 Then iCovered += (iGames - .InjRat)
                        iRequired = 3
                    ElseIf iW = 5 Then
                        If .Def.OffPos > 0 Then
                            iCovered += (iGames - .InjRat)
                        End If
                        ' Group 5 needs seven full seasons of coverage, so with 16 games the
                        ' target is 112.
                        iRequired = 7
                    ElseIf iW = 6 Then
                        If .Def.DefPos > 17 And .Def.DefPos < 21 Then
                            iCovered += (iGames - .InjRat)
                        End If
                        iRequired = 5
                    ElseIf iW = 7 Then
                        If .Def.DefPos > 20 And .Def.DefPos < 28 Then
                            iCovered += (iGames - .InjRat)
                        End If
                        iRequired = 5
                    End If

                End If
            End With
        Next

        ' Example for iW 6 with 14 games: five defenders with InjRat 0 give 70, which equals 5 *
        ' 14, so the result is True. One InjRat of 1 drops the total to 69, and the result is
        ' False.
        Return (iCovered >= (iRequired * iGames))

    End Function

    ''' <summary>
    ''' Returns False when injuring sUID would leave sTeam short in a role he fills. ilPic marks the
    ''' roles he fills, and ilCount holds the healthy teammates in each role. Only players on the
    ''' roster in week iAvailGame are counted.
    ''' </summary>
    Public Function fOKToInjure(ByVal sUID As Integer, ByVal sTeam As Integer, ByVal sGame As Integer) As Boolean
        ' Roster week: a player counts only if GIn is at or before it and GOut is at or after it.
        Dim iAvailGame As Integer
        Dim iInOut As Boolean
        ' Role slots: 1 quarterback, 2 backs, 3 Rec.Pos 6, 4 Rec.Pos 5, 5 any kicking attempt, 21
        ' field goals, 22 extra points, 6 punting, 7 kick returns, 8 punt returns. Slots 9 to 11
        ' hold defenders by OffPos band, 15 any OffPos, 12 to 14 defenders by DefPos band, and 16
        ' any DefPos.
        Dim ilCount(25) As Integer
        Dim ilPic(25) As Boolean
        ' Roster size per defensive slot, counted regardless of injury; some rules apply only when
        ' this size is above a floor.
        Dim iOK(25) As Integer

        Dim llPKP As Integer

        ' Starts True, and each rule below can only lower it, so a player in no checked role may
        ' always be injured.
        fOKToInjure = True

        If glUIDDB(sUID).sName = "Gifford" Then sUID = sUID

        ' sGame also indexes each player's Injured array, which the health checks read.
        iAvailGame = Game_PreGameInj.fFindWeek(sTeam, sGame)

        For C = 1 To glPlayersDB.Count - 1
            With glPlayersDB(C)
                If .Team = sTeam Then
                    iInOut = False
                    ' A GOut of 0 means the player has not left the team.
                    If .GIn <= iAvailGame Then
                        If .GOut >= iAvailGame Or .GOut = 0 Then
                            iInOut = True
                        End If
                    End If

                    If iInOut = True Then
                        ' A quarterback target always gets False, and the remaining checks are
                        ' skipped.
                        If .QB.IsQB = True Then
                            If .UID = sUID Then
                                ilPic(1) = True
                                fOKToInjure = False
                                Exit Function
                            ElseIf Not (.Injured(sGame) > 0) Then
                                ilCount(1) += 1
                            End If
                        End If
                        ' Backs count only if they are not quarterbacks and have RB.RPG > 0. llPKP
                        ' counts the ones whose position is not 1.
                        If .RB.Pos > 0 Then
                            If .UID = sUID Then
                                ilPic(2) = True
                            End If
                            If Not (.QB.IsQB = True) Then
                                If Not (.UID = sUID) Then
                                    ' Elsewhere, healthy means an Injured value of exactly 0 or
                                    ' -1; any other value counts as out for this game.
                                    If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then
                                        If .RB.RPG > 0 Then
                                            ilCount(2) += 1
                                            If .RB.Pos <> 1 Then
                                                llPKP += 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If .Rec.Pos = 6 Then
                            If .UID = sUID Then
                                ilPic(3) = True
                            Else
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(3) += 1
                            End If
                        End If

                        If .Rec.Pos = 5 Then
                            If .UID = sUID Then
                                ilPic(4) = True
                            Else
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(4) += 1
                            End If
                        End If
                        ' A player with any FG, XP or KO attempt fills slot 5, so a field-goal
                        ' kicker also fills slot 21.
                        If .K.FG_Att + .K.XP_Att + .K.KO_Att > 0 Then
                            If .UID = sUID Then
                                ilPic(5) = True
                            Else
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(5) += 1
                            End If

                        End If
                        If .K.FG_Att > 0 Then
                            If .UID = sUID Then
                                ilPic(21) = True
                            Else
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(21) += 1
                            End If
                        End If

                        If .K.XP_Att > 0 Then
                            If .UID = sUID Then
                                ilPic(22) = True
                            Else
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(22) += 1
                            End If
                        End If

                        If .P.P_Att > 0 Then
                            If .UID = sUID Then
                                ilPic(6) = True
                            Else
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(6) += 1
                            End If

                        End If
                        If .KR.KR_Att > 0 Then
                            If .UID = sUID Then
                                ilPic(7) = True
                            Else
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(7) += 1
                            End If

                        End If

                        If .PR.PR_Att > 0 Then
                            If .UID = sUID Then
                                ilPic(8) = True
                            Else
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(8) += 1
                            End If

                        End If


                    End If
                End If
            End With
        Next


        'Defence
        For C = 1 To glDefDB.Count - 1
            With glDefDB(C)
                If .Team = sTeam Then
                    iInOut = False
                    If .GIn <= iAvailGame Then
                        If .GOut >= iAvailGame Or .GOut = 0 Then
                            iInOut = True
                        End If
                    End If

                    If iInOut = True Then
                        ' The target's roles are recorded first. The counts below then run for
                        ' every roster defender, including him.
                        If .UID = sUID Then
                            Select Case .Def.OffPos
                                Case 8
                                    ilPic(9) = True
                                Case 9 To 11
                                    ilPic(10) = True
                                ' Is > 11 places OffPos 12 and above in slot 11.
                                Case Is > 11
                                    ilPic(11) = True
                            End Select
                            If .Def.OffPos > 0 Then ilPic(15) = True

                            Select Case .Def.DefPos
                                Case 15, 16, 17
                                    ilPic(12) = True
                                Case 18, 19, 20
                                    ilPic(13) = True
                                Case 21 To 27
                                    ilPic(14) = True
                            End Select
                            If .Def.DefPos > 0 Then ilPic(16) = True
                        End If
                        ' Only the OffPos 8 count leaves out the target himself. The other
                        ' defensive counts include him when he is healthy, and iOK counts the
                        ' whole roster whatever its injuries.
                        Select Case .Def.OffPos
                            Case 8
                                If Not (.UID = sUID) Then
                                    If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(9) += 1
                                End If
                            Case 9 To 11
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(10) += 1
                                iOK(10) += 1
                            Case Is > 11
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(11) += 1
                                iOK(11) += 1
                        End Select
                        If .Def.OffPos > 0 Then
                            If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(15) += 1
                            iOK(15) += 1

                        End If

                        Select Case .Def.DefPos
                            Case 15, 16, 17
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(12) += 1
                                iOK(12) += 1
                            Case 18, 19, 20
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(13) += 1
                                iOK(13) += 1
                            Case 21 To 27
                                If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(14) += 1
                                iOK(14) += 1
                        End Select
                        If .Def.DefPos > 0 Then
                            If .Injured(sGame) = 0 Or .Injured(sGame) = -1 Then ilCount(16) += 1
                            iOK(16) += 1
                        End If
                    End If
                End If
            End With
        Next

        If ilCount(1) < 1 And ilPic(1) = True Then
            fOKToInjure = False

        ElseIf glTeamDB(sTeam).Y50 Then
            ' On a Y50 team at least three other healthy backs must remain. Otherwise at least two
            ' must remain, and at least one of them must have RB.Pos other than 1. Example: two
            ' healthy Pos 1 backs leave llPKP at 0, so a back on a non-Y50 team cannot be injured.
            If ilCount(2) < 3 And ilPic(2) = True Then
                fOKToInjure = False
                Exit Function
            End If
        Else
            If (ilCount(2) < 2 Or llPKP = 0) And ilPic(2) = True Then
                fOKToInjure = False
                Exit Function
            End If
        End If

        ' For Rec.Pos 6, a Y50 team needs one other healthy player, and other teams need two.
        If glTeamDB(sTeam).Y50 Then
            If ilCount(3) = 0 And ilPic(3) = True Then
                fOKToInjure = False
                Exit Function
            End If
        Else
            If ilCount(3) < 2 And ilPic(3) = True Then
                fOKToInjure = False
                Exit Function
            End If
        End If

        ' Only the first rule that matches is applied.
        If ilCount(4) < 2 And ilPic(4) = True And glTeamDB(sTeam).Y50 = True Then
            fOKToInjure = False

        ElseIf ilCount(21) = 0 And ilPic(21) = True Then
            fOKToInjure = False

        ElseIf ilCount(22) = 0 And ilPic(22) = True Then
            fOKToInjure = False

        ElseIf ilCount(6) = 0 And ilPic(6) = True Then
            fOKToInjure = False
        ElseIf ilCount(7) = 0 And ilPic(7) = True Then
            fOKToInjure = False
        ElseIf ilCount(8) = 0 And ilPic(8) = True Then
            fOKToInjure = False

        ElseIf ilCount(9) = 0 And ilPic(9) = True And Not (glTeamDB(sTeam).Draft = True And Not fCoveredDraft(1, sTeam)) Then
            fOKToInjure = False
        ElseIf ilCount(10) < 2 And ilPic(10) = True And iOK(10) > 0 And Not (glTeamDB(sTeam).Draft = True And Not fCoveredDraft(2, sTeam)) Then
            fOKToInjure = False
        ElseIf ilCount(11) < 2 And ilPic(11) = True And iOK(11) > 0 And Not (glTeamDB(sTeam).Draft = True And Not fCoveredDraft(3, sTeam)) Then
            fOKToInjure = False
        ElseIf ilCount(15) < 8 And ilPic(15) = True And Not (glTeamDB(sTeam).Draft = True And Not fCoveredDraft(5, sTeam)) Then
            fOKToInjure = False
        ElseIf ilCount(12) < 6 And ilPic(12) = True And iOK(12) > 4 And Not (glTeamDB(sTeam).Draft = True And Not fCoveredDraft(4, sTeam)) Then
            fOKToInjure = False
        ElseIf ilCount(13) < 6 And ilPic(13) = True And iOK(13) > 4 And Not (glTeamDB(sTeam).Draft = True And Not fCoveredDraft(6, sTeam)) Then
            fOKToInjure = False
        ElseIf ilCount(14) < 6 And ilPic(14) = True And iOK(14) > 4 And Not (glTeamDB(sTeam).Draft = True And Not fCoveredDraft(7, sTeam)) Then
            fOKToInjure = False
        ElseIf ilCount(16) < 15 And ilPic(16) = True And Not (glTeamDB(sTeam).Draft = True And Not fCoveredDraft(7, sTeam)) Then
            fOKToInjure = False

        End If


    End Function
End Module
