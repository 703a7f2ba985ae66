''' <summary>
''' Decides which offensive players sit out upcoming plays, using a per-player Resting count in
''' which a positive value means resting. Down, distance and field position first set flags that
''' keep runners or receivers on the field. A pass over every player then holds or counts down each
''' player's rest, caps it by Rest_Plays and tallies who is still resting. After that, at most one
''' key runner and one key receiver may be newly rested on a random roll, and only when none of that
''' group is already resting.
''' </summary>
Module AI_Rest
    '-----------------------------------------------------------------------------
    Sub RestPlayers()
        '-----------------------------------------------------------------------------
        'this function is used to rest players on the team
        '-----------------------------------------------------------------------------

        Dim i As Integer, rb As Integer, wr As Integer, backup As Boolean, chance As Integer, num As Integer
        Dim RestRB As Boolean, RestWR As Boolean, RestTE As Boolean, playsRest As Integer
        Dim BigModWR As Boolean, BigModTE As Boolean, BigModRB As Boolean
        Dim ToGo As Integer, Down As Integer
        Dim plr As Integer

        With glGame(glGlobal.RTSGame)
            ' Nobody is rested before the team has run 10 plays.
            If .Teams(.Poss).Plays < 10 Then Exit Sub
            ToGo = .ToGo
            ' Distance is capped at the goal line, so ToGo 10 at YardLine 95 becomes 5. This
            ' capped value feeds only the second-down test.
            If .ToGo + .YardLine > 100 Then ToGo = 100 - .YardLine
            Down = .Down
            ' The BigMod flags later cut a group's rest chance by 20.
            Select Case Down
                Case 2
                    If ToGo > 10 Then
                        BigModWR = True
                    End If
                Case 3, 4
                    If .ToGo < 4 Then
                        BigModRB = True
                    End If
                    If .ToGo > 7 Then
                        BigModWR = True
                    End If
            End Select
            ' From YardLine 80 on, both runners and receivers are held on the field.
            If .YardLine > 79 Then
                RestRB = True
                RestWR = True
            End If
            ' On third or fourth down, under 4 to go holds runners, 5 to 8 holds both, and exactly
            ' 4 or 9 and over holds receivers.
            If .Down > 2 Then
                If .ToGo < 4 Then
                    RestRB = True
                Else
                    If (.ToGo > 4 And .ToGo < 9) Then
                        RestRB = True
                        RestWR = True
                    Else
                        RestWR = True
                    End If
                End If
            End If

            For i = 1 To .Players(.Poss).Players.Count - 1
                With .Players(.Poss).Players(i)
                    ' And binds tighter than Or. A flagged player has Resting made negative,
                    ' so his rest is held as a negative value. Otherwise the count is made
                    ' positive and one play of rest is used up.
                    If RestRB = True And .RB.Pos > 0 Or _
                       RestWR = True And .Rec.CPG > 3 Then
                        .Resting = 0 - Math.Abs(.Resting)
                    Else
                        .Resting = Math.Abs(.Resting)
                        If .Resting > 0 Then .Resting -= 1
                    End If
                    ' playsRest counts the team plays this player has missed. For example,
                    ' Rest_Plays 8, 6 plays missed and Resting 3 trims Resting to 2.
                    If .Resting > 0 Then
                        playsRest = glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).Plays - .Plays
                        If (.Resting + playsRest) > .Rest_Plays Then .Resting = .Rest_Plays - playsRest
                    End If
                    ' Any resting player without RB.Pos is counted as a receiver.
                    If .Resting > 0 Then
                        If .RB.Pos > 0 Then
                            rb = rb + 1
                        Else
                            wr = wr + 1
                        End If
                    End If
                End With
            Next

            'if someone is not resting then check to see if i need to rest them
            If RestRB = False Then
                ' Only key runners who are not already resting are tried, and the loop stops once
                ' one runner is resting.
                For i = 1 To .Teams(.Poss).RBNos.Count - 1
                    plr = .Teams(.Poss).RBNos(i)
                    With .Players(.Poss).Players(plr)
                        If rb > 0 Then Exit For
                        If .Key = True Then
                            If .Resting = 0 Then
                                'check to see if we need him
                                playsRest = glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).Plays - .Plays
                                If playsRest < .Rest_Plays Then
                                    ' Below Rest_Plays, the chance in percent equals the team's
                                    ' play count. For example, 30 plays with RBKey 2 and BigModRB
                                    ' gives 30 * 2 - 20 = 40.
                                    chance = glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).Plays
                                    If glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).RBKey = 2 Then chance = chance * 2
                                    If BigModRB = True Then chance = chance - 20
                                    If fRand(100, 0) <= chance Then
                                        num = fRand(3, 0)
                                        ' The rolled rest length is trimmed so total rest stays
                                        ' within Rest_Plays; a result of 0 or less rests nobody.
                                        If (num + playsRest) > .Rest_Plays Then num = .Rest_Plays - playsRest
                                        If num > 0 Then
                                            .Resting = num
                                            rb = 1
                                        End If
                                    End If
                                Else
                                    ' A runner already at or past Rest_Plays still has a 10
                                    ' percent chance of one play off.
                                    chance = 10
                                    If fRand(100, 0) <= chance Then
                                        num = 1
                                        .Resting = num
                                        rb = 1
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
            End If

            If RestWR = False Then
                ' Receivers follow the same steps, except there is no Resting = 0 test, and the
                ' chance doubles when WRKey plus TEKey exceeds 1.
                For i = 1 To .Teams(.Poss).RecNos.Count - 1
                    plr = .Teams(.Poss).RecNos(i)
                    With .Players(.Poss).Players(plr)
                        If wr > 0 Then Exit For
                        If .Key = True Then
                            'check to see if we need him
                            playsRest = glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).Plays - .Plays
                            If playsRest < .Rest_Plays Then
                                chance = glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).Plays
                                If (glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).WRKey + glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).TEKey) > 1 Then chance = chance * 2
                                If BigModWR = True Then chance = chance - 20
                                If fRand(100, 0) <= chance Then
                                    num = fRand(3, 0)
                                    If (num + playsRest) > .Rest_Plays Then num = .Rest_Plays - playsRest
                                    If num > 0 Then
                                        .Resting = num
                                        wr = 1
                                    End If
                                End If
                            Else
                                ' As for runners, a receiver at or past Rest_Plays has a 10
                                ' percent chance of one play off.
                                chance = 10
                                If fRand(100, 0) <= chance Then
                                    num = 1
                                    .Resting = num
                                    wr = 1
                                End If

                            End If
                        End If
                    End With
                Next
            End If

        End With

    End Sub

End Module
