''' <summary>
''' Makes two random AI choices for the team in possession. DoIMaxProtect may set MaxP, using odds
''' built from two team stat values. AIPRDecision sets Play.PuntReturn from the first rule that
''' applies. Late-game leads can give 2 straight away; past YardLine 50 the choice is between 3 and
''' 0; otherwise returner quality, field position, the punter's Blk and distance weigh a roll for 1
''' against 0.
''' </summary>
Module AI_PuntReturn
    '-----------------------------------------------------------------------------
    Sub DoIMaxProtect()
        '-----------------------------------------------------------------------------
        'this sub will be rich for the AI to decide max to help pass or max pass
        'protect
        '-----------------------------------------------------------------------------

        Dim change As Integer, num As Integer
        With glGame(glGlobal.RTSGame)
            ' The result is a percent. For example, values 1 and 1 give (2 + 1 - 2) * 20 = 20, and
            ' the cap of 80 leaves room for the roll to fail.
            change = (glGA(glGlobal.RTSGame).GAStats(.Poss).Data(74) * 2 + glTStatsO(56, .Teams(.Poss).ID) - 2) * 20
            If change > 80 Then change = 80
            num = fRand(100, 0)

            ' This sub only ever sets MaxP; it never clears it.
            If num <= change Then
                .MaxP = True
            End If
        End With
    End Sub

    '-----------------------------------------------------------------------------
    Sub AIPRDecision()
        '-----------------------------------------------------------------------------
        'this sub will be rich for the AI to decide to punt block, fake punt
        'or to punt
        '-----------------------------------------------------------------------------
        Dim change As Integer, BlockChance As Integer, LGR As Integer, LGRA As Integer, i As Integer
        With glGame(glGlobal.RTSGame)
            'win at end of game
            If glGA(glGlobal.RTSGame).Quarter = 4 And glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                If .Seconds <= 60 Then
                    If .YardLine > 20 Then
                        .Play.PuntReturn = 2
                        Exit Sub
                    End If
                End If
            End If
            'end of game block him
            If glGA(glGlobal.RTSGame).Quarter > 2 Then
                If glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) > 0 Then
                    If .YardLine > 19 And .YardLine < 36 Then
                        If fRand(100, 0) <= 10 Then
                            .Play.PuntReturn = 2
                            Exit Sub
                        End If
                    End If
                End If
            End If

            If .YardLine > 50 Then
                'deep in your territory have some fun
                change = (.YardLine - 50) * glOptions.FakeYL
                change = change + ((5 - .ToGo) * glOptions.FakeYL)
                If glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                    change = change - glOptions.FakeWL
                Else
                    change = change + glOptions.FakeWL
                End If
                ' Getting 3 needs Trick(.Poss) at 0 as well as a winning roll.
                If fRand(100, 0) <= change And .Trick(.Poss) = 0 Then
                    .Play.PuntReturn = 3
                Else
                    .Play.PuntReturn = 0
                End If
            Else

                change = 0
                ' The opponent's returners give an LGR mean weighted by PR_Att. With no attempts
                ' the sum is 0, so change starts from 0.
                For i = 1 To .Teams(1 - .Poss).PRNos.Count - 1
                    With .Players(1 - .Poss).Players(.Teams(1 - .Poss).PRNos(i))
                        LGR = LGR + (.PR.LGR * .PR.PR_Att)
                        LGRA = LGRA + .PR.PR_Att
                    End With
                Next
                If LGRA > 0 Then LGR = (LGR / LGRA)
                ' For example, mean LGR 3, YardLine 30, ToGo 8 and no punter Blk give 30 + 20 + 20
                ' = 70 percent.
                change = LGR * 10
                change = change + ((40 - .YardLine) * 2)
                'check punter
                If .Players(.Poss).Players(.Punt(.Poss)).P.Blk > 0 Then
                    'higher the better
                    change = change - ((101 - .Players(.Poss).Players(.Punt(.Poss)).P.Blk) * 20)
                End If
                change = change + ((.ToGo - 6) * 10)

                'make sure he makes a good decision
                '-------------------------------------------------------------
                .Play.PuntReturn = 0
                ' PuntReturn is reset to 0 first, so a failed roll never leaves an earlier value
                ' in place.
                If fRand(100, 0) <= change Then .Play.PuntReturn = 1
            End If

        End With
    End Sub


End Module
