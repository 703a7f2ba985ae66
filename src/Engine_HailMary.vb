' Resolves a Hail Mary pass for the game chosen by glGlobal.RTSGame. HailMary flags the current
' play-by-play entry, shows down and distance, sets and announces the defense, then rolls the dice
' and branches on Dice(1). Values 1 and 2 lead to CompletePass, a middle band to IncompletePass,
' 90 to Scramble and 91 to 93 to Sack. Every other value ends in Interception or IncompletePass,
' depending on the quarter. Before their result routine runs, the pass branches store the
' receiver's UID, the quarterback's UID and the play number in the same PBP entry.
Imports System.Math

Module Engine_HailMary


    Public Sub HailMary()

        With glGame(glGlobal.RTSGame)

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True

            ShowDD()

            GetDefense()
            CommDefense()

            ShowComm("Snap\Snap", "Pass", "", False, False)
            glGlobal.RollDiceTitle = "Hail Mary"
            RollDice()
            ShowDice("HM", False)

            ' ReturnYds is cleared so outcomes that set no gain start from zero.
            .Play.ReturnYds = 0

            ' Values 3 and 4 match no listed case and fall to Case Else, as do values above 93.
            Select Case .Dice(1)

                ' COMPLETION (Incomplete if DROP)
                Case Is = 1

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False

                    ' COMPLETION - Force TD in Bounds out of End Zone Plus 
                    .Play.ReturnYds = 100 - .YardLine
                    ' The gain equals the distance to the goal line, e.g. from YardLine 65 it is
                    ' 35 yards; PassCatch takes the same value before CompletePass.
                    .PassCatch = .Play.ReturnYds
                    CompletePass(False, 0, 0, False)

                    ' DROP
                Case Is = 2

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber


                    ' This branch also ends in CompletePass, with a gain of 40 plus twice Dice(3),
                    ' e.g. Dice(3) of 5 gives 50 yards.
                    .Play.ReturnYds = 40 + .Dice(3) * 2
                    .PassCatch = .Play.ReturnYds
                    CompletePass(False, 0, 0, False)

                    ' FLAG
                Case 5 To 9

                    ' A flag comes only when Dice(2) is 1: odd Dice(3) gives penalty 6 against the
                    ' team in possession, even gives penalty 5 against the defense, and the pass
                    ' is still incomplete.
                    If .Dice(2) = 1 Then
                        .Play.NoPens += 1
                        .Play.FlagDown = True

                        If .Dice(3) Mod 2 = 1 Then
                            .Play.PenNo = 6
                            .Play.PenTeam = .Poss
                        Else
                            .Play.PenNo = 5
                            .Play.PenTeam = 1 - .Poss
                        End If
                    End If

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber

                    IncompletePass(False)

                    ' INCOMPLETE
                Case 10 To 89

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber

                    IncompletePass(False)

                ' Scramble and Sack run without first storing player, quarterback or play number
                ' in the PBP entry.
                Case 90     ' SCRAMBLE
                    Scramble(False)

                Case 91 To 93    ' SACK
                    Sack(False)


                Case Else

                    ' In the second quarter these rolls become interceptions; in any other quarter
                    ' they are incomplete passes.
                    If glGA(glGlobal.RTSGame).Quarter = 2 Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                        Interception(False)

                    Else
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False

                        IncompletePass(False)
                    End If

            End Select
        End With
    End Sub

End Module
