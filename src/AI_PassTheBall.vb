Module AI_PassTheBall
  Public Sub AIPassTheBallSwitch()
    'If we pass, WR/TE/RB or so...
    Dim Receiver() As Long = New Long(24) {}
    Dim RecS As String = ""

    With glGame(glGlobal.RTSGame)

      ' OL keeps the length chosen before GetPassLengthNew, so a later switch can fall back toward
      ' it.
      Dim OL As Integer = .Play.PassLength

      ' Hail Mary and end-zone plays keep the length already set; every other pass gets a fresh
      ' length first.
      If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = False And .Play.GoForEZ = False Then
        GetPassLengthNew(True)
      End If

      If .Play.GoForEZ Then
        ' Applies only inside the 20 (YardLine above 79); elsewhere the chosen length stands.
        Select Case .YardLine
          Case Is > 94
            .Play.PlayNumber = 7
            .Play.PassLength = 4 'Vert
          Case Is > 89
            .Play.PlayNumber = 8
            .Play.PassLength = 3 'Short
          Case Is > 79
            .Play.PlayNumber = 9
            .Play.PassLength = 2 'RB
        End Select
      End If

      .Play.Player = 0
      Do Until Not .Play.Player = 0
        'Put all the WRs and TEs in a select case(this way you can have more than 2 WRs)
        'That we can choose from, with weighted odds becasue you want to throw the ball
        'More to the better ones
        Dim i As Integer
        Receiver(0) = 0
        ' Per row, column PassLength is the base weight, column 6 the player index, column 7 the
        ' branch (2 or 3) and column 11 a flag for the down-and-distance scaling.
        For i = 1 To 24
          'Base Receiver #'s
          Receiver(i) = .Teams(.Poss).PassMatrix(i, .Play.PassLength)

          'If GB has RZ Px then we adjust RZ Rec
          If .YardLine > 79 And .Teams(.Poss).PassMatrix(i, 7) = 3 Then
            If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.RZRat <> 0 Then
              Select Case .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.RZPlus
                Case 0
                  Receiver(i) *= glOptions.RZRec
                Case 1
                  Receiver(i) *= glOptions.RZRecP
                Case 2
                  Receiver(i) *= glOptions.RZRecPP
              End Select
            End If
          End If

          If .YardLine < 50 And .Down = 1 And .Play.PassLength > 2 Then
            ' Halving a Long weight rounds back to a whole number, so a weight of 1 becomes 0 and
            ' that row drops out.
            If .Teams(.Poss).PassMatrix(i, 11) = 1 Then Receiver(i) /= 2
          End If
          If .ToGo < 15 And .Down > 2 Then
            If .Teams(.Poss).PassMatrix(i, 11) = 1 Then Receiver(i) *= 2
          End If

          Select Case .Teams(.Poss).PassMatrix(i, 7)
            Case 2
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).NewInj Then Receiver(i) = 0
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).UID = .Players(.Poss).Players(.QB(.Poss)).UID Then Receiver(i) = 0
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).RB.Pos = 0 And .Teams(.Poss).BB <> .Teams(.Poss).PassMatrix(i, 6) Then Receiver(i) = 0 'If Not in TE Position#
              If .Play.PlayNumber = 6 Then Receiver(i) = 0
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).PickedRB = False Then Receiver(i) = 0
              If Not .Play.PassLength = 5 Then
                If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.PCRL = -16 Then
                  If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.PCRS = -16 Then
                    Receiver(i) = 0
                  End If
                End If
              End If
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).SeasonWR Then
                IRN("RB Season Flag")
                ' Season-flagged players are dropped unless the draw is 1, but they are never
                ' dropped at pass length 5.
                If (fRand(4, 1) > 1) And Not .Play.PassLength = 5 Then Receiver(i) = 0
              End If
            Case 3
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).InjNew_Inj Then Receiver(i) = 0
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).UID = .Players(.Poss).Players(.QB(.Poss)).UID Then Receiver(i) = 0
              'If this wr resting
              If (.Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.PRR = 1 And Not (glGame(glGlobal.RTSGame).Teams(1 - glGame(glGlobal.RTSGame).Poss).AIDef) And glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).AIOff) Then
                'we increase the odds this WR gets the ball to next play(affects ths single play only)
                Receiver(i) *= 1.25
                If glGame(glGlobal.RTSGame).Down = 3 Then Receiver(i) *= 1.5
              End If
              If .Play.PlayNumber = 6 Then Receiver(i) /= 3

              'If not picked then automatical
              If Not .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).PickedRec Then Receiver(i) = 0

              'If he is having a code jam block
              If .Defense.DC(1) = .Teams(.Poss).PassMatrix(i, 6) Then
                ' One row can take both blocks and be quartered twice, to about a sixteenth; TRP
                ' turns the first block into a full exclusion.
                Receiver(i) /= 4
                If .Defense.TRP = True Then Receiver(i) = 0
              End If
              'If he is having a CJ1 block
              If .Defense.DC(2) = .Teams(.Poss).PassMatrix(i, 6) Then
                Receiver(i) /= 4
              End If

              If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary Then Receiver(i) *= 5

              'Threw it in under 5+ yards...
              If Not .Play.PassLength = 5 Then
                If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.PCRL = -16 Then
                  If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.PCRS = -16 Then
                    Receiver(i) = 0
                  End If
                End If
              End If

              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).SeasonWR Then
                IRN("Rec Season Flag")
                If (fRand(4, 1) > 1) And Not .Play.PassLength = 5 Then Receiver(i) = 0
              End If
          End Select

          ' Receiver(0) is the total the draw uses; a row left at zero can never be picked.
          Receiver(0) += Receiver(i)
          RecS = RecS & Format(Receiver(i), "") & ":"
        Next
        IRN("AI Initial Receiver")
        ' Weighted draw: the first row whose running total reaches nR wins. With weights 3, 0 and
        ' 5 the total is 8; 1 to 3 picks row 1 and 4 to 8 picks row 3.
        Dim nR As Long = fRand(Receiver(0), 1)
        Dim rT As Integer = 0
        For i = 1 To 24
          rT += Receiver(i)
          If Not nR > rT Then
            .Play.Player = .Teams(.Poss).PassMatrix(i, 6)
            If .Teams(.Poss).PassMatrix(i, 7) = 2 Then
              .Play.ThisPlay = 4
              If .Play.PassLength = 5 Then
                If .Play.PlayNumber = 0 Then .Play.PlayNumber = 5
              End If
            Else
              .Play.ThisPlay = 3
              If .Play.PassLength = 5 Then
                If .Play.PlayNumber = 0 Then .Play.PlayNumber = 6
              End If

            End If
            Exit For
          End If
        Next

        If .Play.PassLength = 1 Then
          ' A fatigued pick at the shortest length is cleared, which pushes the search one length
          ' up.
          If fIsFatigued(.Poss, .Play.Player) Then .Play.Player = 0
        End If

        If .Play.Player > 0 Then
          ' A pick needs Yds(1) of at least 6 - PassLength: 4 at length 2, 1 at length 5.
          If .Players(.Poss).Players(.Play.Player).Rec.Yds(1) < (6 - .Play.PassLength) Then .Play.Player = 0
        End If

        If .Play.Player = 0 Then
          'Increase PassLength by 1
          .Play.PassLength += 1
          ' PlayNumber falls as PassLength rises, so their sum stays 11, as in the end-zone and
          ' forced Hail Mary pairs (7+4, 8+3, 9+2, 10+1).
          .Play.PlayNumber -= 1
          .Play.Player = 0
        End If
        'if no one then go one hight
      Loop


      'Check pass length vs original choice..
      If .Play.PassLength > 5 Then
        .Play.PassLength = .Play.PassLength
      End If

      'Used to switch? If so we add in randomness
      If OL < 4 And .Play.PassLength > OL Then
        ' Only a receiver pick that had to go past a short original length is reconsidered, either
        ' back to OL or to one above it.
        If .Play.ThisPlay = 3 Then
          Dim TempOL As Integer = .Play.PassLength
          IRN("PassSwitchLength")
          Dim SSwitch As Integer = fRand(2, 1)
          Select Case SSwitch
            Case 1
              'Can we use our OL 
              .Play.PassLength = OL
            Case 2
              'Need to go for length
              .Play.PassLength = OL + 1
          End Select
          If .Play.PassLength = 1 Then
            If fIsFatigued(.Poss, .Play.Player) Then .Play.PassLength = 2
          End If
          'recheck at this length
          Dim k As Boolean = False
          ' The kept player must still meet the Yds(1) rule at the new length; otherwise the
          ' length found by the loop is restored.
          If Not .Players(.Poss).Players(.Play.Player).Rec.Yds(1) < (6 - .Play.PassLength) Then k = True
          If Not k Then .Play.PassLength = TempOL
          ' Restores PlayNumber + PassLength = 11 after the switch.
          .Play.PlayNumber = 11 - .Play.PassLength
        End If
      End If

      If .Play.Player > 0 Then
        Dim k As Boolean

        If .Players(.Poss).Players(.Play.Player).Rec.Yds(1) < (6 - .Play.PassLength) Then k = True
      End If

      If .Players(.Poss).Players(.Play.Player).UID = 0 Then .Players(.Poss).Players(.Play.Player).UID = 0
    End With

  End Sub

  Public Sub AIPassTheBall()
    'If we pass, WR/TE/RB or so...
    Dim r As Integer
    Dim Receiver() As Long = New Long(24) {}
    Dim RecS As String = ""
    Dim x2 As Boolean
    Dim CurSit As Integer

    CurSit = GetSituation()

    With glGame(glGlobal.RTSGame)

      If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = False And .Play.GoForEZ = False Then
        GetPassLengthNew(False)
      End If

      If .Play.GoForEZ Then
        Select Case .YardLine
          Case Is > 94
            .Play.PlayNumber = 7
            .Play.PassLength = 4 'Vert
          Case Is > 89
            .Play.PlayNumber = 8
            .Play.PassLength = 3 'Short
          Case Is > 79
            .Play.PlayNumber = 9
            .Play.PassLength = 2 'RB
        End Select

      End If

      ' This runs after the end-zone block, so a forced Hail Mary overrides it.
      If .Play.ForceHM Then
        .Play.PlayNumber = 10
        .Play.PassLength = 1
      End If

      If .Teams(.Poss).AIOff Then
        SetPlayAction()
      End If

      .Play.Player = 0

      If .Play.PassLength = 0 Then
        .Play.PassLength = 0
      End If

      Do Until Not .Play.Player = 0
        'Put all the WRs and TEs in a select case(this way you can have more than 2 WRs)
        'That we can choose from, with weighted odds becasue you want to throw the ball
        'More to the better ones
        Dim i As Integer
        Receiver(0) = 0
        Dim rT As Integer = 0
        ' Cleared on each pass so the logged weights cover only the current length.
        RecS = ""
        For i = 1 To 24
          'Base Receiver #'s
          Receiver(i) = .Teams(.Poss).PassMatrix(i, .Play.PassLength)

          'If GB has RZ Px then we adjust RZ Rec
          If .YardLine > 79 And .Teams(.Poss).PassMatrix(i, 7) = 3 Then
            If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.RZRat <> 0 Then
              Select Case .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.RZPlus
                Case 0
                  Receiver(i) *= glOptions.RZRec
                Case 1
                  Receiver(i) *= glOptions.RZRecP
                Case 2
                  Receiver(i) *= glOptions.RZRecPP
              End Select
            End If
          End If

          If .YardLine < 50 And .Down = 1 And .Play.PassLength > 2 Then
            ' Halving can round a weight of 1 down to 0.
            If .Teams(.Poss).PassMatrix(i, 11) = 1 Then Receiver(i) /= 2
          End If
          If .ToGo < 15 And .Down > 2 Then
            If .Teams(.Poss).PassMatrix(i, 11) = 1 Then Receiver(i) *= 2
          End If

          Select Case .Teams(.Poss).PassMatrix(i, 7)
            Case 2
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.PRR = 1 And Not (glGame(glGlobal.RTSGame).Teams(1 - glGame(glGlobal.RTSGame).Poss).AIDef) And glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).AIOff Then
                'If resting increase rec chacne a bit
                Receiver(i) *= 1.25
                If glGame(glGlobal.RTSGame).Down = 3 Then Receiver(i) *= 1.5
              End If

              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).InjNew_Inj Then Receiver(i) = 0
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).UID = .Players(.Poss).Players(.QB(.Poss)).UID Then Receiver(i) = 0
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).RB.Pos = 0 And .Teams(.Poss).BB <> .Teams(.Poss).PassMatrix(i, 6) Then Receiver(i) = 0 'If Not in TE Position#
              If .Play.PlayNumber = 6 Then Receiver(i) = 0

              'Throwing it too shor/medmumrb
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.PCRL = -16 And .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.PCRS = -16 Then
                ' x2 lifts this exclusion once length 5 has failed.
                If Not x2 Then Receiver(i) = 0
              End If

              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).SeasonWR Then
                IRN("RB Season Flag")
                ' x2 also keeps season-flagged backs eligible after the length-5 fallback.
                If (fRand(8, 1) > 1) And Not x2 Then Receiver(i) = 0
              End If
            Case 3
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).InjNew_Inj Then Receiver(i) = 0
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).UID = .Players(.Poss).Players(.QB(.Poss)).UID Then Receiver(i) = 0
              If .Play.PlayNumber = 6 Then Receiver(i) /= 3

              If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary Then Receiver(i) *= 5

              'Throwing it too short...
              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.PCRL = -16 And .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).Rec.PCRS = -16 Then
                If Not x2 Then Receiver(i) = 0
              End If

              If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).SeasonWR Then
                IRN("Rec Season Flag")
                If (fRand(8, 1) > 1) And Not x2 Then Receiver(i) = 0
              End If
          End Select

          Receiver(0) += Receiver(i)
          RecS = RecS & Format(Receiver(i), "") & ":"
        Next

        If glGA(glGlobal.RTSGame).Quarter = 4 And CurSit = 6 Then
          For i = 1 To 24
            If .Teams(.Poss).PassMatrix(i, 7) = 3 Then
              IRN("AI Top Rec Adj")
              ' Only in the fourth quarter in situation 6, for the top WR, when a 1-100 draw falls
              ' within glOptions.WRRest and no rest was applied yet this play.
              If .Teams(.Poss).PassMatrix(i, 6) = .Teams(.Poss).TopWR And fRand(100, 1) <= glOptions.WRRest And .Play.WRRest = 0 Then
                'He is TopWR so we adjust...
                'This guy should be resting, so lets adjust only if his days rec>8 and TopWR
                r = .Players(.Poss).Players(.Teams(.Poss).PassMatrix(i, 6)).StatID
                If r > 0 Then
                  'He is playing and healthy for sure
                  If glGA(glGlobal.RTSGame).GAStats(r).Data(2) > 8 Then
                    ' Skipped when he holds the whole total, so the draw always has weight left;
                    ' Receiver(0) is reduced with the row to stay the sum of the rows.
                    If Not Receiver(0) = Receiver(i) Then
                      Receiver(0) -= Receiver(i)
                      Receiver(i) = 0
                      ' Blocks a second rest adjustment on later passes of the loop.
                      .Play.WRRest = -1
                    End If
                  End If
                End If
              End If
            End If
          Next
        End If

        IRN("AI Initial Receiver Nos= " & RecS)
        IRN("AI Initial Receiver")
        ' Cumulative draw: a row wins when the running total first reaches nR, so zero-weight rows
        ' are passed over.
        Dim nR As Long = fRand(Receiver(0), 1)
        rT = 0
        For i = 1 To 24
          rT += Receiver(i)
          If Not nR > rT Then
            .Play.Player = .Teams(.Poss).PassMatrix(i, 6)
            If .Teams(.Poss).PassMatrix(i, 7) = 2 Then
              .Play.ThisPlay = 4
              If .Play.PassLength = 5 Then
                If .Play.PlayNumber = 0 Then .Play.PlayNumber = 5
              End If
            Else
              .Play.ThisPlay = 3
              If .Play.PassLength = 5 Then
                If .Play.PlayNumber = 0 Then .Play.PlayNumber = 6
              End If

            End If
            Exit For
          End If
        Next

        If .Play.PassLength = 1 Then
          If fIsFatigued(.Poss, .Play.Player) Then .Play.Player = 0
        End If

        'Ok, we need to be sure we haven't gotten too high, we need to stay w/in like 6y of our pas dist/length
        If .Play.Player > 0 Then
          ' A pick needs Yds(1) of at least 6 - PassLength; failing clears it and the loop tries
          ' again.
          If .Players(.Poss).Players(.Play.Player).Rec.Yds(1) < (6 - .Play.PassLength) Then .Play.Player = 0
        End If

        If .Play.Player = 0 And .Play.PassLength = 5 Then
          ' Nobody qualified even at the longest length, so x2 relaxes the PCRL/PCRS and
          ' season-flag exclusions for the next pass at length 5.
          x2 = True
        End If

        If .Play.Player = 0 And .Play.PassLength < 5 Then
          'Increase PassLength by 1
          .Play.PassLength += 1
          ' PlayNumber drops as PassLength rises, keeping their sum at 11.
          .Play.PlayNumber -= 1
          .Play.Player = 0
        End If
        'if no one then go one hight
      Loop

      If .Players(.Poss).Players(.Play.Player).Resting > 0 Then .Players(.Poss).Players(.Play.Player).Resting = -.Players(.Poss).Players(.Play.Player).Resting
      If .Players(.Poss).Players(.Play.Player).UID = 0 Then .Players(.Poss).Players(.Play.Player).UID = 0
    End With

  End Sub

End Module
