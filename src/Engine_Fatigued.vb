''' <summary>
''' Holds the rest and workload rules for players in the game selected by glGlobal.RTSGame.
''' fIsFatigued and AddRed measure a player's share of his team's plays against glOptions.Rest_Pct.
''' RecalcRB, fAdjWH and fAdjWHSY compare the player's GAStats Data(10) count with his RB.RPG to
''' shrink or raise ratings; the fGetQBCalled value replaces that count when it is above -1. The
''' fatigue checks and RecalcRB do nothing in unattended auto play unless ForceAutoPlay is set or an
''' RTS run is in progress.
''' </summary>
Module Engine_Fatigued
    Public Function fIsFatigued(sT As Integer, sP As Integer) As Boolean
        Dim PerPlay As Single
        Dim PlaysLeft As Integer
        fIsFatigued = False
        With glGame(glGlobal.RTSGame)
            If glGlobalOpt.Rest = False Then Exit Function
            If .AutoPlay = True And .ForceAutoPlay = False And glRTS.InProgress = False Then Exit Function
            ' Nobody tires until the team has run more than RestBase plays.
            If .Teams(sT).Plays <= glGame(glGlobal.RTSGame).RestBase Then Exit Function
            PerPlay = (.Players(sT).Players(sP).Plays / .Teams(sT).Plays) * 100
            PlaysLeft = .Teams(sT).Plays - .Players(sT).Players(sP).Plays
            ' PlaysLeft is team plays minus the player's plays; at Rest_Plays or more he is
            ' cleared. Example: team 50 plays and player 45 give PerPlay 90 and PlaysLeft 5, so
            ' with Rest_Plays 6 and Rest_Pct 80 he is fatigued.
            If PlaysLeft >= .Players(sT).Players(sP).Rest_Plays Then Exit Function
            If (PerPlay > glOptions.Rest_Pct) Then fIsFatigued = True
        End With
    End Function
    Public Sub RecalcRB(ByVal sP As Integer, ByVal sT As Integer, ByRef sRat As Single, ByRef sLG As Integer)
        Dim Rat As Integer
        Dim TimesPG As Single
        Dim QB As Integer
        With glGame(glGlobal.RTSGame).Players(sT).Players(sP)
            If glGame(glGlobal.RTSGame).AutoPlay = True And glGame(glGlobal.RTSGame).ForceAutoPlay = False And glRTS.InProgress = False Then Exit Sub
            ' The gating rating depends on the play: RatTD when ThisPlay is 11, WH otherwise;
            ' below 3 nothing is rescaled.
            If glGame(glGlobal.RTSGame).Play.ThisPlay = 11 Then
                If .RB.RatTD < 3 Then Exit Sub
            Else
                If .RB.WH < 3 Then Exit Sub
            End If
            ' A zero RPG would divide by zero below, so the sub exits first.
            If .RB.RPG = 0 Then Exit Sub
            If .StatID = 0 Then Exit Sub
            ' One is added to the count, and likewise to a value from fGetQBCalled, before it is
            ' compared with RPG.
            Rat = glGA(glGlobal.RTSGame).GAStats(.StatID).Data(10) + 1
            QB = fGetQBCalled(.UID, sT)
            If QB > -1 Then Rat = QB + 1
            TimesPG = Rat / .RB.RPG
            ' Example: RPG 10 and a count of 19 give Rat 20 and TimesPG 2, so sRat is halved and
            ' sLG becomes LGR / 2 rounded, not the passed sLG halved. Below 1.5 both ByRef values
            ' stay as passed.
            If TimesPG < 1.5 Then Exit Sub
            sRat = sRat / TimesPG
            sLG = fRoundMe0(.RB.LGR / TimesPG)
        End With
    End Sub
    Public Function fAdjWH(ByVal sP As Integer, ByVal sT As Integer, sQBR As Boolean) As Integer
        Dim WH As Integer
        Dim d As Integer
        Dim StatID As Integer
        Dim QB As Integer
        Dim CA As Integer
        With glGame(glGlobal.RTSGame).Players(sT).Players(sP)
            StatID = .StatID
            ' When StatID is 0 and fGetQBCalled returns -1, CA stays 0.
            If StatID > 0 Then CA = glGA(glGlobal.RTSGame).GAStats(StatID).Data(10)
            QB = fGetQBCalled(.UID, sT)
            If QB > -1 Then CA = QB
            If sQBR = True Then
                WH = .RB.WH
                d = CA - .RB.RPG
            Else
                WH = .RB.WH
                d = CA - .RB.RPG
            End If
            ' The lower the starting WH, the larger d must be for each step up, with 5 as the cap;
            ' values outside 1 to 4 pass through. Example: WH 2 and d 5 pass the 2 and 4
            ' thresholds and end at 4.
            If WH = 1 Then
                If d >= 3 Then WH = 2
                If d >= 6 Then WH = 3
                If d >= 9 Then WH = 4
                If d >= 12 Then WH = 5
            ElseIf WH = 2 Then
                If d >= 2 Then WH = 3
                If d >= 4 Then WH = 4
                If d >= 6 Then WH = 5
            ElseIf WH = 3 Then
                If d >= 1 Then WH = 4
                If d >= 2 Then WH = 5
            ElseIf WH = 4 Then
                If d >= 0 Then WH = 5
            End If
        End With
        fAdjWH = WH
    End Function
    Public Function fAdjWHSY(ByVal sP As Integer, ByVal sT As Integer, sQBR As Boolean) As Integer
        Dim WH As Integer
        Dim d As Integer
        Dim StatID As Integer
        Dim QB As Integer
        Dim CA As Integer
        With glGame(glGlobal.RTSGame).Players(sT).Players(sP)
            StatID = .StatID
            If StatID > 0 Then CA = glGA(glGlobal.RTSGame).GAStats(StatID).Data(10)
            QB = fGetQBCalled(.UID, sT)
            If QB > -1 Then CA = QB
            If sQBR = True Then
                WH = .QBRB.Sneak
                d = CA - .RB.RPG
            Else
                WH = .RB.RatTD - 1 ' RatTD is one more rating in RB, so that 0 is default and can be adjusted out
                ' A RatTD of 1 also ends at 1; a RatTD of 0 gives -1, which matches no rung of the
                ' ladder below and is returned as -1.
                If WH = 0 Then WH = 1
                d = CA - .RB.RPG
            End If
        End With
        ' Same ladder as in fAdjWH.
        If WH = 1 Then
            If d >= 3 Then WH = 2
            If d >= 6 Then WH = 3
            If d >= 9 Then WH = 4
            If d >= 12 Then WH = 5
        ElseIf WH = 2 Then
            If d >= 2 Then WH = 3
            If d >= 4 Then WH = 4
            If d >= 6 Then WH = 5
        ElseIf WH = 3 Then
            If d >= 1 Then WH = 4
            If d >= 2 Then WH = 5
        ElseIf WH = 4 Then
            If d >= 0 Then WH = 5
        End If
        fAdjWHSY = WH
    End Function
    Public Sub AddRed()
        Dim PlayLeft As Integer
        Dim PerPlay As Single
        Dim i As Integer
        With glGame(glGlobal.RTSGame)
            If glGlobalOpt.Rest = False Then Exit Sub
            If .AutoPlay = True And glRTS.InProgress = False And .ForceAutoPlay = False Then Exit Sub
            ' Index 0 is skipped. Only players marked PickedRec or PickedRB are tested, and GoTo
            ' 111 moves on to the next player.
            For i = 1 To .Players(.Poss).Players.Count - 1
                With .Players(.Poss).Players(i)
                    If .PickedRec = False And .PickedRB = False Then GoTo 111
                    Dim team = glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).Plays
                    If team <= glGame(glGlobal.RTSGame).RestBase Then GoTo 111
                    PerPlay = (.Plays / team) * 100
                    PlayLeft = team - .Plays
                    If PlayLeft >= .Rest_Plays Then GoTo 111
                    ' Same test as fIsFatigued, applied to the team in possession; each fatigued
                    ' player's RedPlays grows by one per call.
                    If (PerPlay <= glOptions.Rest_Pct) Then GoTo 111
                    .RedPlays += 1
                End With
111:
            Next
        End With
    End Sub
End Module
