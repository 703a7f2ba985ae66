''' <summary>
''' Completes a resolved play: updates stats for the play type, the drive record, mud, QB injury
''' state, the play-by-play log, the score, the down and the clock. sPen marks a call made during
''' penalty handling. In that case AddtoPlaybyPlay and the score, down and clock steps are skipped,
''' and the fumble check reads the last play-by-play entry instead of PBPNo. When no internet
''' connection is open, FireComm is called once before and once after the updates.
''' </summary>
Module Engine_FinishPlay
    Public Sub FinishPlay(Optional ByVal sPen As Boolean = False)
        With glGame(glGlobal.RTSGame)
            .HoldRetYds = 0
            'Unusual Play
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP Then
                glGlobal.DiceLines(1) = ""
                glGlobal.DiceLines(2) = ""
                glGlobal.DiceLines(3) = ""
                glGlobal.DiceLines(4) = "UNUSUAL PLAY"
            End If
            If glInternet.Connected = False Then FireComm(False, True)
            ' Stat updates run only when NeedXP is False; otherwise the only effect in this branch
            ' is setting KickedXP.
            If .Play.NeedXP = False Then
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 16 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play
                .RBBlock = 0
                Select Case .Play.PlayType
                    Case 1, 17 'Run
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledHandOff = False Then UpdateRunStats()
                    Case 2 'Sack
                        UpdateSackStats()
                    Case 3
                        UpdatePassStats()
                    Case 4 'Int
                        UpdateIntStats()
                        Dim gnd As Integer
                        gnd = glGA(glGlobal.RTSGame).GADrive.Count - 1
                        ' The last GADrive entry is closed with Result 4 and YardsGained from
                        ' DriveBegan to OriginalYardLine, e.g. DriveBegan 20 and OriginalYardLine
                        ' 45 give 25.
                        glGA(glGlobal.RTSGame).GADrive(gnd).YardsGained = .Play.OriginalYardLine - glGA(glGlobal.RTSGame).GADrive(gnd).DriveBegan
                        glGA(glGlobal.RTSGame).GADrive(gnd).Result = 4
                    Case 5
                        UpdateKORStats()
                        UpdateDrive()
                    Case 7
                        UpdateFGStats()
                    Case 9
                        UpdateEARStats()
                    Case 10, 15 ' Run & Fake FG
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP And .Play.PlayType = 15 Then
                            UpdateFakeFGStats()
                        Else
                            UpdateRunStatsQB()
                        End If
                    Case 11 'Punt
                        ' With UP equal to 1, only the college route can run, and neither
                        ' UpdatePuntStats nor the drive step below runs; IntSafety or Delay also
                        ' skip them.
                        If .UP = 1 And glUserOpt.College Then UpdateCollPunt()
                        If .UP <> 1 And .IntSafety = False And .Delay = False Then
                            UpdatePuntStats()
                            ' A lost fumble with possession back at OriginalPoss goes to
                            ' UpdateDrive. Every other case closes the last drive with Result 6,
                            ' with yards measured from DriveBegan to OriginalYardLine.
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleLost And .Poss = .Play.OriginalPoss Then
                                UpdateDrive()
                            Else
                                Dim go As Integer
                                go = glGA(glGlobal.RTSGame).GADrive.Count - 1
                                glGA(glGlobal.RTSGame).GADrive(go).YardsGained = .Play.OriginalYardLine - glGA(glGlobal.RTSGame).GADrive(go).DriveBegan
                                glGA(glGlobal.RTSGame).GADrive(go).Result = 6
                            End If
                        End If
                    Case 13 ' FakePunt
                        UpdateFakePuntStats()
                    Case 14 ' Block Punt
                        UpdateBlockedPuntStats()
                End Select
                If sPen Then
                    If glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Fumble Then UpdateFumbles(sPen)
                Else
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble Then UpdateFumbles(sPen)
                End If
                If .Play.Player_Tackle > 0 Or .Play.Player_Hurry > 0 Or .Play.Player_PD > 0 Then UpdateTacklesStats()
            Else
                .KickedXP = True
            End If
            ' Mud is applied only when field weather is on and the game weather's Rain is above 1.
            If (fGetGameWeather(0).Rain > 1) And glUserOpt.FieldWeather Then SetMud(.Play.OriginalYardLine, .Play.ReturnYds, .OldPoss)
            If .ScoringPts > 0 Then
            End If
            If .QBAlreadyInjured Then ' Don't have two QBs injured on the same play, because an injured QB runs the QB for the remaining plays.
                .Play.QBInj = 0
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryNumber = 0
            End If
            ' This check must follow the clearing above. Once a QB injury is recorded,
            ' QBAlreadyInjured blocks any further one, and QBInjury runs only when QBInj is 1.
            If .Play.QBInj = 1 Then
                QBInjury(True, True)
                .QBAlreadyInjured = True
            End If
            If sPen = False Then
                AddtoPlaybyPlay()
            Else
                ' In a penalty call the injury fields are cleared after the check above. A QB
                ' injury set during this call still reaches QBInjury but is removed from QBInj and
                ' from the play-by-play entry.
                If .QBAlreadyInjured Then
                    .Play.QBInj = 0
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryNumber = 0
                End If
            End If

            UpdateFinalPC()
            If sPen = False Then
                ' When NeedXP is set, Good is False and Pt2Def is 3, possession changes before
                ' AddScore runs.
                If .Play.NeedXP Then
                    If .Play.Good = False Then
                        If .Play.Pt2Def = 3 Then
                            ChangePossession(False, False)
                        End If
                    End If
                End If
                AddScore()
                ' The post-play scores are written to the last play-by-play entry, so these lines
                ' must follow AddScore.
                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).OffScoreAfter = glGA(glGlobal.RTSGame).Pts(0, 0)
                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).DefScoreAfter = glGA(glGlobal.RTSGame).Pts(0, 1)
                UpdateDown(False)
                ShowRest()
                AddTime(False)
                ' Outside is set when sHurry is on for the side in possession and that team's
                ' AIOff is False.
                If .sHurry(.Poss) Then
                    If .Teams(.Poss).AIOff = False Then .Outside = True
                End If
            Else
                .Poss = .Poss
            End If
            ' KoType is reset on every call, whether or not it is a penalty call.
            .KoType = 0
            If glInternet.Connected = False Then FireComm(False, False)
        End With
    End Sub

End Module
