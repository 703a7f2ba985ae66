''' <summary>
''' Keeps the offensive picks of the team indexed by .Poss in the current game: three RB slots, two
''' TE slots and five WR slots, with running counts in Formation(.Poss, 1), (.Poss, 2) and (.Poss,
''' 3). AddRB and AddWR each toggle one player, clearing him if he is already slotted and otherwise
''' placing him in the first empty slot. When he was not already slotted and his UID is positive,
''' each also pulls him out of the other group, so the same player is not kept as both a back and a
''' receiver. Both finish with SortFormations, which orders each group by the rank that fGetRBNo or
''' fGetRecNo reports, with empty slots last.
''' </summary>
Module Engine_Formations

    Public Sub AddRB(ByVal sPlayer As Integer)
        Dim A As Integer
        Dim B As Boolean
        With glGame(glGlobal.RTSGame)

            If .Players(.Poss).Players(sPlayer).RB.Pos = 0 Then
                sPlayer = sPlayer

            End If

            'Check if Player is already on the field
            For A = 1 To 3
                If .RB(.Poss, A) = sPlayer Then
                    .RB(.Poss, A) = 0
                    .Formation(.Poss, 1) -= 1
                    .Players(.Poss).Players(sPlayer).PickedRB = False
                    B = True

                    If .RBBlock = sPlayer Then
                        .RBBlock = 0

                    End If

                End If

            Next

            'If not add him
            If B = False Then
                If sPlayer = .QB(.Poss) Then
                    sPlayer = sPlayer

                End If

                ' Fills the first empty slot. If all three slots are taken, nothing is added and
                ' the count stays the same, yet the receiver cleanup below still runs because B is
                ' still False.
                For A = 1 To 3
                    If .RB(.Poss, A) = 0 Then
                        .RB(.Poss, A) = sPlayer
                        .Formation(.Poss, 1) += 1
                        .Players(.Poss).Players(sPlayer).PickedRB = True
                        Exit For

                    End If

                Next

            End If

            'If was a Rec then check if Rec picked
            If B = False And .Players(.Poss).Players(sPlayer).UID > 0 Then
                Dim RecPick As Integer
                Dim WRPick As Integer

                RecPick = sPlayer

                ' Exit For at the first TE slot holding the player, even if the Rec.Pos or
                ' PickedRec checks fail and nothing is removed. On removal from slot 1, slot 2
                ' moves up so the two TE slots stay packed.
                For A = 1 To 2
                    If .TE(.Poss, A) > 0 Then
                        WRPick = .TE(.Poss, A)

                        If RecPick = WRPick Then
                            If .Players(.Poss).Players(WRPick).Rec.Pos = Types.TE Then
                                If .Players(.Poss).Players(WRPick).PickedRec Then
                                    .Formation(.Poss, 2) -= 1
                                    .Players(.Poss).Players(WRPick).PickedRec = False
                                    .TE(.Poss, A) = 0

                                    If A = 1 Then
                                        .TE(.Poss, 1) = .TE(.Poss, 2)
                                        .TE(.Poss, 2) = 0

                                    Else
                                        .TE(.Poss, 2) = 0

                                    End If

                                End If

                            End If

                            Exit For

                        End If

                    End If

                Next

                ' Removal shifts the later slots left by one; for example WR = (4, 9, 6, 0, 0)
                ' with 9 removed at A = 2 becomes (4, 6, 0, 0, 0). Players whose Rec.Pos is TE are
                ' skipped here, matching how AddWR files them.
                For A = 1 To 5
                    If .WR(.Poss, A) > 0 Then
                        WRPick = .WR(.Poss, A)

                        If RecPick = WRPick Then
                            If .Players(.Poss).Players(WRPick).Rec.Pos <> Types.TE Then
                                If .Players(.Poss).Players(WRPick).PickedRec Then
                                    .Formation(.Poss, 3) -= 1
                                    .Players(.Poss).Players(WRPick).PickedRec = False
                                    .WR(.Poss, A) = 0

                                    If A = 1 Then
                                        .WR(.Poss, 1) = .WR(.Poss, 2)
                                        .WR(.Poss, 2) = .WR(.Poss, 3)
                                        .WR(.Poss, 3) = .WR(.Poss, 4)
                                        .WR(.Poss, 4) = .WR(.Poss, 5)
                                        .WR(.Poss, 5) = 0

                                    ElseIf A = 2 Then
                                        .WR(.Poss, 2) = .WR(.Poss, 3)
                                        .WR(.Poss, 3) = .WR(.Poss, 4)
                                        .WR(.Poss, 4) = .WR(.Poss, 5)
                                        .WR(.Poss, 5) = 0

                                    ElseIf A = 3 Then
                                        .WR(.Poss, 3) = .WR(.Poss, 4)
                                        .WR(.Poss, 4) = .WR(.Poss, 5)
                                        .WR(.Poss, 5) = 0

                                    ElseIf A = 4 Then
                                        .WR(.Poss, 4) = .WR(.Poss, 5)
                                        .WR(.Poss, 5) = 0

                                    ElseIf A = 5 Then
                                        .WR(.Poss, 5) = 0

                                    End If

                                End If

                            End If

                            Exit For

                        End If

                    End If

                Next

            End If

        End With

        ' Needed after the plain removals above, which leave 0 gaps mid-array.
        SortFormations()

    End Sub

    Public Sub AddWR(ByVal sPlayer As Integer)
        Dim A As Integer
        Dim B As Boolean
        With glGame(glGlobal.RTSGame)

            'See what type Player is
            Dim Typ As Integer

            ' Rec.Pos decides the group: Types.TE goes to the two TE slots, and any other value, 0
            ' included, goes to the five WR slots.
            Typ = .Players(.Poss).Players(sPlayer).Rec.Pos

            If Typ = 0 Then
                Typ = Typ

            End If

            'Check if Player is already on the field
            If Typ = Types.TE Then
                For A = 1 To 2
                    If .TE(.Poss, A) = sPlayer Then
                        .TE(.Poss, A) = 0
                        .Formation(.Poss, 2) -= 1
                        .Players(.Poss).Players(sPlayer).PickedRec = False
                        B = True

                    End If

                Next

            Else
                For A = 1 To 5
                    If .WR(.Poss, A) = sPlayer Then
                        .WR(.Poss, A) = 0
                        .Formation(.Poss, 3) -= 1
                        .Players(.Poss).Players(sPlayer).PickedRec = False
                        B = True

                    End If

                Next

            End If


            'If not add him
            If B = False Then
                ' First empty slot wins; a full group silently ignores the add.
                If Typ = Types.TE Then
                    For A = 1 To 2
                        If .TE(.Poss, A) = 0 Then
                            .TE(.Poss, A) = sPlayer
                            .Formation(.Poss, 2) += 1
                            .Players(.Poss).Players(sPlayer).PickedRec = True
                            Exit For

                        End If

                    Next

                Else
                    For A = 1 To 5
                        If .WR(.Poss, A) = 0 Then
                            .WR(.Poss, A) = sPlayer
                            .Formation(.Poss, 3) += 1
                            .Players(.Poss).Players(sPlayer).PickedRec = True
                            Exit For

                        End If

                    Next

                End If

            End If

            'If a WR then check if RB is on
            If B = False And .Players(.Poss).Players(sPlayer).UID > 0 Then
                Dim RecPick As Integer
                Dim WRPick As Integer

                RecPick = sPlayer

                For A = 1 To 3
                    WRPick = .RB(.Poss, A)

                    If RecPick = WRPick Then
                        If .Players(.Poss).Players(WRPick).PickedRB Then
                            .Formation(.Poss, 1) -= 1
                            .Players(.Poss).Players(WRPick).PickedRB = False

                            If .RBBlock = WRPick Then .RBBlock = 0

                            If A = 1 Then
                                .RB(.Poss, 1) = .RB(.Poss, 2)
                                .RB(.Poss, 2) = .RB(.Poss, 3)
                                .RB(.Poss, 3) = 0

                            ElseIf A = 2 Then
                                .RB(.Poss, 2) = .RB(.Poss, 3)
                                .RB(.Poss, 3) = 0

                            Else
                                .RB(.Poss, 3) = 0

                            End If

                        End If

                        Exit For

                    End If

                Next

            End If

        End With

        ' Reorders all three groups so gaps left by the removals above end up at the back.
        SortFormations()

    End Sub

    ''' <summary>
    ''' Bubble-sorts each group in place by rank, lowest first, with blanks last.
    ''' </summary>
    Public Sub SortFormations()
        With glGame(glGlobal.RTSGame)

            Dim X As Integer
            Dim Y As Integer
            Dim Swapped As Boolean

            '----------
            'Sort RBs
            '----------
            Do
                ' Swapped starts True and is set False by any exchange, so the Do loop repeats
                ' until a full pass makes no exchange.
                Swapped = True

                ' Example: RB = (0, 7, 3) with ranks 7→2 and 3→1. Pass 1 gives (7, 0, 3) and then
                ' (7, 3, 0). Pass 2 gives (3, 7, 0). Pass 3 makes no exchange, so the loop ends.
                For X = 1 To 2
                    Dim W1 As Integer
                    Dim W2 As Integer

                    W1 = fGetRBNo(.RB(.Poss, X), .Poss)
                    W2 = fGetRBNo(.RB(.Poss, X + 1), .Poss)

                    ' A rank of 0 means either an empty slot or a player not found in RBNos; both
                    ' become 99 so they sink behind every ranked player.
                    If W1 = 0 Then
                        'Blank
                        W1 = 99

                    End If

                    If W2 = 0 Then
                        'Blank
                        W2 = 99

                    End If

                    ' Uses strict greater-than, so equal ranks, such as two blanks, are never
                    ' swapped, which lets the loop terminate.
                    If W1 > W2 Then
                        Y = .RB(.Poss, X)
                        .RB(.Poss, X) = .RB(.Poss, X + 1)
                        .RB(.Poss, X + 1) = Y
                        Swapped = False

                    End If

                Next

            Loop Until Swapped

            '----------
            'Sort TEs
            '----------
            Do
                Swapped = True

                ' With only two TE slots, each pass is a single comparison of slot 1 with slot 2.
                For X = 1 To 1
                    Dim W1 As Integer
                    Dim W2 As Integer

                    W1 = fGetRecNo(.TE(.Poss, X), .Poss)
                    W2 = fGetRecNo(.TE(.Poss, X + 1), .Poss)

                    If W1 = 0 Then
                        'Blank
                        W1 = 99

                    End If

                    If W2 = 0 Then
                        'Blank
                        W2 = 99

                    End If

                    If W1 > W2 Then
                        Y = .TE(.Poss, X)
                        .TE(.Poss, X) = .TE(.Poss, X + 1)
                        .TE(.Poss, X + 1) = Y
                        Swapped = False

                    End If

                Next

            Loop Until Swapped

            '----------
            'Sort WRs
            '----------
            Do
                Swapped = True

                ' Compares the four adjacent pairs among the five WR slots.
                For X = 1 To 4
                    Dim W1 As Integer
                    Dim W2 As Integer

                    W1 = fGetRecNo(.WR(.Poss, X), .Poss)
                    W2 = fGetRecNo(.WR(.Poss, X + 1), .Poss)

                    If W1 = 0 Then
                        'Blank
                        W1 = 99

                    End If

                    If W2 = 0 Then
                        'Blank
                        W2 = 99

                    End If

                    If W1 > W2 Then
                        Y = .WR(.Poss, X)
                        .WR(.Poss, X) = .WR(.Poss, X + 1)
                        .WR(.Poss, X + 1) = Y
                        Swapped = False

                    End If

                Next

            Loop Until Swapped

        End With

    End Sub

    ''' <summary>
    ''' Linear search of team iT's RecNos for ID, returning the first matching index, which
    ''' SortFormations uses as the receiver's rank.
    ''' </summary>
    Function fGetRecNo(ByVal ID As Integer, ByVal iT As Integer) As Integer
        With glGame(glGlobal.RTSGame)

            ' The loop starts at index 1, so index 0 is never checked, and an ID found only there
            ' reports 0 just like a missing one. A list with a Count of 0 or 1 runs no iterations.
            For A As Integer = 1 To .Teams(iT).RecNos.Count - 1
                If ID = .Teams(iT).RecNos.Item(A) Then
                    Return A

                End If

            Next

        End With

        ' 0 tells SortFormations to treat the slot as blank.
        Return 0

    End Function

    ''' <summary>
    ''' Same search as fGetRecNo, but over RBNos for running-back rank; it likewise skips index 0
    ''' and returns 0 when nothing matches.
    ''' </summary>
    Function fGetRBNo(ByVal ID As Integer, ByVal iT As Integer) As Integer
        With glGame(glGlobal.RTSGame)

            For A As Integer = 1 To .Teams(iT).RBNos.Count - 1
                If ID = .Teams(iT).RBNos.Item(A) Then
                    Return A

                End If

            Next

        End With

        Return 0

    End Function

End Module
