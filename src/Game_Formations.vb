''' <summary>
''' Chooses the backs and receivers for the team in possession in the current real-time game.
''' OpeningFormation picks one of three patterns from the team's ZeroTE and Y50 flags, calls fFindWR
''' or fFindRB for each slot, and passes each positive result to AddWR or AddRB. The finders scan
''' the team's receiver or back list from index 1 and return the first usable player's index into
''' the players array, or 0. They reject injured players, the player with the quarterback's UID, and
''' players flagged PickedRec or PickedRB. Because of this, the order of the calls affects which
''' list claims a player.
''' </summary>
Module Game_Formations
    Public Sub OpeningFormation()
        Dim C11U As Integer
        Dim RetNo As Integer
        Dim iRB As Integer
        Dim ilLoop As Integer
        Dim C As c_Game

        C = glGame(glGlobal.RTSGame)

        C11U = C.Poss

        ' ZeroTE: four position-6 receivers come first, then backs are added until the backs plus
        ' Formation(C11U, 3) reach 5.
        If C.Teams(C11U).ZeroTE Then
            RetNo = fFindWR(C11U, 6)
            If RetNo > 0 Then
                AddWR(RetNo)
            End If
            RetNo = fFindWR(C11U, 6)
            If RetNo > 0 Then
                AddWR(RetNo)
            End If
            RetNo = fFindWR(C11U, 6)
            If RetNo > 0 Then
                AddWR(RetNo)
            End If
            RetNo = fFindWR(C11U, 6)
            If RetNo > 0 Then
                AddWR(RetNo)
            End If

            ilLoop = 0
            Do
                ilLoop += 1
                ' Example: with Formation(C11U, 3) = 1 the loop adds backs until iRB is 4. A
                ' failed search leaves iRB unchanged, so the six-pass cap ends the loop when
                ' candidates run out.
                If iRB < (5 - C.Formation(C11U, 3)) Then
                    RetNo = fFindRB(C11U, 0)
                    If RetNo > 0 Then
                        AddRB(RetNo)
                        iRB += 1
                    End If
                End If
            Loop Until (iRB + C.Formation(C11U, 3)) = 5 Or ilLoop = 6
        ElseIf C.Teams(C11U).Y50 Then
            ' A single-wing team takes both the position-1 and the position-2 back when each is in
            ' the game. Other teams try position 2 only when BBInGame is False, not when the
            ' position-1 search fails.
            If glTeamDB(C.Teams(C11U).ID).SingleWing = True Then
                If C.Teams(C11U).BBInGame = True Then
                    RetNo = fFindRB(C11U, 1)
                    If RetNo > 0 Then
                        AddRB(RetNo)
                        iRB += 1
                    End If
                End If
                If C.Teams(C11U).FBInGame = True Then
                    RetNo = fFindRB(C11U, 2)
                    If RetNo > 0 Then
                        AddRB(RetNo)
                        iRB += 1
                    End If
                End If
            Else
                If C.Teams(C11U).BBInGame = True Then
                    RetNo = fFindRB(C11U, 1)
                    If RetNo > 0 Then
                        AddRB(RetNo)
                        iRB += 1
                    End If
                ElseIf C.Teams(C11U).FBInGame = True Then
                    RetNo = fFindRB(C11U, 2)
                    If RetNo > 0 Then
                        AddRB(RetNo)
                        iRB += 1
                    End If
                End If
            End If
            ' Y50 claims two position-5 receivers and one position-6 receiver before the remaining
            ' backs are filled.
            RetNo = fFindWR(C11U, 5)
            If RetNo > 0 Then
                AddWR(RetNo)
            End If
            RetNo = fFindWR(C11U, 5)
            If RetNo > 0 Then
                AddWR(RetNo)
            End If
            RetNo = fFindWR(C11U, 6)
            If RetNo > 0 Then
                AddWR(RetNo)
            End If

            ilLoop = 0
            Do
                ilLoop += 1
                ' Example: one BB picked, Formation(C11U, 2) = 1 and Formation(C11U, 3) = 2 give a
                ' sum of 4, so one more back is added and the sum reaches 5.
                If iRB < 3 And (iRB + C.Formation(C11U, 2) + C.Formation(C11U, 3)) < 5 Then
                    RetNo = fFindRB(C11U, 0)
                    If RetNo > 0 Then
                        AddRB(RetNo)
                        iRB += 1
                    End If
                End If
            Loop Until (iRB + C.Formation(C11U, 2) + C.Formation(C11U, 3)) = 5 Or ilLoop = 6

        Else
            ' The default pattern fills the backfield first, up to two backs counting any BB or
            ' FB. It then adds two position-6 receivers and one position-5 receiver.
            If glTeamDB(C.Teams(C11U).ID).SingleWing = True Then
                If C.Teams(C11U).BBInGame = True Then
                    RetNo = fFindRB(C11U, 1)
                    If RetNo > 0 Then
                        AddRB(RetNo)
                        iRB += 1
                    End If
                End If
                If C.Teams(C11U).FBInGame Then
                    RetNo = fFindRB(C11U, 2)
                    If RetNo > 0 Then
                        AddRB(RetNo)
                        iRB += 1
                    End If
                End If
            Else
                If C.Teams(C11U).BBInGame = True Then
                    RetNo = fFindRB(C11U, 1)
                    If RetNo > 0 Then
                        AddRB(RetNo)
                        iRB += 1
                    End If
                ElseIf C.Teams(C11U).FBInGame Then
                    RetNo = fFindRB(C11U, 2)
                    If RetNo > 0 Then
                        AddRB(RetNo)
                        iRB += 1
                    End If
                End If
            End If

            ilLoop = 0
            Do
                ilLoop += 1
                If iRB < 2 Then
                    RetNo = fFindRB(C11U, 0)
                    If RetNo > 0 Then
                        AddRB(RetNo)
                        iRB += 1
                    End If
                End If
            Loop Until iRB = 2 Or ilLoop = 6

            RetNo = fFindWR(C11U, 6)
            If RetNo > 0 Then
                AddWR(RetNo)
            End If
            RetNo = fFindWR(C11U, 6)
            If RetNo > 0 Then
                AddWR(RetNo)
            End If
            RetNo = fFindWR(C11U, 5)
            If RetNo > 0 Then
                AddWR(RetNo)
            End If

        End If

        C = Nothing

    End Sub
    ''' <summary>
    ''' Returns the index of the first receiver in RecNos whose Rec.Pos equals iPos, or 0; RecNos
    ''' entry 0 is never examined.
    ''' </summary>
    Public Function fFindWR(ByVal sT As Integer, ByVal iPos As Integer) As Integer
        Dim iOK As Integer
        Dim sUID As String
        Dim P As c_PlayerStats

        iOK = 0

        With glGame(glGlobal.RTSGame)
            sUID = .Players(sT).Players(.QB(sT)).UID

            For C = 1 To .Teams(sT).RecNos.Count - 1
                P = .Players(sT).Players(.Teams(sT).RecNos(C))
                With P
                    ' Any rejection jumps to TooSlow, the end of the loop body, which moves on to
                    ' the next candidate; only a match reaches Exit For.
                    If .PickedRec Then GoTo TooSlow
                    If .InjNew_Inj Then GoTo TooSlow

                    If .UID = sUID Then GoTo TooSlow
                    If .Rec.Pos <> iPos Then GoTo TooSlow
                    If .PickedRB Then
                        GoTo TooSlow
                    Else
                        iOK = glGame(glGlobal.RTSGame).Teams(sT).RecNos(C)
                    End If
                    Exit For
TooSlow:
                End With
            Next
        End With

        P = Nothing

        Return iOK

    End Function
    ''' <summary>
    ''' Scans RBNos the same way fFindWR scans RecNos, except that iPos 0 acts as a wildcard.
    ''' </summary>
    Public Function fFindRB(ByVal sT As Integer, ByVal iPos As Integer) As Integer
        Dim iOK As Integer
        Dim sUID As String
        Dim P As c_PlayerStats

        iOK = 0

        With glGame(glGlobal.RTSGame)
            sUID = .Players(sT).Players(.QB(sT)).UID

            For C = 1 To .Teams(sT).RBNos.Count - 1
                P = .Players(sT).Players(.Teams(sT).RBNos(C))
                With P
                    If .PickedRB Then GoTo TooSlow
                    If .InjNew_Inj Then GoTo TooSlow

                    If .UID = sUID Then GoTo TooSlow
                    ' With iPos 0, any back qualifies except position 1, and except position 2
                    ' while the team's FB is in the game. For example, a position-2 back is
                    ' accepted only when FBInGame is False. A nonzero iPos must match exactly.
                    If .RB.Pos = iPos Or (iPos = 0 And .RB.Pos <> 1 And Not (.RB.Pos = 2 And glGame(glGlobal.RTSGame).Teams(sT).FBInGame = True)) Then
                        If .PickedRec = True Then GoTo TooSlow
                        iOK = glGame(glGlobal.RTSGame).Teams(sT).RBNos(C)
                        ' Found sits after Next, so this jump leaves the loop at the first match.
                        GoTo Found
                    End If
TooSlow:
                End With
            Next
Found:

        End With

        P = Nothing

        Return iOK

    End Function
End Module
