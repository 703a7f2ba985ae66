''' <summary>
''' Sets, for one side of the current game, how many plays each player sits out (Rest_Plays) and
''' which players get the Key and PCT90 flags. All records are reached through
''' glGame(glGlobal.RTSGame), and sWhich picks both the team and its player set. SetRest_Key first
''' works through the players listed in RBNos and then those in RecNos: each healthy player starts
''' at glOptions.Rest_Rested, and that value is halved or set to zero depending on the player's RPG
''' or CPG share of its group. The RecNos pass splits on the team's Y50 flag to decide whether the
''' Pos 6 group or the Pos 5 group is judged first. Later overrides (a small backfield, FBNeeded,
''' BBInGame, FBInGame) can zero values set earlier, so the order of the passes decides the result;
''' the team's RBKey, WRKey and TEKey counters cap flagging along the way and are rebuilt from the
''' Key flags at the end.
''' </summary>
Module Game_Rest
    Sub SetRest_Key(ByVal sWhich As Integer)
        Dim x As Integer
        ' rbc counts healthy Pos 6 receivers with CPG > 0, but only in the Y50 branch. In the
        ' other branch it stays 0, which changes the small-backfield test near the end.
        Dim rbc As Integer = 0
        ' rbcpb and rbcptc are reused for every group: rbcpb is the group's total RPG or CPG and
        ' rbcptc is the part held by its leading one or two members. Comparing the two gives the
        ' share tests below.
        Dim rbcpb As Integer = 0
        Dim rbcptc As Integer = 0
        Dim w As Integer
        Dim mf As Integer
        Dim bbin As Boolean
        Dim rbp As Integer = 0
        Dim fbp As Integer = 0
        Dim fbrec As Integer = 0
        Dim fbr9 As Integer = 0

        ' RBNos entries are visited from index 1 to Count - 1, so index 0 is never examined. Each
        ' entry is an index into Players(sWhich).Players rather than a player record.
        Dim rb As Integer = glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
        For x = 1 To rb
            With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                ' Injured players are left out of the Pos 1 and Pos 2 counts. Those counts (rbp,
                ' fbp) decide the BBInGame and FBInGame overrides at the end.
                If .InjNew_Inj = False Then
                    ' bbin needs both a healthy Pos 1 player and the season's BB option. It
                    ' chooses which of the two back-resting schemes below runs.
                    If .RB.Pos = 1 And glSeasonOpt.BB = True Then bbin = True
                    If .RB.Pos = 1 Then rbp += 1
                    If .RB.Pos = 2 Then fbp += 1
                End If
            End With
        Next

        If bbin Then

            ' First pass when bbin is set: only healthy players with RPG > 0 are considered. Each
            ' gets the baseline rest, and any with RPG of 20 or more is halved and flagged
            ' outright.
            For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                    If .RB.RPG > 0 Then
                        If .InjNew_Inj = False Then
                            fbrec += 1
                            ' fbrec and fbr9 are read only by the small-backfield override near
                            ' the end.
                            If .Rec.Pos > 0 Then fbr9 += 1
                            ' RBKey caps WH = 1 Key flags at two per call. It is reset and
                            ' recounted after all passes, so during this pass it is a running cap
                            ' and not a final total.
                            If .RB.WH = 1 And glGame(glGlobal.RTSGame).Teams(sWhich).RBKey < 2 Then
                                .Key = True
                                glGame(glGlobal.RTSGame).Teams(sWhich).RBKey += 1
                            End If
                            ' Pos 1 players are left out of the totals. rbcptc holds the RPG of
                            ' the first non-Pos-1 player in list order, which need not be the
                            ' highest, and rbcpb holds the RPG of all of them.
                            If .RB.Pos <> 1 Then
                                w += 1
                                If w = 1 Then rbcptc += .RB.RPG
                                rbcpb += .RB.RPG
                            End If
                            .Rest_Plays = glOptions.Rest_Rested
                            If .RB.RPG >= 20 Then
                                .Rest_Plays = (glOptions.Rest_Rested / 2)
                                .Key = True
                                .PCT90 = True
                            End If
                        End If
                    End If
                End With
            Next

            w = 0
            ' A player's RPG is measured against the non-Pos-1 total, so a Pos 1 player can also
            ' pass. Example: a Pos 2 player with 18 and a Pos 3 player with 3 give rbcpb 21;
            ' 18*100/21 = 85.7 qualifies, while a Pos 1 player with 10 gives 47.6 and does not.
            For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                    If .RB.RPG > 0 Then
                        If .InjNew_Inj = False Then
                            If (.RB.RPG * 100) / rbcpb >= 85 Then
                                .Rest_Plays = (glOptions.Rest_Rested / 2)
                                .Key = True
                                .PCT90 = True
                            End If
                        End If
                    End If
                End With
            Next


            ' The totals are equal only when a single non-Pos-1 player has RPG > 0. In that case
            ' the first PCT90-flagged entry in list order is set to zero rest and the loop stops,
            ' so at most one player is cleared. A PCT90 flag set before this call also counts,
            ' because this routine only sets the flag and never clears it.
            If rbcptc = rbcpb Then
                For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                        If .PCT90 Then
                            .Rest_Plays = 0
                            Exit For
                        End If
                    End With
                Next
            End If

        Else
            'No BB Games
            For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
                ' Without bbin, every healthy player with RPG > 0 counts toward rbcpb whatever its
                ' Pos. rbcptc takes the first two in list order.
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                    If .InjNew_Inj = False Then
                        If .RB.RPG > 0 Then
                            fbrec += 1
                            If .Rec.Pos > 0 Then fbr9 += 1
                            If .RB.WH = 1 And glGame(glGlobal.RTSGame).Teams(sWhich).RBKey < 2 Then
                                .Key = True
                                glGame(glGlobal.RTSGame).Teams(sWhich).RBKey += 1
                            End If
                            w += 1
                            If w < 3 Then rbcptc += .RB.RPG
                            rbcpb += .RB.RPG

                            ' The baseline is set before the 20-RPG check so that check can
                            ' overwrite it. Unlike the bbin pass, this pass does not set PCT90 for
                            ' the 20-RPG case.
                            .Rest_Plays = glOptions.Rest_Rested

                            If .RB.RPG >= 20 Then
                                .Rest_Plays = (glOptions.Rest_Rested / 2)
                                .Key = True
                            End If

                        End If
                    End If
                End With
            Next

            ' With two or fewer contributing players there is nobody to rotate, so every healthy
            ' entry in the list, including those with RPG 0, gets zero rest.
            If w <= 2 Then
                For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                        If .InjNew_Inj = False Then
                            .Rest_Plays = 0
                        End If
                    End With
                Next
            Else

                w = 0

                ' Example: RPG 12, 8 and 3 in list order give rbcptc 20 and rbcpb 23; 2000/23 =
                ' 86.9, which passes, so the first two contributors are halved and flagged.
                If (rbcptc * 100) / rbcpb >= 85 Then
                    For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
                        With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                            If .InjNew_Inj = False Then
                                If .RB.RPG > 0 Then
                                    w += 1
                                    If w = 1 Then
                                        .Rest_Plays = (glOptions.Rest_Rested / 2)
                                        .Key = True
                                        .PCT90 = True
                                    End If


                                    ' This branch runs only when bbin is False, so the second
                                    ' contributor always qualifies here. The bbin test matters
                                    ' only if this block is reached another way.
                                    If w = 2 And bbin = False Then
                                        .Rest_Plays = (glOptions.Rest_Rested / 2)
                                        .Key = True
                                        .PCT90 = True
                                    End If
                                End If
                            End If
                        End With
                    Next
                End If

                If rbcptc = rbcpb Then
                    For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
                        With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                            If .PCT90 Then
                                .Rest_Plays = 0
                            End If
                        End With
                    Next
                End If
            End If
        End If


        ' Counts healthy contributing players that are not Pos 2, and mf keeps the RBNos index of
        ' the last one found. It is an index into the list and not a player number.
        w = 0
        mf = 0
        For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
            With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                If .RB.RPG > 0 Then
                    If .InjNew_Inj = False Then
                        If .RB.Pos <> 2 Then
                            w += 1
                            mf = x
                        End If
                    End If
                End If
            End With
        Next
        If glSeasonOpt.FBNeeded Then
            ' If FBNeeded is set and exactly one such player exists, that player's rest is zeroed,
            ' overriding any halving from the passes above.
            If w = 1 Then
                glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(mf)).Rest_Plays = 0
            End If
        End If




        ' The receiver section reuses rbcpb and rbcptc, so they are cleared here. cpos counts
        ' group members the way w did for backs.
        Dim cpos As Integer = 0
        rbcpb = 0
        rbcptc = 0
        ' When Y50 is False the Pos 6 group is judged first as a pair plus a group share, and the
        ' Pos 5 group then by its single leader. The Else branch swaps these roles.
        If glGame(glGlobal.RTSGame).Teams(sWhich).Y50 = False Then

            For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                    If .InjNew_Inj = False Then
                        If .Rec.CPG > 0 Then
                            If .Rec.Pos = 6 Then
                                ' WRKey caps PRR = 1 Key flags at two for Pos 6 in this first
                                ' pass.
                                If .Rec.PRR = 1 And glGame(glGlobal.RTSGame).Teams(sWhich).WRKey < 2 Then
                                    .Key = True
                                    glGame(glGlobal.RTSGame).Teams(sWhich).WRKey += 1
                                End If
                                cpos += 1
                                If cpos <= 2 Then rbcptc += .Rec.CPG
                                rbcpb += .Rec.CPG


                            End If

                        End If
                    End If
                    ' Unlike the contributor-only tests above, the baseline and the UID = 0
                    ' override apply to every RecNos entry, injured or not.
                    .Rest_Plays = glOptions.Rest_Rested
                    If .UID = 0 Then .Rest_Plays = 0
                End With
            Next
            ' te counts healthy Pos 5 players with CPG > 0. It is used only for the override
            ' further down.
            Dim te As Integer = 0

            For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                    If .InjNew_Inj = False Then
                        If .Rec.CPG > 0 Then
                            If .Rec.Pos = 5 Then
                                te += 1
                            End If
                        End If
                    End If
                End With
            Next


            ' Two or fewer contributing Pos 6 players means every healthy RecNos entry, Pos 5
            ' included, gets zero rest. The Pos 5 pass below sets its own players' values again.
            If cpos <= 2 Then
                For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                        If .InjNew_Inj = False Then
                            .Rest_Plays = 0
                        End If
                    End With
                Next
            Else
                cpos = 0
                ' cpos is larger than 2 here, so rbcpb is positive. The 90 percent test compares
                ' the first two Pos 6 contributors in list order against all of them.
                If (rbcptc * 100) / rbcpb >= 90 Then
                    For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                        With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                            If .InjNew_Inj = False Then
                                If .Rec.CPG > 0 Then
                                    If .Rec.Pos = 6 Then
                                        cpos += 1

                                        ' Inside the match, cpos (the number of Pos 6 matches so
                                        ' far) is used as an RecNos index, so cpos + 1 and cpos +
                                        ' 2 count from the start of the list and not from x.
                                        ' Example: on the first match cpos is 1, so the player at
                                        ' entry 2 is halved if its CPG is at least that of entry
                                        ' 3.
                                        If cpos <= glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1 Then
                                            If cpos = 1 Then
                                                .Rest_Plays = (glOptions.Rest_Rested / 2)
                                                .Key = True
                                                .PCT90 = True
                                            End If

                                            If cpos + 2 <= glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1 Then
                                                If glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(cpos + 1)).Rec.CPG >= glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(cpos + 2)).Rec.CPG Then
                                                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(cpos + 1))
                                                        .Rest_Plays = (glOptions.Rest_Rested / 2)
                                                        .PCT90 = True
                                                        .Key = True
                                                    End With

                                                End If
                                            Else
                                                If cpos + 1 <= glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1 Then
                                                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(cpos + 1))
                                                        .Rest_Plays = (glOptions.Rest_Rested / 2)
                                                        .PCT90 = True
                                                        .Key = True
                                                    End With
                                                End If
                                            End If

                                        End If

                                    End If
                                End If
                            End If
                        End With
                    Next
                End If
            End If


            cpos = 0


            ' Any healthy Pos 6 player with at least 60 percent of the group's CPG is halved and
            ' flagged. Example: 6 of a total of 10 gives 60 and qualifies. The rbcpb > 0 guard
            ' prevents dividing by zero when no Pos 6 player contributed.
            If rbcpb > 0 Then
                For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                        If .Rec.Pos = 6 Then
                            If .InjNew_Inj = False Then
                                If (.Rec.CPG / rbcpb * 100) >= 60 Then
                                    .Rest_Plays = (glOptions.Rest_Rested / 2)
                                    .Key = True
                                    .PCT90 = True
                                End If
                            End If
                        End If
                    End With
                Next
            End If
            ' The totals match when at most two Pos 6 players contributed. Every PCT90 Pos 6 entry
            ' is then set to zero rest, undoing the halving just applied.
            If rbcptc = rbcpb Then
                For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                        If .Rec.Pos = 6 Then
                            If .PCT90 Then .Rest_Plays = 0
                        End If
                    End With
                Next
            End If

            ' With no contributing Pos 5 player, every healthy Pos 6 entry is halved. This runs
            ' last, so it replaces zeros set by the two checks above.
            If te = 0 Then
                'Only Happens in Custom team games with imports
                For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                        If .Rec.Pos = 6 Then
                            If .InjNew_Inj = False Then
                                .Rest_Plays = (glOptions.Rest_Rested / 2)
                            End If
                        End If
                    End With
                Next
            End If

            ' Pos 5 pass for the Y50 = False case: only the first contributing Pos 5 player goes
            ' into rbcptc, and TEKey = 0 allows a single PRR-based Key flag.
            cpos = 0
            rbcpb = 0
            rbcptc = 0
            For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                    If .InjNew_Inj = False Then
                        If .Rec.CPG > 0 Then
                            If .Rec.Pos = 5 Then
                                If .Rec.PRR = 1 And glGame(glGlobal.RTSGame).Teams(sWhich).TEKey = 0 Then
                                    .Key = True
                                    glGame(glGlobal.RTSGame).Teams(sWhich).TEKey += 1
                                End If
                                If cpos = 0 Then
                                    cpos = 1

                                    rbcptc += .Rec.CPG
                                End If

                                rbcpb += .Rec.CPG
                                ' Only healthy Pos 5 contributors get their baseline reset here,
                                ' overwriting the zero they may have received from the
                                ' all-receivers check above.
                                .Rest_Plays = glOptions.Rest_Rested
                                If .UID = 0 Then .Rest_Plays = 0
                            End If
                        End If
                    End If
                End With
            Next
            If rbcpb > 0 Then

                ' The leader test needs 90 percent of Pos 5 CPG. If it passes, only the first
                ' healthy Pos 5 entry in list order is flagged and halved (the loop exits), even
                ' if its own CPG is 0.
                If (rbcptc * 100) / rbcpb >= 90 Then
                    For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                        With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                            If .InjNew_Inj = False Then
                                If .Rec.Pos = 5 Then
                                    ' When the leader holds the whole total, TEKey is bumped as
                                    ' well. This only affects the cap, since the counters are
                                    ' rebuilt at the end.
                                    If rbcptc = rbcpb Then
                                        .Rest_Plays = ((glOptions.Rest_Rested / 2))
                                        .Key = True
                                        glGame(glGlobal.RTSGame).Teams(sWhich).TEKey += 1
                                    Else
                                        .Rest_Plays = ((glOptions.Rest_Rested / 2))
                                        .Key = True
                                    End If
                                    .PCT90 = True
                                    Exit For
                                End If
                            End If
                        End With
                    Next
                End If
            End If

        Else
            ' Y50 branch: Pos 5 takes the paired role. Up to two PRR = 1 Key flags are allowed
            ' through TEKey, and the first two contributors form rbcptc.
            For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                    If .InjNew_Inj = False Then
                        If .Rec.CPG > 0 Then

                            If .Rec.Pos = 5 Then
                                If .Rec.PRR = 1 And glGame(glGlobal.RTSGame).Teams(sWhich).TEKey < 2 Then
                                    .Key = True
                                    glGame(glGlobal.RTSGame).Teams(sWhich).TEKey += 1
                                End If

                                cpos += 1
                                If cpos <= 2 Then rbcptc += .Rec.CPG
                                rbcpb += .Rec.CPG
                            End If
                            ' The baseline here is applied only to healthy entries with CPG > 0,
                            ' whatever their Pos. Other entries keep whatever value they had
                            ' before the call.
                            .Rest_Plays = glOptions.Rest_Rested
                            If .UID = 0 Then .Rest_Plays = 0


                        End If
                    End If
                End With
            Next

            ' With two or fewer contributing Pos 5 players, all healthy Pos 5 entries get zero
            ' rest.
            If cpos <= 2 Then
                'Second Y50 will sit if cpos = 2 & no useful TE 3rd
                For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                        If .InjNew_Inj = False Then
                            If .Rec.Pos = 5 Then
                                .Rest_Plays = 0
                            End If

                        End If
                    End With
                Next
            Else
                cpos = 0
                If rbcpb > 0 Then
                    If (rbcptc * 100) / rbcpb >= 90 Then

                        For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1

                            With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                                If .InjNew_Inj = False Then
                                    If .Rec.CPG > 0 Then
                                        If .Rec.Pos = 5 Then
                                            cpos += 1

                                            ' As in the Pos 6 case, cpos + 1 and cpos + 2 are
                                            ' RecNos positions counted from the list's start, not
                                            ' offsets from the current entry x.
                                            If cpos <= glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1 Then
                                                If cpos = 1 Then
                                                    .Rest_Plays = (glOptions.Rest_Rested / 2)
                                                    .Key = True
                                                    .PCT90 = True
                                                End If


                                                If cpos + 2 <= glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1 Then
                                                    If glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(cpos + 1)).Rec.CPG >= glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(cpos + 2)).Rec.CPG Then
                                                        With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(cpos + 1))
                                                            .Rest_Plays = (glOptions.Rest_Rested / 2)
                                                            .PCT90 = True
                                                            .Key = True
                                                        End With

                                                    End If
                                                Else
                                                    If cpos + 1 <= glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1 Then
                                                        With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(cpos + 1))
                                                            .Rest_Plays = (glOptions.Rest_Rested / 2)
                                                            .PCT90 = True
                                                            .Key = True
                                                        End With
                                                    End If
                                                End If


                                            End If

                                        End If
                                    End If
                                End If
                            End With
                        Next
                    End If
                End If
            End If
            ' Healthy Pos 5 entries holding at least 60 percent of the Pos 5 CPG total are halved
            ' and flagged, just like the Pos 6 check in the other branch.
            cpos = 0
            For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                    If .InjNew_Inj = False Then
                        If .Rec.Pos = 5 Then
                            If (.Rec.CPG / rbcpb * 100) >= 60 Then
                                .Rest_Plays = (glOptions.Rest_Rested / 2)
                                .Key = True
                                .PCT90 = True
                            End If
                        End If
                    End If
                End With
            Next

            ' With equal totals (at most two contributors), every PCT90 Pos 5 entry goes back to
            ' zero rest.
            If rbcptc = rbcpb Then
                For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                        If .Rec.Pos = 5 Then
                            If .PCT90 Then .Rest_Plays = 0
                        End If
                    End With
                Next
            End If

            cpos = 0
            rbcpb = 0
            rbcptc = 0
            ' Pos 6 single-leader pass for the Y50 case. rbc is counted here and only here, and
            ' WRKey = 0 allows one PRR-based Key flag.
            For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                    If .InjNew_Inj = False Then
                        If .Rec.CPG > 0 Then
                            If .Rec.Pos = 6 Then
                                rbc += 1
                                If .Rec.PRR = 1 And glGame(glGlobal.RTSGame).Teams(sWhich).WRKey = 0 Then
                                    .Key = True
                                    glGame(glGlobal.RTSGame).Teams(sWhich).WRKey += 1
                                End If
                                If cpos = 0 Then
                                    cpos = 1

                                    rbcptc += .Rec.CPG
                                End If

                                rbcpb += .Rec.CPG
                                .Rest_Plays = glOptions.Rest_Rested
                                If .UID = 0 Then .Rest_Plays = 0
                            End If
                        End If
                    End If
                End With
            Next
            cpos = 0

            If rbcpb > 0 Then
                ' If the first Pos 6 contributor holds at least 90 percent of the Pos 6 CPG, the
                ' first healthy Pos 6 entry in list order is halved and flagged, and the loop
                ' exits.
                If (rbcptc * 100) / rbcpb >= 90 Then
                    For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
                        With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                            If .InjNew_Inj = False Then
                                If .Rec.Pos = 6 Then
                                    If rbcptc = rbcpb Then
                                        .Rest_Plays = ((glOptions.Rest_Rested / 2))
                                        .Key = True
                                        glGame(glGlobal.RTSGame).Teams(sWhich).WRKey += 1
                                    Else
                                        .Rest_Plays = ((glOptions.Rest_Rested / 2))
                                        .Key = True
                                    End If
                                    .PCT90 = True
                                    Exit For
                                End If
                            End If
                        End With
                    Next
                End If
            End If
        End If
        ' fbrec counts healthy backs with RPG > 0, and fbr9 counts those with a Rec.Pos. With
        ' fewer than four such backs and fbr9 equal to rbc, every RBNos entry, injured included,
        ' gets zero rest. Outside the Y50 branch rbc is 0, so this needs no back with a Rec.Pos.
        If fbrec < 4 And fbr9 = rbc Then
            For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
                With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                    .Rest_Plays = 0
                End With
            Next

        End If
        ' The counters served as caps above. They are now cleared and rebuilt from the Key flags
        ' so they hold the actual number of flagged players per list.
        With glGame(glGlobal.RTSGame).Teams(sWhich)
            .RBKey = 0
            .WRKey = 0
            .TEKey = 0
        End With

        For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
            With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                If .Key = True Then
                    glGame(glGlobal.RTSGame).Teams(sWhich).RBKey += 1
                End If
            End With
        Next

        For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RecNos.Count - 1
            With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RecNos(x))
                If .Key = True Then
                    ' Any flagged RecNos entry that is not Pos 5 counts toward WRKey, so Key flags
                    ' from other Pos values land there too.
                    If .Rec.Pos = 5 Then glGame(glGlobal.RTSGame).Teams(sWhich).TEKey += 1 Else glGame(glGlobal.RTSGame).Teams(sWhich).WRKey += 1
                End If
            End With
        Next

        ' BBInGame is the team's own flag, separate from the local bbin. With exactly one healthy
        ' Pos 1 back, every Pos 1 entry in the list, injured or not, gets zero rest, overriding
        ' all earlier passes.
        If glGame(glGlobal.RTSGame).Teams(sWhich).BBInGame = True Then
            If rbp = 1 Then
                For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                        If .RB.Pos = 1 Then .Rest_Plays = 0
                    End With
                Next

            End If
        End If
        ' Same rule for Pos 2 under FBInGame: a single healthy Pos 2 back means every Pos 2 entry
        ' is set to zero rest.
        If glGame(glGlobal.RTSGame).Teams(sWhich).FBInGame = True Then
            If fbp = 1 Then
                For x = 1 To glGame(glGlobal.RTSGame).Teams(sWhich).RBNos.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sWhich).Players(glGame(glGlobal.RTSGame).Teams(sWhich).RBNos(x))
                        If .RB.Pos = 2 Then .Rest_Plays = 0
                    End With
                Next

            End If

        End If
    End Sub

End Module
