''' <summary>
''' Resolves sneak and kneel plays on the shared game record glGame(glGlobal.RTSGame) and writes
''' matching play-by-play entries into glGA. RunTheBallSneak takes the quarterback's sneak rating,
''' worsened by called-run usage, and a dice-chosen row shifted by defense, key, team run defense
''' and tight-end count. It turns these into yards from fixed per-row strings, then applies field
''' position, scoring, fumbles and commentary before FinishPlay. Kneel applies a fixed loss with no
''' dice. Both clamp the gain so the yard line stays within 0..100 and flag a safety at 0.
''' </summary>
Module Engine_Run_QBStuff

#Region "SNEAK"
    Public Sub RunTheBallSneak()
        Dim sDice As Integer, bOrRat As Boolean, sRBUse As Integer, sRBStLn As Integer, sRow As Integer, sQB As Integer
        Dim sYardsTot As Integer, sTheRow As Integer
        Dim sLine As Integer, sRating As Integer, sOrigLine As Integer
        Dim bUse As Boolean, XTEND As String = "", iCharLoop As Integer, sLessCount As Integer
        Dim sDiceB As Integer, sDiceA As Integer, bDefAdj As Boolean, bDefKey As Boolean, sUTDef As Integer
        Dim sTemp As Integer, sTended As Integer, bScreen As Boolean, sDiceC As Integer


        With glGame(glGlobal.RTSGame)
            sQB = .QB(.Poss)

            Call ShowDD()

            ' Play code 12 marks a sneak in the play-by-play entry.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 12

            sRating = .Players(.Poss).Players(.QB(.Poss)).QBRB.Sneak 'QBSneak

            ' Usage is CalledRuns minus RB.RPG, floored at 0, and each extra run moves the rating
            ' one letter toward E; for example, RPG 2 and CalledRuns 4 give +2, so B becomes D.
            sRBUse = 0 - .Players(.Poss).Players(.QB(.Poss)).RB.RPG + .Players(.Poss).Players(.QB(.Poss)).CalledRuns

            glGlobal.DiceLines(1) = "Rat: " & Format(Chr(64 + sRating))

            If sRBUse < 0 Then sRBUse = 0
            ' A zero rating is treated as E.
            If sRating = 0 Then sRating = 5

            XTEND = "Rating=" & Mid("A B C D E", 1 + ((sRating - 1) * 2), 2)

            sRating += sRBUse
            If sRating > 5 Then sRating = 5

            If sRBUse > 0 Then
                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +" & Format(sRBUse) & "(Usage)"
                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " = " & Format(Chr(64 + sRating))
            End If

            XTEND = "Adjusted Rating=" & Mid("A B C D E", 1 + ((sRating - 1) * 2), 2)

            XTEND = ""

            glGlobal.RollDiceTitle = "Snk"
            RollDice()
            ShowDice("Snk")

            sDice = .Dice(1)
            sDiceA = .Dice(2)
            sDiceB = .Dice(3)

            GetDefense()
            CommDefense()

            .Play.PlayType = 10

            ' A delay ends the play before the penalty roll and before any yards are applied.
            If .Delay Then
                Comm_Show.ShowComm("Snap\Snap", "Delay")

                GetPenalty(2)

                Exit Sub
            End If

            ' A penalty is checked when either test option is on, or when the second die is 1 and
            ' the last digit of the first die is at most PenCheck.
            If glUserOpt.Test_PenRun Or glUserOpt.Test_PenDefHold Or (sDiceA = 1 And sDice Mod 10 <= .PenCheck) Then GetPenalty(1)

            If .Play.NoPlay Then Exit Sub

            Comm_Show.ShowComm("Snap\Snap", "Sneak")

            .Play.ReturnYds = 0
            ' A second die of 0 is what later allows a fumble.
            If sDiceA = 0 Then bScreen = True

            sLessCount = 0

            ' The row is the first multiple of ten that is at least sDice, so 35 gives row 4, and
            ' anything above 90 keeps row 10.
            sTheRow = 10
            For sRow = 1 To 9
                If sDice <= Val(Mid("102030405060708090", 1 + ((sRow - 1) * 2), 2)) Then
                    sTheRow = sRow
                    Exit For
                End If
            Next

            glGlobal.DiceLines(2) = "Line: " & Format(sTheRow)

            ' A positive sLessCount moves down the table toward rows with fewer yards; a negative
            ' one moves up.
            Select Case .Defense.DDefense
                Case 2, 10, 12
                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +1 (Def)"
                    bDefAdj = True

                    XTEND = "Def (DN1) "

                    sLessCount = 1
                Case 1
                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +2 (Def)"
                    bDefAdj = True

                    XTEND = "Def (DN2) "

                    sLessCount = 2
                Case 4
                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -1 (Def)"
                    bDefAdj = True

                    XTEND = "Def (UP1) "

                    sLessCount = -1
                Case 3
            End Select

            If .Defense.RunKey = .QB(.Poss) Then bDefKey = True

            If bDefKey Then
                sLessCount += 1
                XTEND = XTEND & "Keyed (DN1) "
                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +1 (Key)"
                bDefAdj = True
            End If

            ' Case order matters here: -6 matches only the first case (+2), -3 gives +1, 3 gives
            ' -1, 6 gives -2, and values from -1 to 1 change nothing.
            sUTDef = fRoundMe0(.Teams(1 - .Poss).Ratings.RunDef)

            Select Case sUTDef
                Case Is <= -5
                    sLessCount = sLessCount + 2
                    XTEND = XTEND & "TDef (DN2) "
                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +2 (TDef)"
                    bDefAdj = True
                Case Is <= -2
                    XTEND = XTEND & "TDef (DN1) "
                    sLessCount = sLessCount + 1
                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +1 (TDef)"
                    bDefAdj = True
                Case Is >= 5
                    XTEND = XTEND & "TDef (UP2) "
                    sLessCount = sLessCount - 2
                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -2 (TDef)"
                    bDefAdj = True
                Case Is >= 2
                    XTEND = XTEND & "TDef (UP1) "
                    sLessCount = sLessCount - 1
                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -1 (TDef)"
                    bDefAdj = True
            End Select


            ' The tight-end penalty applies only when neither Y50 nor Navy is set: none gives +2
            ' and one gives +1.
            If Not .Teams(.Poss).Y50 Then

                If .Formation(.Poss, 2) = 0 And Not .Teams(.Poss).Navy Then
                    sLessCount = sLessCount + 2
                    XTEND = XTEND & "0TE (DN2) "
                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +2 (0TE)"
                    bDefAdj = True
                End If

                If .Formation(.Poss, 2) = 1 And Not .Teams(.Poss).Navy Then
                    sLessCount = sLessCount + 1
                    XTEND = XTEND & "1TE (DN1) "
                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +1 (1TE)"
                    bDefAdj = True
                End If
            End If

            XTEND = XTEND & "Total Adj="
            If sLessCount = 0 Then
                XTEND = XTEND & "NC"
            ElseIf sLessCount < 0 Then
                XTEND = XTEND & "UP" & Format(-sLessCount)
            Else
                XTEND = XTEND & "DN" & Format(sLessCount)
            End If

            sTheRow = sTheRow + sLessCount

            ' The row is clamped to 1..13, the rows the yard strings cover.
            If sTheRow < 1 Then sTheRow = 1
            If sTheRow > 13 Then sTheRow = 13

            If bDefAdj Then glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " = " & Format(sTheRow)

            ' Each string holds two characters per rating, with rating r starting at 1 + (r - 1) *
            ' 2, and Val reads "-1" as -1; for example, row 9 at rating 4 reads "-1". Rows 1 and 2
            ' add the third die for the best ratings.
            Select Case sTheRow
                Case 1
                    .Play.ReturnYds = Val(Mid("0101020201", 1 + ((sRating - 1) * 2), 2))

                    If sRating < 3 Then .Play.ReturnYds = .Play.ReturnYds + sDiceB
                Case 2
                    .Play.ReturnYds = Val(Mid("0102020101", 1 + ((sRating - 1) * 2), 2))

                    If sRating = 1 Then .Play.ReturnYds = .Play.ReturnYds + sDiceB
                Case 3
                    .Play.ReturnYds = Val(Mid("0202010101", 1 + ((sRating - 1) * 2), 2))
                Case 4
                    .Play.ReturnYds = Val(Mid("0201010101", 1 + ((sRating - 1) * 2), 2))
                Case 5
                    .Play.ReturnYds = Val(Mid("0101010101", 1 + ((sRating - 1) * 2), 2))
                Case 6
                    .Play.ReturnYds = Val(Mid("0101010101", 1 + ((sRating - 1) * 2), 2))
                Case 7
                    .Play.ReturnYds = Val(Mid("01010101-1", 1 + ((sRating - 1) * 2), 2))
                Case 8
                    .Play.ReturnYds = Val(Mid("01010100-1", 1 + ((sRating - 1) * 2), 2))
                Case 9
                    .Play.ReturnYds = Val(Mid("010100-1-1", 1 + ((sRating - 1) * 2), 2))
                Case 10
                    .Play.ReturnYds = Val(Mid("0100-1-1-1", 1 + ((sRating - 1) * 2), 2))
                Case 11
                    .Play.ReturnYds = Val(Mid("00-1-1-2-2", 1 + ((sRating - 1) * 2), 2))
                Case 12
                    .Play.ReturnYds = Val(Mid("-1-2-2-2-2", 1 + ((sRating - 1) * 2), 2))
                Case 13
                    .Play.ReturnYds = Val(Mid("-2-2-2-2-2", 1 + ((sRating - 1) * 2), 2))
            End Select

            ' This uses the same goal-line clamp as other runs, so a loss from the 1 ends at 0.
            If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
            If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = -.YardLine
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
            .YardLine = .YardLine + .Play.ReturnYds

            If .YardLine >= 100 Then
                If .Play.NeedXP Then
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PT2Player = .Players(.Poss).Players(.Play.Player).UID

                    .Play.Good = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                Else
                    .Play.TD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True

                    .Play.RushTD = True
                    If Not .Play.FlagDown Then CheckExcessive()
                End If
            End If

            ' The safety check is separate from the goal-line branch, so it runs whether or not a
            ' score was flagged.
            If .YardLine < 1 Then .Play.SAF = True : glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True

            GetTackle()

            ' PlayType is set to 10 again after GetTackle.
            .Play.PlayType = 10

            ' The fumble check needs the second die to be 0 and the play to end in bounds without
            ' a score.
            If Not .Play.TD And Not .Play.SAF And Not .Play.OB And bScreen Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.QB(.Poss)).UID
                .Play.NoShowFumble = True

                Engine_Fumble.FumbleIt()
            End If


            ' When no fumble was recorded, a dummy fumble happens if
            ' fRand(glOptions.DummyFumbleNo, 1) returns 1; otherwise the sneak commentary is
            ' shown.
            If Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble Then
                If Not .Play.TD And Not .Play.SAF And Not .Play.NeedXP And Not .Play.OB And bScreen Then
                    Call IRN("Sneak-Dummy Fumble")

                    If fRand(glOptions.DummyFumbleNo, 1) = 1 Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.QB(.Poss)).UID

                        DummyFumbleNo()
                    Else
                        CommSneak()
                    End If
                Else
                    CommSneak()
                End If
            End If

            ' FinishPlay is skipped while a flag is down.
            If Not .Play.FlagDown Then Call FinishPlay()
        End With
    End Sub
#End Region

#Region "KNEEL"
    ''' <summary>
    ''' Kneel needs no dice: it records play code 13 and a loss of 1 yard, or 2 under college rules.
    ''' The same clamp applies, so kneeling at YardLine 1 ends at 0 and flags a safety.
    ''' </summary>
    Public Sub Kneel()
        With glGame(glGlobal.RTSGame)
            Call ShowDD()

            Comm_Show.ShowComm("Other\Kneel", "Kneel")

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 13
            .Play.ReturnYds = -1
            If glUserOpt.College Then .Play.ReturnYds = -2
            If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
            If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = -.YardLine
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

            .YardLine = .YardLine + .Play.ReturnYds

            If .YardLine < 1 Then .Play.SAF = True : glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True

            .Play.PlayType = 10

            If Not .Play.FlagDown Then Call FinishPlay()
        End With
    End Sub
#End Region

End Module
