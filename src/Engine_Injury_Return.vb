''' <summary>
''' Brings injured and resting players back. InjuryReturn counts InjTemp toward zero, using negative
''' values for injuries and positive ones for rest. On reaching zero it clears the injury flag and
''' UnInjurePlayer restores kicking and QB roles. Return notices for the team without the ball are
''' queued as 4-digit UIDs in HoldInj and shown later by HoldInjuryReturn.
''' </summary>
Module Engine_Injury_Return

    ''' <summary>
    ''' sW 1 moves only positive counters, and any other value moves only negative ones. A value of
    ''' 99 is never moved. InjTemp -5 therefore returns the player on the fifth non-rest call.
    ''' </summary>
    Public Sub InjuryReturn(sW As Integer)
        Dim i As Integer, t As Integer

        Dim g As c_Game = glGame(glGlobal.RTSGame)

        For i = 0 To 1
            For t = 1 To g.Players(i).Players.Count - 1
                With g.Players(i).Players(t)
                    If .InjTemp <> 0 And .InjTemp <> 99 Then
                        If sW = 1 Then
                            If .InjTemp > 0 Then .InjTemp -= 1
                        Else
                            If .InjTemp < 0 Then .InjTemp += 1
                        End If

                        If .InjTemp = 0 Then
                            .InjNew_Inj = False

                            UnInjurePlayer(t, i)
                            If .UID = 0 Then
                                .UID = 0
                            End If

                            Select Case sW
                                Case 1 'Rest
                                    If g.Poss = i Then ShowComm("Injury\Injury", "ReturnRest", Trim$(glUIDDB(.UID).sName), False, False)
                                Case 2 'Injury
                                    If g.Poss = i Then
                                        ShowComm("Injury\Injury", "Return", Trim$(glUIDDB(.UID).sName), False, False)
                                    Else
                                        ' The notice is queued rather than shown, and
                                        ' HoldInjuryReturn reads it back for whichever team then
                                        ' has possession.
                                        g.HoldInj(i) += Right$("0000" & Format$(.UID), 4)
                                    End If
                            End Select

                        End If
                    End If
                End With
            Next
        Next

        g = Nothing

    End Sub

    ''' <summary>
    ''' Ends all rest at once by zeroing every positive InjTemp, including 99, and leaves injury
    ''' countdowns alone.
    ''' </summary>
    Public Sub ClearRest()
        Dim i As Integer, t As Integer

        Dim g As c_Game = glGame(glGlobal.RTSGame)

        For i = 0 To 1
            For t = 1 To g.Players(i).Players.Count - 1
                With g.Players(i).Players(t)

                    If .InjTemp <> 0 Then


                        If .InjTemp > 0 Then
                            .InjTemp = 0
                            .InjNew_Inj = False
                            UnInjurePlayer(t, i)
                            If g.Poss = i Then ShowComm("Injury\Injury", "ReturnRest", Trim$(glUIDDB(.UID).sName), False, False)

                        End If
                    End If
                End With
            Next
        Next

        g = Nothing
    End Sub

    Public Sub UnInjurePlayer(iP As Integer, iT As Integer)
        Dim g As c_Game = glGame(glGlobal.RTSGame)
        ' Each O-prefixed slot holds the original role holder, and if that is this player he is
        ' put back. The QB slot is restored only when AIOff is set.
        If g.OPunt(iT) = iP Then g.Punt(iT) = iP
        If g.OKOKick(iT) = iP Then g.KOKick(iT) = iP
        If g.OKick(iT) = iP Then g.Kick(iT) = iP
        If g.OPATKick(iT) = iP Then g.PATKick(iT) = iP
        If g.Teams(iT).AIOff Then
            If g.OQB(iT) = iP Then g.QB(iT) = iP
        End If
        g = Nothing
    End Sub

    Public Sub HoldInjuryReturn()
        Dim iP As Integer, i As Integer
        Dim g As c_Game = glGame(glGlobal.RTSGame)

        If g.HoldInj(g.Poss) <> "" Then
            ' Each 4-character chunk is one UID, so "00370112" shows returns for UIDs 37 and 112
            ' before the queue is cleared.
            For i = 1 To Len(g.HoldInj(g.Poss)) / 4
                iP = Val(Mid$(g.HoldInj(g.Poss), 1 + (i - 1) * 4, 4))
                ShowComm("Injury\Injury", "Return", Trim$(glUIDDB(iP).sName), False, False)
            Next
            g.HoldInj(g.Poss) = ""
        End If
        g = Nothing

    End Sub
End Module
