''' <summary>
''' Resolves a quarterback sack. Sack rolls the dice, may call a penalty, reads the Sack table for
''' the loss, and handles safeties and fumbles. GetSacker picks the defender credited with the sack,
''' working on the team out of possession (index 1 - Poss). The sacker must be chosen before
''' FinishPlay, because GetSacker also sets Play.Player_Tackle and clears Player_Assist.
''' </summary>
Module Engine_Pass_Sack
    Public Sub GetSacker()
        With glGame(glGlobal.RTSGame)
            Dim Chance As Integer
            Dim RND As Integer
            Dim i As Integer, TotalLines As Integer, Looped As Integer
            Dim SackerID As Integer
            .Play.ChooseOBP = False
            Looped = 0
            ' A draw is weighted by each uninjured, non-covering defender's SackNum. If the chosen
            ' defender's stat slot 24 is nonzero, the draw is repeated once. The second result
            ' stands either way.
            Do
                TotalLines = 0
                For i = 1 To .Players(1 - .Poss).Players.Count - 1
                    With .Players(1 - .Poss).Players(i)
                        If .InjNew_Inj = False Then
                            If fNotCovering(i) Then
                                If .Def.SackNum > 0 Then TotalLines = TotalLines + .Def.SackNum
                            End If
                        End If
                    End With
                Next
                Looped = Looped + 1
                IRN("Sacker")

                RND = fRand(TotalLines, 1)
                TotalLines = 0
                For i = 1 To .Players(1 - .Poss).Players.Count - 1
                    With .Players(1 - .Poss).Players(i)
                        If .InjNew_Inj = False Then
                            If fNotCovering(i) Then
                                If .Def.SackNum > 0 Then
                                    TotalLines = TotalLines + .Def.SackNum
                                    ' This uses a cumulative running total like the option-pass
                                    ' draw. For example, weights 2, 3 and 1 with a roll of 4 stop
                                    ' at the second defender.
                                    If RND <= TotalLines Then
                                        glGame(glGlobal.RTSGame).Play.PlayerSack = i
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                SackerID = .Players(1 - .Poss).Players(.Play.PlayerSack).StatID
                Chance = 0
                If SackerID > 0 Then Chance = glGA(glGlobal.RTSGame).GAStats(SackerID).Data(24)
            Loop Until Looped = 2 Or Chance = 0
            If .Play.PlayerSack > 0 Then
                ' A sacker who plays the same defensive position as Play.CommSackPlayer is
                ' replaced by that player.
                If .Players(1 - .Poss).Players(.Play.PlayerSack).Def.DefPos = .Players(1 - .Poss).Players(.Play.CommSackPlayer).Def.DefPos Then .Play.PlayerSack = .Play.CommSackPlayer
                .Play.Player_Tackle = .Play.PlayerSack
                .Play.Player_Assist = 0
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SackedBy = .Players(1 - .Poss).Players(.Play.PlayerSack).UID
            End If
        End With
    End Sub
    Public Sub Sack(ByVal sPen As Boolean)
        With glGame(glGlobal.RTSGame)

            Dim i As Integer, QB As Integer, RND As Integer, TableNum As Integer, Rating As Integer, Line As Integer
            Dim Measure As String
            Dim Breaks As Integer, TempReturnYds As Integer, Temp As Integer, Looped As Integer
            Dim FumbleYes As Boolean, BaseLine As Integer
            QB = .QB(.Poss)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
            BaseLine = .Players(.Poss).Players(.QB(.Poss)).QBRB.Runs
            glGlobal.RollDiceTitle = "Sack"
            RollDice()
            ShowDice("Sack", False)
            If glUserOpt.DRComm Then ShowDiceComm("Sack", False)
            Line = .Dice(1) : Breaks = .Dice(2) : Temp = .Dice(3)
            ' A penalty check runs when a test option is on, or when Dice(2) is 1 and the last
            ' digit of Dice(1) is at most PenCheck minus 3. The sack is abandoned if that penalty
            ' produced NoPlay.
            If glUserOpt.Test_PenPass Or glUserOpt.Test_PenDefHold Or (Breaks = 1 And Line Mod 10 <= .PenCheck - 3) Then GetPenalty(7)

            .Play.PlayType = 2

            If .Play.NoPlay Then Exit Sub

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 5

            .Table = 4

            ' Play numbers 5 to 7 use table column 1, play 8 uses column 2 and all others use
            ' column 3.
            Select Case .Play.PlayNumber
                Case Is = 5, 6, 7
                    Rating = 1
                Case Is = 8
                    Rating = 2
                Case Else
                    Rating = 3

            End Select


            GetSacker()

            TableNum = 1
            ' The table row is the first of rows 1..8 whose leading three-digit threshold is at
            ' least Dice(1). Each row then holds 3-character cells of 2-digit loss and a
            ' 1-character code per column.
            Do
                If Line <= Val(Left(glTables.Sack(TableNum), 3)) Then
                    Looped = TableNum
                    Exit Do
                End If
                TableNum = TableNum + 1
                If TableNum > 8 Then
                    Exit Do
                End If
            Loop


            .Play.ReturnYds = -Val(Mid(glTables.Sack(Looped), 4 + ((Rating - 1) * 3), 2))
            Measure = Mid(glTables.Sack(Looped), 6 + ((Rating - 1) * 3), 1)

            SetRAdd(Measure, Temp, Line)

            .TableRes.OrigDR = Looped
            .TableRes.OrigRat = Rating

            ' A Hail Mary ignores the table loss and uses 5 yards plus half of Dice(3).
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True Then
                .Play.ReturnYds = -5 - (Temp / 2)
            End If

            If .Play.ReturnYds + .YardLine < 1 Then
                IRN("Sack Adjust Safety")
                If .YardLine > 4 And fRand(100, 1) < 90 Then
                    IRN("Sack Adjust Safety1")
                    .Play.ReturnYds = -.YardLine + fRand(2, 1)
                Else
                    .Play.ReturnYds = -.YardLine
                End If
            End If
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
            .YardLine = .YardLine + .Play.ReturnYds
            If .YardLine < 1 Then
                ShowComm("Pass\Sack", "Safety", "", False, False)
                .Play.SAF = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
            End If
            ' Dice(2) values 0, 1 and 2 cause a QB fumble unless the play already ended in a
            ' touchdown, out of bounds or a safety.
            If Breaks = 0 Or Breaks = 1 Or Breaks = 2 Then FumbleYes = True
            If .Play.TD = False And .Play.OB = False And .Play.SAF = False Then
                If FumbleYes Then
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.QB(.Poss)).UID
                    .Play.NoShowFumble = True
                    FumbleIt(False, False, False, False, False, False, False)
                End If
            End If
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = False And .Play.SAF = False Then ShowComm("Pass\Sack", "Sack", "", False, False)
            .Play.PlayType = 2
            If .Play.FlagDown = False Then FinishPlay(False)
        End With
    End Sub
End Module
