''' <summary>
''' Rolls a percentile die to pick an unusual punt outcome and applies it to the shared game object
''' `glGame(glGlobal.RTSGame)` and its play-by-play entry. Rolls of 1–40 (bad snap), a fake punt
''' inside 41–60, and 71–80 (block) resolve the play inside this function and return True. Every
''' other roll returns False, and `cGame.UP` holds an outcome code for the caller to act on.
''' </summary>
Module UP_Punt
    Public Function fUPPunt() As Boolean
        Dim lRet As Integer
        Dim lReturn As Boolean = False
        Dim lTemp As Integer
        Dim lTemp2 As Integer
        Dim cGame As c_Game
        Dim lRableDown As Boolean
        Dim lPlayer As Integer
        Dim lSituation As Integer

        cGame = glGame(glGlobal.RTSGame)

        glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).UP = True
        glGlobal.RollDiceTitle = "UP-Punt"
        ' `RollDice` refreshes `cGame.Dice`, and `Dice(1)` is matched against ranges that together
        ' cover 1 to 100.
        RollDice()

        lRet = cGame.Dice(1)


        If lRet >= 1 And lRet <= 40 Then
            lReturn = True

            cGame.UP = 1
            glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).FumbledSnap = True
            glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).Player = _
                    cGame.Players(cGame.Poss).Players(cGame.Punt(cGame.Poss)).UID

            ' The ball goes back 20 plus `Dice(3)` yards but never past yard line -10. For
            ' example, `YardLine` 12 and `Dice(3)` 5 give -25, which is clamped to -22, so
            ' `YardLine` ends at -10.
            cGame.Play.ReturnYds = -20 - cGame.Dice(3)
            If cGame.YardLine + cGame.Play.ReturnYds <= -10 Then
                cGame.Play.ReturnYds = -10 - cGame.YardLine
            End If
            cGame.YardLine = cGame.YardLine + cGame.Play.ReturnYds
            cGame.Play.FumbleYdsByOrig = cGame.Play.ReturnYds
            glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).UP = True
            glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).FumblePlayer = _
                cGame.Players(cGame.Poss).Players(cGame.Teams(cGame.Poss).Center).UID

            ' At -10 or below the snap becomes a safety. The scoring team is the other side of the
            ' 0/1 `Poss` index, and the recorded yards run from the original line back to -10.
            If cGame.YardLine <= -10 Then
                ShowComm("UP\Snap", "SnapOverPunterHeadSAF", "", False, False)
                glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).FumbleSaf = True
                glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).FumbleTeam = cGame.Poss
                cGame.Play.SAF = True
                glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).SAF = True
                cGame.ScoringPts = 9
                cGame.ScoringUID = 0
                cGame.ScoringTeam = 1 - cGame.Poss
                glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).Yards = _
                    0 - cGame.Play.OriginalYardLine - 10
            Else
                ShowComm("UP\Snap", "SnapOverPunterHead", "", False, False)
                ' When the ball lands in the end zone, the recorded yards stop at the goal line.
                ' For example, `YardLine` -4 with `ReturnYds` -20 records -16.
                If cGame.YardLine < 1 Then
                    ShowComm("UP\Snap", "SnapOverPunterHeadScrambleEZ", "", False, False)
                Else
                    ShowComm("UP\Snap", "SnapOverPunterHeadScramble", "", False, False)
                End If
                If cGame.YardLine < 1 Then
                    cGame.Play.ReturnYds = cGame.Play.ReturnYds - cGame.YardLine
                End If
                glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).Yards = cGame.Play.ReturnYds
                ' `ReturnYds` is cleared and the fumble commentary is suppressed, because the
                ' scramble text above has already described the loose ball before `FumbleIt`
                ' decides possession.
                cGame.Play.ReturnYds = 0
                cGame.Play.NoShowFumble = True
                FumbleIt(False, False, True, False, False, False, False)
            End If
            FinishPlay(False)

        ElseIf lRet >= 41 And lRet <= 60 Then
            lRableDown = False

            lSituation = GetSituation()

            ' A fake punt is only tried past the 40 when `AIOff` is set and `GetSituation` is
            ' below 3.
            If cGame.YardLine > 40 And cGame.Teams(cGame.Poss).AIOff = True Then
                If lSituation < 3 Then
                    lRet = 0
                    lTemp2 = cGame.Players(cGame.Poss).Players(cGame.Play.Player).UID
                    ' `lRet` is reused to hold the first back slot whose player is uninjured, is
                    ' not the current player, and has `Rec.CPG` above zero.
                    For lPlayer = 1 To cGame.Formation(cGame.Poss, 1)
                        'this loop finds receiver
                        If cGame.RB(cGame.Poss, lPlayer) <> 0 And _
                                cGame.Players(cGame.Poss).Players(cGame.RB(cGame.Poss, lPlayer)).InjNew_Inj = False Then
                            If cGame.Players(cGame.Poss).Players(cGame.RB(cGame.Poss, lPlayer)).UID <> lTemp2 Then
                                If cGame.Players(cGame.Poss).Players(cGame.RB(cGame.Poss, lPlayer)).Rec.CPG > 0 Then
                                    lRet = cGame.RB(cGame.Poss, lPlayer)
                                    Exit For
                                End If
                            End If
                        End If
                    Next lPlayer

                    ' With no eligible receiver the function returns False and leaves `cGame.UP`
                    ' untouched.
                    If lRet = 0 Then GoTo ExitFunction
                    lRableDown = True

                    lReturn = True
                    'Fake Punt
                    glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).FakePunt = True
                    ShowComm("UP\Snap", "FakePunt", "", False, False)
                    glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).QB = _
                        cGame.Players(cGame.Poss).Players(cGame.Play.Player).UID
                    ' The punter is recorded as the passer, and `Play.Player` is then switched to
                    ' the chosen receiver.
                    cGame.Play.OriginalQB = cGame.Play.Player
                    cGame.Play.VeryOriginalQB = cGame.Play.Player
                    cGame.Play.ThisPlay = 4

                    cGame.Play.Player = lRet
                    glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).Player = _
                    cGame.Players(cGame.Poss).Players(cGame.Play.Player).UID
                    cGame.Play.PassLength = 3
                    glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).PlayNumber = 8
                    glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).RBPass = True

                    ' An odd `Dice(2)` means an incomplete pass. An even value re-rolls the dice
                    ' and gains the receiver's `LGR` plus 3, so an `LGR` of 7 gains 10.
                    If cGame.Dice(2) Mod 2 = 1 Then
                        'Incomplete
                        IncompletePass(False)
                    Else
                        'Complete
                        cGame.Play.Complete = True
                        glGlobal.RollDiceTitle = "Up-Punt Comp"
                        RollDice()

                        lTemp = cGame.Players(cGame.Poss).Players(cGame.Play.Player).Rec.LGR + 3
                        GetNewDist(lTemp, 2)

                    End If
                End If
            End If

            cGame.UP = 1



            ' A fake that was run ends the function with `UP` 1. Otherwise `UP` becomes 2 and the
            ' function returns False.
            If lRableDown = True Then GoTo ExitFunction

            cGame.UP = 2

        ElseIf lRet >= 61 And lRet <= 70 Then 'fumbled snap
            ' A fumbled snap only flags `Muff` and `UP` -1, and the caller resolves it.
            cGame.UP = -1
            cGame.Play.Muff = True

        ElseIf lRet >= 71 And lRet <= 80 Then 'blocked punt
            ' Both block paths set `UP` to 100 and finish the play here. When `AIOff` is set the
            ' play goes through `FakePuntNew`, and otherwise through `BlockedPunt` with `Dice(3)`.
            If cGame.Teams(cGame.Poss).AIOff = True Then
                cGame.Play.ThisPlay = 13
                glGA(glGlobal.RTSGame).GAPBP(cGame.PBPNo).Play = 10

                lReturn = True
                cGame.UP = 100
                FakePuntNew()
            Else
                cGame.UP = 100
                lReturn = True
                BlockedPunt(cGame.Dice(3), True, False)
            End If
        ElseIf lRet >= 81 And lRet <= 90 Then
            ' Rolls 81–100 return False with codes -5 to -8 for the caller.
            cGame.UP = -5
        ElseIf lRet >= 91 And lRet <= 95 Then
            cGame.UP = -6
        ElseIf lRet >= 96 And lRet <= 99 Then
            cGame.UP = -7
        ElseIf lRet = 100 Then
            cGame.UP = -8
        End If

        ' The `GoTo ExitFunction` paths skip this release of the local reference.
        cGame = Nothing
ExitFunction:
        Return lReturn

    End Function

End Module
