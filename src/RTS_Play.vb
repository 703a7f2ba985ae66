''' <summary>
''' Keeps every other game in a simulcast in step with the game being watched by playing them snap
''' by snap. The glRTS lists (Games, Delay, Paused) are 1-based behind a placeholder at index 0,
''' while glGame and glGA are 0-based, so list entry i is game i-1. The engine routines act on
''' whichever game glGlobal.RTSGame names. The loop therefore points that global at each background
''' game in turn and sets it back to glRTS.ThisGame at the end.
''' </summary>
Module RTS_Play

    Public Sub SnapRTS()
        'AUTO PLAY SEASON

        If glRTS.InProgress = False Then Exit Sub
        glRTS.RTSScores.Clear()


        ' Auto play each game 1 play at a time so we dont play any 1 games whole quarter

        Dim MyPrevious(4) As Boolean
        Dim MyDelay, SimulDelay, SimulTest, thisSeconds As Integer

        SimulDelay = glRTS.Delay(glRTS.ThisGame + 1)
        ' The reference point is the quarter of the game RTSGame names on entry, plus that game's
        ' delay. A game with delay d counts as d quarters behind. Example: the reference game is
        ' in quarter 2 with delay 0, so SimulTest is 2; a night game with delay 4 does not play,
        ' because 4 > 2.
        SimulTest = glGA(glGlobal.RTSGame).Quarter + glRTS.Delay(glRTS.ThisGame + 1)
        thisSeconds = glGame(glGlobal.RTSGame).Seconds

        For i = 1 To glRTS.NoGames

            ' Entry i is game i-1. The watched game, paused games and archived games are left
            ' alone.
            If glRTS.ThisGame <> i - 1 And glRTS.Paused(i) = False Then
                If glScheduleDB(glGA(i - 1).id).Archived = False Then

                    MyDelay = glRTS.Delay(i)
                    glGlobal.RTSGame = i - 1
                    glGame(glGlobal.RTSGame).AutoPlay = True

                    Dim gogame As Boolean = True

                    If glGame(glGlobal.RTSGame).Started = False Then
                        ' A game that has not started gets a random toss. KickOff is the other
                        ' team index from Toss, and that team also takes first possession below.
                        glGame(glGlobal.RTSGame).Toss = (Library_AllProjects.fRand(2, 0)) - 1
                        glGA(glGlobal.RTSGame).Toss = glGame(glGlobal.RTSGame).Toss
                        glGame(glGlobal.RTSGame).KickOff = 1 - glGA(glGlobal.RTSGame).Toss

                        glGA(glGlobal.RTSGame).TossChoice = 2


                        ' Wind directions 1 to 4 put team 0 on the left when Toss is 1; any other
                        ' direction does so when Toss is 0.
                        Select Case Library_SAT.fGetGameWeather().WindD
                            Case 1, 2, 3, 4
                                If glGA(glGlobal.RTSGame).Toss = 1 Then
                                    glGame(glGlobal.RTSGame).Left(0) = True
                                    glGame(glGlobal.RTSGame).Left(1) = False
                                Else
                                    glGame(glGlobal.RTSGame).Left(1) = True
                                    glGame(glGlobal.RTSGame).Left(0) = False
                                End If

                            Case Else
                                If glGA(glGlobal.RTSGame).Toss = 0 Then
                                    glGame(glGlobal.RTSGame).Left(0) = True
                                    glGame(glGlobal.RTSGame).Left(1) = False
                                Else
                                    glGame(glGlobal.RTSGame).Left(1) = True
                                    glGame(glGlobal.RTSGame).Left(0) = False
                                End If
                        End Select

                        glGame(glGlobal.RTSGame).Poss = glGame(glGlobal.RTSGame).KickOff

                    End If


                    gogame = True
                    With glGame(glGlobal.RTSGame)
                        ' The four AI flags are saved and forced on so the game plays itself, then
                        ' put back after the snaps.
                        MyPrevious(1) = .Teams(0).AIDef : MyPrevious(2) = .Teams(0).AIOff
                        MyPrevious(3) = .Teams(1).AIDef : MyPrevious(4) = .Teams(1).AIOff

                        .Teams(0).AIDef = True : .Teams(0).AIOff = True
                        .Teams(1).AIDef = True : .Teams(1).AIOff = True

                        .ForceAutoPlay = True

                        If MyDelay > SimulTest Then gogame = False

                        ' And binds tighter than Or, so play stops in two cases: same shifted
                        ' quarter with Seconds at or below the reference Seconds, or a later
                        ' shifted quarter. Neither applies while .Play.NeedXP is set. Example:
                        ' both games in shifted quarter 2 with reference Seconds 600; a game at
                        ' 700 keeps snapping until it reaches 600 or less.
                        If (.Seconds <= thisSeconds And glGA(glGlobal.RTSGame).Quarter + MyDelay = SimulTest Or glGA(glGlobal.RTSGame).Quarter + MyDelay > SimulTest) And .Play.NeedXP = False Then gogame = False

                        If gogame = True Then


                            AI_Offense.AIOffense()
                            Engine_Defense.AIDefense()

                            Engine_Pass_Switch.SetSDCB()

                            Do

                                gogame = True

                                Engine_Snap.Snap()

                                ' A finished game ends its loop even if it is still behind the
                                ' reference game.
                                If glGame(glGlobal.RTSGame).AllOver = True Then gogame = False

                                If (.Seconds <= thisSeconds And glGA(glGlobal.RTSGame).Quarter + MyDelay = SimulTest Or glGA(glGlobal.RTSGame).Quarter + MyDelay > SimulTest) And .Play.NeedXP = False Then gogame = False

                            Loop Until gogame = False
                        End If


                        .Teams(0).AIDef = MyPrevious(1) : .Teams(0).AIOff = MyPrevious(2)
                        .Teams(1).AIDef = MyPrevious(3) : .Teams(1).AIOff = MyPrevious(4)
                        .ForceAutoPlay = False : .Comm.Clear()
                    End With

                End If
            End If
        Next

        ' The watched game is restored as the target of later engine calls; its stadium summary
        ' shows only if that game is over.
        ClearComm()

        glGlobal.RTSGame = glRTS.ThisGame
        If glGame(glGlobal.RTSGame).AllOver = True Then ShowStadiumSummary()

    End Sub

End Module
