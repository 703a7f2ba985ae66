Imports Second_and_Ten.Globals
Partial Module Engine_Pass_SecRec

    'New version as of 5.20
    Public Sub GetSecondaryReceiverNew(Optional ByVal sHurr As Boolean = False)


        Dim bHold(20) As Integer
        Dim bRoll(20) As Integer
        Dim bHold2 As Integer
        Dim bRoll2(20) As Integer
        Dim bHold3 As Integer
        Dim bColNo As Integer
        Dim bRollY As Integer
        Dim tHold(24) As Integer
        Dim bDone As Boolean
        Dim bHold4 As Integer
        Dim tPL As Integer
        Dim dver As String = ""
        Dim bCPR As Integer
        Dim tPP As Integer

        With glGame(glGlobal.RTSGame)

            'Hang on, need to trace thru the primary receiver's pattern...
            bHold4 = .Play.ThisPlay

            'Before we begin, let's do the secondary receiver routine here...4.01
            IRN("Sec Rec")

            'Roll the column number....chart is 0-9
            bColNo = fRand(10, 1) - 1

            ' These are saved so the primary receiver can be restored if the search fails.
            tPL = .Play.Player
            tPP = .Play.PassLength
            bCPR = .Play.ThisPlay

            'Since this subroutine only looks for Secondary Receivers,
            'The Player is now set to 0
            .Play.Player = 0

            'Here, we look at bColNo, the secondary receiver number
            Select Case bColNo

                ' Columns 0-2 keep the current length. Columns 6-9 change it only when MMLDiff
                ' clears the threshold: MMLDiff 6 moves column 7 to length 5 but leaves column 8
                ' alone.
                Case 3
                    .Play.PassLength = 1
                Case 4
                    .Play.PassLength = 2
                Case 5
                    .Play.PassLength = 3
                Case 6
                    'Break Tie.
                    If .Teams(.Poss).MMLDiff > 3 Then
                        .Play.PassLength = 4
                    End If
                Case 7
                    'Break Tie(t)
                    If .Teams(.Poss).MMLDiff > 5 Then
                        .Play.PassLength = 5
                    End If
                Case 8
                    'Break Tie(t)
                    If .Teams(.Poss).MMLDiff > 7 Then
                        .Play.PassLength = 5
                    End If
                Case 9
                    'Break Tie(t)
                    If .Teams(.Poss).MMLDiff > 9 Then
                        .Play.PassLength = 5
                    End If
            End Select

            If .SDOffense Then
                ' These Ifs run in sequence, so length 1 climbs to 3 and then to 5. Length 2 ends
                ' at 4 and length 3 ends at 5.
                If .Play.PassLength = 1 Then .Play.PassLength = 3
                If .Play.PassLength = 2 Then .Play.PassLength = 4
                If .Play.PassLength = 3 Then .Play.PassLength = 5
            End If

            'Near the End Zone, we can't go that short
            If .Play.PassLength = 1 And .YardLine > 70 Then .Play.PassLength = 2
            ' Because of the same cascade, past the 90 both lengths 1 and 2 end at 3. Past the 70,
            ' length 1 becomes 2.
            If .Play.PassLength = 2 And .YardLine > 90 Then .Play.PassLength = 3

            'Put new Column or row for the Receiver
            .Play.PlayNumber = 11 - .Play.PassLength

            bDone = False
            Do

                ' This is a weighted draw over the 24 PassMatrix rows. The weight comes from the
                ' column for the current length, column 6 holds the player index and column 7 the
                ' type (3 for WR/TE, 2 for RB). Rows of other types keep their weight.
                tHold(0) = 0

                'get total
                For bHold2 = 1 To 24 'the max row number
                    tHold(bHold2) = .Teams(.Poss).PassMatrix(bHold2, .Play.PassLength)

                    'Is it a RB or an Eligible WR/TE?
                    If .Teams(.Poss).PassMatrix(bHold2, 7) = 3 Then
                        'WR/TE - make sure they are on the auto picked list
                        If Not .Players(.Poss).Players(.Teams(.Poss).PassMatrix(bHold2, 6)).PickedRec Then tHold(bHold2) = 0

                        'Make sure the player isn't the QB
                        If .Players(.Poss).Players(.Teams(.Poss).PassMatrix(bHold2, 6)).UID = .Players(.Poss).Players(.QB(.Poss)).UID Then tHold(bHold2) = 0

                        'Covered players get a quarter of the chance
                        If .Defense.DC(1) = .Teams(.Poss).PassMatrix(bHold2, 6) Then
                            ' CInt rounds halves to even, so a weight of 10 becomes 2 and 14
                            ' becomes 4. A player matching both DC(1) and DC(2) is quartered
                            ' twice.
                            tHold(bHold2) = CInt(tHold(bHold2) / 4)

                            'He cant be a secondary receiver if he is deep in a TRP play
                            If .Defense.TRP Then tHold(bHold2) = 0

                        End If
                        If .Defense.DC(2) = .Teams(.Poss).PassMatrix(bHold2, 6) Then tHold(bHold2) = CInt(tHold(bHold2) / 4)

                        ' In a hurry the primary receiver is left out, matched by his play type (3
                        ' for WR/TE, 4 for RB).
                        If sHurr Then
                            If bHold4 = 3 Then
                                If tPL = .Teams(.Poss).PassMatrix(bHold2, 6) Then
                                    tHold(bHold2) = 0
                                End If
                            End If
                        End If

                    End If

                    '5.17
                    If .Teams(.Poss).PassMatrix(bHold2, 7) = 2 Then
                        'If this player is not Auto Pick to become an RB on secondary receivers, set to 0..
                        If Not .Players(.Poss).Players(.Teams(.Poss).PassMatrix(bHold2, 6)).PickedRB Then tHold(bHold2) = 0
                        If sHurr Then
                            If bHold4 = 4 Then
                                If tPL = .Teams(.Poss).PassMatrix(bHold2, 6) Then
                                    tHold(bHold2) = 0
                                End If
                            End If
                        End If
                    End If

                    '8-27-13
                    '5.241
                    If .Play.PassLength = 5 And bHold4 = 3 Then
                        ' tHold(0) is the running total so far, so a WR/TE row is zeroed once any
                        ' earlier row has carried weight. Only WR/TE rows reached before that
                        ' point stay in.
                        If .Teams(.Poss).PassMatrix(bHold2, 7) = 3 And tHold(0) <> 0 Then
                            tHold(bHold2) = 0
                        End If
                    End If

                    tHold(0) = tHold(0) + tHold(bHold2)

                    dver = dver + Format(tHold(bHold2), "") + ":"

                Next bHold2
                dver = ""

                IRN("Sec rec Who")
                bRollY = fRand(tHold(0), 1)

                bHold3 = 0

                '7.08 the loop is now...
                If tHold(0) > 0 Then
                    ' This is a cumulative walk: weights 0, 5, 3 with a roll of 6 pick the third
                    ' row (5 < 6 <= 8). Zero-weight rows can never be picked, and when the total
                    ' is 0 no pick is made.
                    For bHold2 = 1 To 24

                        'Add it to the total...
                        bHold3 = bHold3 + tHold(bHold2)

                        'If dice is less than or equal to total, use the current player

                        If bRollY <= bHold3 Then

                            .Play.Player = .Teams(.Poss).PassMatrix(bHold2, 6)

                            'Set the play to the secondary receiver...
                            If .Teams(.Poss).PassMatrix(bHold2, 7) = 2 Then 'the player type is RB
                                .Play.ThisPlay = 4
                            Else
                                'it's a WR/TE
                                .Play.ThisPlay = 3
                            End If

                            Exit For
                        End If


                    Next bHold2
                End If

                ' Picking the primary receiver again restores his original pass length.
                If .Play.ThisPlay = bHold4 Then
                    If .Play.Player = tPL Then
                        .Play.PassLength = tPP
                        .Play.PlayNumber = 11 - .Play.PassLength
                    End If
                End If


                'The last thing we do is verify that we can actually throw to the secondary receiver
                'If not ok...we go to the next pass length.
                If .Play.Player > 0 Then
                    ' The receiver must have Rec.Yds(1) of at least 6 - PassLength, which is 4 for
                    ' length 2. Otherwise the next longer length is tried.
                    If .Players(.Poss).Players(.Play.Player).Rec.Yds(1) >= 6 - .Play.PassLength Then

                        bDone = True
                        If .Play.PassLength = 5 Then .Play.PlayNumber = 6

                    End If
                End If
                If Not bDone Then
                    .Play.PassLength = .Play.PassLength + 1
                    ' When no acceptable receiver is found up to length 5, the primary receiver,
                    ' pass length and play type are restored.
                    If .Play.PassLength = 6 Then
                        .Play.Player = tPL
                        .Play.PassLength = tPP

                        .Play.PlayNumber = 11 - .Play.PassLength

                        .Play.ThisPlay = bCPR

                        bDone = True
                    End If
                End If
            Loop Until bDone

            ' A WR/TE at length 5 is moved to length 4 with play number 7. An RB stays at length 5
            ' with play number 5.
            If .Play.PassLength = 5 Then
                If .Play.ThisPlay = 3 Then
                    'Go to Pass 4 Routine
                    .Play.PassLength = 4
                    .Play.PlayNumber = 7
                Else
                    .Play.PlayNumber = 5
                End If
            End If

        End With

    End Sub

    Public Sub GetSecondaryReceiver0(ByVal sD1 As Integer)

        Dim bHold(20) As Integer
        Dim bRoll(20) As Integer
        Dim bHold2 As Integer
        Dim bRoll2(20) As Integer
        Dim bHold3 As Integer
        Dim bRollY As Integer
        Dim tHold(24) As Integer
        Dim bDone As Boolean
        Dim dver As String = ""
        Dim bCPR As Integer
        Dim tPP As Integer
        Dim bPN As Integer
        Dim bCPL As Integer
        Dim bCPPL As Integer

        With glGame(glGlobal.RTSGame)

            'Save the current play...
            bCPR = .Play.ThisPlay
            ' These are saved so the original receiver and pass length can be put back.
            bCPL = .Play.Player
            bCPPL = .Play.PassLength
            tPP = .Play.ThisPlay
            bPN = .Play.PlayNumber

            'Since this subroutine only looks for Secondary Receivers,
            'The Player is now set to 0
            .Play.Player = 0

            ' Values of 61-80 hand the choice back to AIPassTheBallSwitch and leave. Every other
            ' value, not just 1-60, continues with the current pass length.
            Select Case sD1

                Case 1 To 60
                    'no change here
                Case 61 To 80
                    'Go to the pass routine and try again
                    AIPassTheBallSwitch()

                    'That's if the Player and the play are the same...we put it back...
                    If .Play.Player = bCPL And .Play.ThisPlay = bCPR Then
                        ' If that re-pick lands on the same player and play type, the original
                        ' length and play number are put back.
                        .Play.PassLength = bCPPL
                        .Play.PlayNumber = bPN
                    End If
                    Exit Sub
                Case Else

            End Select

            'Put new Column or row for the Receiver
            .Play.PlayNumber = 11 - .Play.PassLength

            bDone = False
            Do

                tHold(0) = 0

                'get total
                For bHold2 = 1 To 24 'the max row number
                    tHold(bHold2) = .Teams(.Poss).PassMatrix(bHold2, .Play.PassLength)

                    'Is it a RB or an Eligible WR/TE?
                    If .Teams(.Poss).PassMatrix(bHold2, 7) = 3 Then
                        'WR/TE - make sure they are on the auto picked list
                        If Not .Players(.Poss).Players(.Teams(.Poss).PassMatrix(bHold2, 6)).PickedRec Then tHold(bHold2) = 0

                        'Covered players get a quarter of the chance
                        If .Defense.DC(1) = .Teams(.Poss).PassMatrix(bHold2, 6) Then
                            tHold(bHold2) = CInt(tHold(bHold2) / 4)

                            'He cant be a secondary receiver if he is deep in a TRP play
                            If .Defense.TRP Then tHold(bHold2) = 0

                        End If
                        If .Defense.DC(2) = .Teams(.Poss).PassMatrix(bHold2, 6) Then tHold(bHold2) = CInt(tHold(bHold2) / 4)

                        'Can't throw to the primary receiver
                        If bCPR = 3 Then
                            ' Here the primary receiver is zeroed whenever the primary play type
                            ' matches his row type, with or without a hurry.
                            If bCPL = .Teams(.Poss).PassMatrix(bHold2, 6) Then tHold(bHold2) = 0

                        End If

                    End If

                    '5.17
                    If .Teams(.Poss).PassMatrix(bHold2, 7) = 2 Then
                        'If this player is not Auto Pick to become an RB on secondary receivers, set to 0..
                        If Not .Players(.Poss).Players(.Teams(.Poss).PassMatrix(bHold2, 6)).PickedRB Then tHold(bHold2) = 0

                        'Can't throw to the primary receiver
                        If bCPR = 4 Then
                            If bCPL = .Teams(.Poss).PassMatrix(bHold2, 6) Then tHold(bHold2) = 0
                        End If
                    End If

                    tHold(0) = tHold(0) + tHold(bHold2)

                    dver = dver + Format(tHold(bHold2), "") + ":"

                Next bHold2
                dver = ""

                IRN("Sec rec Who")

                bRollY = fRand(tHold(0), 1)
                bHold3 = 0

                '7.08 the loop is now...
                If tHold(0) > 0 Then
                    For bHold2 = 1 To 24

                        'Add it to the total...
                        bHold3 = bHold3 + tHold(bHold2)

                        'If dice is less than or equal to total, use the current player

                        If bRollY <= bHold3 Then

                            .Play.Player = .Teams(.Poss).PassMatrix(bHold2, 6)

                            'Set the play to the secondary receiver...
                            If .Teams(.Poss).PassMatrix(bHold2, 7) = 2 Then 'the player type is RB
                                .Play.ThisPlay = 4
                            Else
                                'it's a WR/TE
                                .Play.ThisPlay = 3
                            End If

                            Exit For
                        End If


                    Next bHold2
                End If

                If .Play.Player > 0 Then
                    'Here we need to verify that selected player can recieve at length active pass
                    If .Players(.Poss).Players(.Play.Player).Rec.Yds(1) >= 6 - .Play.PassLength Then

                        bDone = True
                        If .Play.PassLength = 5 Then .Play.PlayNumber = 6

                    End If
                End If
                If Not bDone Then
                    .Play.PassLength = .Play.PassLength + 1
                    ' When no receiver is found through length 5, the original receiver, length
                    ' and play type are restored.
                    If .Play.PassLength = 6 Then
                        .Play.Player = bCPL
                        .Play.PassLength = bCPPL

                        .Play.PlayNumber = 11 - .Play.PassLength

                        .Play.ThisPlay = tPP

                        bDone = True
                    End If
                End If
            Loop Until bDone

            ' Length 5 drops to 4 only when it was reached by stepping up, so a primary length of
            ' 5 stays at 5. An RB at length 5 uses play number 5.
            If .Play.PassLength = 5 And Not bCPPL = 5 Then
                If .Play.ThisPlay = 3 Then
                    'Go to Pass 4 Routine
                    .Play.PassLength = 4
                    .Play.PlayNumber = 7
                End If
            End If

            If .Play.PassLength = 5 Then
                If .Play.ThisPlay = 4 Then
                    .Play.PlayNumber = 5
                End If
            End If

        End With

    End Sub


End Module
