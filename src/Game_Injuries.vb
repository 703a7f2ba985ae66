''' <summary>
''' Records an in-game injury on the current play-by-play entry, marks the player injured and
''' updates the offense around it. SetInjury temporarily repoints .Poss, writes InjuryType and
''' InjuryNumber, calls InjurePlayer, and passes the player to AddRB or AddWR where they hold a
''' slot. For sType 1 it either brings in a backup through SubQBUP or clears the QB slot.
''' fGameInjured separately tests a player's injury flags.
''' </summary>
Module Game_Injuries

    Public Sub SetInjury(ByVal sType As Integer, ByVal sP As Integer, ByVal sUID As Integer, ByVal sLength As Integer, ByVal sT As Integer)
        'See point 33 of the notes
        'sLength = 0 then NO INJURY
        With glGame(glGlobal.RTSGame)
            ' .Poss is saved here and restored at the end because the steps between index rosters
            ' by it. It points at OldPoss, or at team sT for sType 5.
            Dim sPoss As Integer = .Poss
            'Injury Drive
            If .OldPoss <> .Poss Then
                .Poss = .OldPoss
            End If
            If sType = 5 Then .Poss = sT
            If sType > 3 Then
                ' Any sType above 3, including 5, is stored as 1 before the length adjustment.
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 1
            Else
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = sType
            End If
            ' A length above zero adds three to the type stored above; sType 2 with a length stores 5.
            If sLength > 0 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType += 3
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryNumber = sUID

            InjurePlayer(sP, sT)

            'Remove player from current formation if Injury Drive
            If sType = 5 Then
                For sX As Integer = 1 To 3
                    If .RB(.Poss, sX) = sP Then AddRB(.RB(.Poss, sX))
                Next
                For sX As Integer = 1 To 5
                    If .WR(.Poss, sX) = sP Then AddWR(.WR(.Poss, sX))
                Next
                For sX As Integer = 1 To 2
                    ' Tight-end slots also go through AddWR.
                    If .TE(.Poss, sX) = sP Then AddWR(.TE(.Poss, sX))
                Next
            End If
            ' Plays goes up once for each Picked flag that is set, so a player with both flags set
            ' gains 2.
            If .Players(.Poss).Players(sP).PickedRB Then
                AddRB(sP)
                .Players(.Poss).Players(sP).Plays += 1
            End If
            If .Players(.Poss).Players(sP).PickedRec Then
                AddWR(sP)
                .Players(.Poss).Players(sP).Plays += 1
            End If

            If sType = 1 Then
                If .Teams(sT).AIOff = True Then
                    ' The loop starts at index 1 and takes the first listed player whose
                    ' InjNew_Inj is False. If none qualifies, QB is left unchanged.
                    For sX As Integer = 1 To .Teams(sT).QBNos.Count - 1
                        If .Players(sT).Players(.Teams(sT).QBNos(sX)).InjNew_Inj = False Then
                            SubQBUP(glGame(glGlobal.RTSGame).Teams(sT).QBNos(sX))
                            Exit For
                        End If
                    Next
                Else
                    .QB(.OldPoss) = 0
                End If
            End If

            .Poss = sPoss
        End With
    End Sub

    Public Sub SubQBUP(ByVal sQB As Integer)
        'Used if AI QB Gets injured
        With glGame(glGlobal.RTSGame)
            .QB(.OldPoss) = sQB
            ' OriginalQB is copied only after the new QB is assigned, so it holds the substitute.
            .Play.OriginalQB = .QB(.OldPoss)
            ShowComm("Injury\Injury", "SubQB", "", False, False)
            SetQBNumbers(.OldPoss, True)
        End With
    End Sub

    Function fGameInjured(ByVal iP As Integer, ByVal iT As Integer) As Boolean
        With glGame(glGlobal.RTSGame).Players(iT).Players(iP)
            ' InjNew_Inj with a nonzero InjTemp gives False.
            If .InjNew_Pre = True Then Return True
            If .InjNew_Inj = True And .InjTemp = 0 Then Return True
        End With
        Return False
    End Function

End Module
