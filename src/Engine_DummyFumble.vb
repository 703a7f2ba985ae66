Module Engine_DummyFumble
    Public Sub DummyFumbleNo()
        With glGame(glGlobal.RTSGame)
            .Play.TOYL = .YardLine
            ' Possession is flipped before the recovery choice, so the test below compares
            ' OriginalPoss with the side that did not hold possession on entry.
            .Poss = 1 - .Poss
            If .Play.SpecialTeam Then
                GetFumbleRecST()
            Else
                If .Poss = .Play.OriginalPoss Then
                    GetFumbleRecOff()
                Else
                    GetFumbleRecDef()
                End If
            End If
            .YardLine = 100 - .YardLine
            .Play.FumbYL = .YardLine
            ' The commentary to replay is chosen from the play code of the current play-by-play
            ' entry; each case except 12 and 10 has a condition that can skip it.
            Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play
                Case 14, 15, 16, 27
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralKOR = 0 Then CommKOReturn(True)
                Case 1
                    If .Play.NoShowFumblePlay = False Then CommRun(True, False, False)
                Case 11
                    If .Play.NoShowFumblePlay = False Then CommRun(True, False, True)
                Case 12
                    CommSneak(True)
                Case 6, 17
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledHandOff = False Then CommRun(True, True, False)
                Case 5
                    If .Play.NoShowFumblePlay = False Then ShowComm("Pass\Sack-F", "Sack", "", False, False)
                Case 2
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralWR = 0 And .Play.Slapped = False Then CommComplete(True)
                Case 10
                    CommFakePunt(True)
                Case 4
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralInt = 0 Then
                        If .Play.PlayerInt > 0 Then
                            CommReturn(.Players(1 - .OldPoss).Players(.Play.PlayerInt).sName, True)
                        Else
                            ' A negative PlayerInt holds the player index with its sign flipped,
                            ' so it is negated before the lookup; the returner comes from the side
                            ' opposite OldPoss.
                            CommReturn(.Players(1 - .OldPoss).Players(-.Play.PlayerInt).sName, True)
                        End If
                    End If
                Case 9, 22
                    ' Punt return commentary is skipped when UP is 1, -1, -7 or -8.
                    If .UP <> 1 And .UP <> -1 And .UP <> -7 And .UP <> -8 Then CommPuntReturn(.Players(1 - .OldPoss).Players(.Play.Player).sName, False)
            End Select
            ' Runs while possession is still flipped, so the scramble line names the team now in
            ' .Poss.
            CommDummyFumbleIt()
            ' Undo: each flip below reverses the one made above, and the fumble and recovery
            ' players on the play-by-play entry are reset to 0.
            .Play.TOYL = 0
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = 0
            .Poss = 1 - .Poss
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = 0
            .YardLine = 100 - .YardLine
            .Play.FumbYL = 0
            ShowComm("Fumble\Fumble", "DummyNo1", "", False, False)
            ShowComm("Fumble\Fumble", "DummyNo", "", False, False)
            CommFumbleOYDS()
        End With
    End Sub
    Public Sub CommDummyFumbleIt()
        With glGame(glGlobal.RTSGame)
            ' NoShowFumble suppresses only the fumble line; the flag and scramble lines still run.
            ' A nonzero lateral count on the entry picks the lateral wording.
            If .Play.NoShowFumble = False Then
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralInt > 0 Or glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralWR > 0 Or glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralKOR > 0 Then
                    ShowComm("Fumble\Fumble", "FumbleLAT", "", False, False)
                Else
                    ShowComm("Fumble\Fumble", "Fumble", "", False, False)
                End If
            End If
            ThrowFlagOnField()
            ' The team name comes from Nickname when NickAll is set, from the year name in a year
            ' game, and otherwise from AKA.
            If .Teams(.Poss).NickAll Then
                ShowComm("Fumble\Fumble", "Scramble", Trim(glTeamDB(.Teams(.Poss).ID).Nickname), False, False)
            Else
                If .YearGame Then
                    ShowComm("Fumble\Fumble", "Scramble", fGetYearName(.Teams(.Poss).ID), False, False)
                Else
                    ShowComm("Fumble\Fumble", "Scramble", Trim(glTeamDB(.Teams(.Poss).ID).AKA), False, False)
                End If
            End If
        End With
    End Sub
End Module
