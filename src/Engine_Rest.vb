''' <summary>
''' Decides after a play whether the ball carrier needs a rest and records it as injury type 7 on
''' the latest play-by-play entry. ShowRest applies the triggers and PlayerRest takes the player
''' out.
''' </summary>
Module Engine_Rest

    Public Sub ShowRest()
        With glGame(glGlobal.RTSGame)
            If glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).InjuryType = 0 Then 'Only check rest if no injuries
                If Not .Play.TD And .Poss = .OldPoss Then 'no rest check if TD or if there was a turnover
                    If .Play.ThisPlay = 1 Then
                        If .Play.ReturnYds >= 40 Then PlayerRest()
                        If .LastManTired > 6 Then PlayerRest()
                    End If
                    If glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Play = 2 Then 'if Incomplete
                        ' The bar falls as ThisPlay rises; ThisPlay 5 needs more than 30 yards.
                        If .Play.ReturnYds > 10 + (7 - .Play.ThisPlay) * 10 Then PlayerRest()
                    End If
                End If
            End If
        End With
    End Sub

    Public Sub PlayerRest()
        With glGame(glGlobal.RTSGame)
            Dim nP As Integer = .Play.Player
            .Play.LastManTO = True
            If fCanIBeInjured(nP, .OldPoss) Then
                Dim nPID As Integer = .Players(.OldPoss).Players(nP).UID
                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).InjuryType = 7
                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).InjuryNumber = nPID
                ShowComm("Injury\Injury", "rbRest", "", False, False)


                IRN("PlayerRest")

                ' Games out are 2 plus fRand(3, 1), plus one from 70 degrees and two from 85.
                Dim c As Integer = 2 + fRand(3, 1)
                Dim nT As Integer = fGetGameWeather(0).Temp
                If nT >= 85 Then
                    c += 2
                ElseIf nT >= 70 Then
                    c += 1
                End If
                .Players(.OldPoss).Players(nP).InjTemp = c
                .Players(.OldPoss).Players(nP).InjNew_Inj = True
                InjurePlayer(nP, .OldPoss)

                ' Runs after InjurePlayer, so AddRB and AddWR see the player already marked
                ' injured.
                If .Players(.OldPoss).Players(nP).PickedRB Then AddRB(nP)
                If .Players(.OldPoss).Players(nP).PickedRec Then AddWR(nP)

            End If
        End With
    End Sub


End Module
