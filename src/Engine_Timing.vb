''' <summary>
''' Runs the game clock for the game that glGlobal.RTSGame selects, reading and writing that index
''' of the shared glGame and glGA records. AddTime works out how many seconds a play used, from how
''' the play ended and from the season rules. It subtracts them from Seconds and keeps the amount in
''' LastTime. CallTimeOut, SpikeBall and GetSpikeTime later give back part of that LastTime, so they
''' rely on AddTime having already run for the same play. The overtime helpers compare the OTPoss
''' counts with OT1st to decide whether a 2010 or 2022 overtime must go on, and CheckEndOfPeriod
''' uses them to end periods and the game. Other routines add red-zone and milestone entries to
''' glRTS.RTSScores, or copy clock results into the play-by-play and film records.
''' </summary>
Module Engine_Timing

    ''' <summary>
    ''' Returns True when an end-of-half period has so little time left that the offense is judged
    ''' to have one more snap at most; outside those periods it always returns False.
    ''' </summary>
    Function fGetLastPlay()
        Dim NeedLP, S36, Second As Integer

        fGetLastPlay = False

        With glGame(glGlobal.RTSGame)

            ' And binds tighter than Or, so this reads as: quarter 2, or (quarter 5 and
            ' ActualQuarters even), or quarter 4, or (quarter 5 in a regular-season game).
            If glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 2 = 0 Or glGA(glGlobal.RTSGame).Quarter = 4 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff) Then
                ' The starting need is the longest running-clock play, S36 + S36R; a hurry-up
                ' offense adds Hurry1 on its first such play and Hurry2 on its second, and any
                ' other HurryPlays count adds nothing.
                NeedLP = glTiming.S36 + glTiming.S36R   'Default is normal

                If .Hurry(.Poss) Then
                    If .HurryPlays = 0 Then NeedLP = NeedLP + glTiming.Hurry1
                    If .HurryPlays = 1 Then NeedLP = NeedLP + glTiming.Hurry2
                End If

                ' Six seconds for the stop itself, raised to 8 when the Spike rule is off,
                ' matching the extra 2 that SpikeBall and GetSpikeTime add for that rule.
                Second = 6
                If Not glSeasonRules.Spike Then Second = Second + 2

                ' This local S36 is a fixed 8 seconds and has no link to glTiming.S36 used above.
                S36 = 8
                ' Reads as Down < 3 or (Down = 4 and ToGo + YardLine < 98); either case replaces
                ' the hurry-based figure with Second + S36, which is 14 or 16.
                If .Down < 3 Or .Down = 4 And .ToGo + .YardLine < 98 Then
                    NeedLP = Second + S36
                End If

                ' With any timeout left, the need drops to the 8 seconds of a single play,
                ' overriding every earlier step.
                If .TimeOuts(.Poss) > 0 Then NeedLP = S36

                NeedLP = NeedLP + 2

                ' True when Seconds <= NeedLP; with a timeout left NeedLP ends at 10, so 10
                ' seconds gives True and 11 gives False.
                If Not .Seconds > NeedLP Then fGetLastPlay = True
            End If

        End With
    End Function

    ''' <summary>
    ''' Sets the game's NeedCommercial flag only for a game not on autoplay, with the SoundComm
    ''' option on, and either no simulcast running or this being the game on screen; otherwise the
    ''' flag is left as it was, never cleared here.
    ''' </summary>
    Sub NeedCommercial()

        With glGame(glGlobal.RTSGame)

            If Not .AutoPlay Then
                If glUserOpt.SoundComm Then
                    If Not glRTS.InProgress Or glGlobal.RTSGame = glRTS.ThisGame Then
                        .NeedCommercial = True
                    End If
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Adds a "Red Zone" simulcast entry when a play brings the ball to the 80 or beyond in a game
    ''' other than the one on screen.
    ''' </summary>
    Sub SetRedZone()
        Dim Highlight As Boolean = False

        With glGame(glGlobal.RTSGame)     'Short go or TD can negate red zone coming down.

            ' Tries and plays with ThisPlay 6 or 8 never raise a red-zone entry.
            If Not (.Play.NeedXP = True Or .Play.ThisPlay = 6 Or .Play.ThisPlay = 8) Then

                ' When the same team keeps the ball, only the move from below 80 to 80 or more
                ' counts, so a drive already inside the 80 is not logged again on each later play.
                If .OldPoss = .Poss Then
                    If .Play.OriginalYardLine < 80 And .YardLine >= 80 Then Highlight = True
                Else 'Return fumble or INT for TD.

                    ' After a change of possession, any play ending at 80 or more counts, whatever
                    ' the starting spot.
                    If .YardLine >= 80 Then Highlight = True
                End If

            End If

        End With

        ' The entry is written only while a simulcast is running, only for games other than
        ' glRTS.ThisGame, and only with the RTSRZ option on.
        If Highlight Then
            If glRTS.InProgress Then
                If glRTS.ThisGame <> glGlobal.RTSGame Then
                    If glUserOpt.RTSRZ Then
                        ' A new entry is appended and then filled through index Count - 1; Score
                        ' holds the Pts(0, team) totals that the rest of the module compares as
                        ' the score.
                        glRTS.RTSScores.Add(New c_RTSScores)
                        With glRTS.RTSScores(glRTS.RTSScores.Count - 1)
                            .Game = glGlobal.RTSGame
                            .Team = glGame(glGlobal.RTSGame).Poss
                            .Desc = "Red Zone"
                            .Score(0) = glGA(glGlobal.RTSGame).Pts(0, 0)
                            .Score(1) = glGA(glGlobal.RTSGame).Pts(0, 1)
                            .QTR = glGA(glGlobal.RTSGame).Quarter
                            .Sec = glGame(glGlobal.RTSGame).Seconds
                        End With
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends one highlight entry and checks no options itself, so callers decide whether
    ''' highlights are wanted. Desc packs the player's UID and the title: UID 1234 with "300 Yards
    ''' Passing" gives "H:1234:300 Yards Passing".
    ''' </summary>
    Sub AddRZHigh(Title As String, UID As Integer, Team As Integer)

        glRTS.RTSScores.Add(New c_RTSScores)
        With glRTS.RTSScores(glRTS.RTSScores.Count - 1)
            .Game = glGlobal.RTSGame
            .Team = Team
            .Desc = "H:" & Format(UID) & ":" & Title
            .Score(0) = glGA(glGlobal.RTSGame).Pts(0, 0)
            .Score(1) = glGA(glGlobal.RTSGame).Pts(0, 1)
            .QTR = glGA(glGlobal.RTSGame).Quarter
            .Sec = glGame(glGlobal.RTSGame).Seconds
        End With

    End Sub

    ''' <summary>
    ''' Turns the ShowStats milestone flags set on the last play into simulcast highlight entries,
    ''' one AddRZHigh call for each flag that qualifies.
    ''' </summary>
    Sub SetRZHighlights()
        Dim StatID, Int As Integer

        With glGame(glGlobal.RTSGame)

            ' With the RTSHigh option off, no entry is made at all.
            If Not glUserOpt.RTSHigh Then Exit Sub

            ' Passing milestones go to VeryOriginalQB; the rushing and receiving ones below go to
            ' Play.Player; all of them go to the OldPoss side.
            If .Play.ShowStats.YPass3000 Then AddRZHigh("3,000 Yards Passing", .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss)
            If .Play.ShowStats.YPass4000 Then AddRZHigh("4,000 Yards Passing", .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss)
            If .Play.ShowStats.YPass300 Then AddRZHigh("300 Yards Passing", .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss)
            If .Play.ShowStats.YPass400 Then AddRZHigh("400 Yards Passing", .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss)
            If .Play.ShowStats.YPass500 Then AddRZHigh("500 Yards Passing", .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss)
            If .Play.ShowStats.YRush1000 Then AddRZHigh("1,000 Yards Rushing", .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss)
            If .Play.ShowStats.YRush2000 Then AddRZHigh("2,000 Yards Rushing", .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss)
            If .Play.ShowStats.YRec1000 Then AddRZHigh("1,000 Yards Receiving", .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss)
            ' When the play-by-play entry's Play is 6, the 100- and 200-yard rushing marks go to
            ' the quarterback instead of Play.Player.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 6 Then  'QB Scramble QB Rushing
                If .Play.ShowStats.YR100 Then AddRZHigh("100 Yards Rushing", .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss)
                If .Play.ShowStats.YR200 Then AddRZHigh("200 Yards Rushing", .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss)
            Else
                If .Play.ShowStats.YR100 Then AddRZHigh("100 Yards Rushing", .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss)
                If .Play.ShowStats.YR200 Then AddRZHigh("200 Yards Rushing", .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss)
            End If
            If .Play.ShowStats.YRec100 Then AddRZHigh("100 Yards Receiving", .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss)
            If .Play.ShowStats.YRec200 Then AddRZHigh("200 Yards Receiving", .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss)
            If .Play.ShowStats.YRec300 Then AddRZHigh("300 Yards Receiving", .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss)
            ' Sacks go to the other side (1 - OldPoss). The sacker's running total is read from
            ' column 24 of their GAStats row, and an entry is made only from the third sack on: a
            ' total of 3 gives "3 Sacks".
            If .Play.ShowStats.Sacks Then
                StatID = .Players(1 - .OldPoss).Players(.Play.PlayerSack).StatID
                Int = glGA(glGlobal.RTSGame).GAStats(StatID).Data(24)
                If Int > 2 Then AddRZHigh(Format(Int) & " Sacks", .Players(1 - .OldPoss).Players(.Play.PlayerSack).UID, 1 - .OldPoss)
            End If
            ' Interceptions work the same way from column 20, but an entry is made from the second
            ' one on.
            If .Play.ShowStats.Ints Then
                StatID = .Players(1 - .OldPoss).Players(.Play.PlayerInt).StatID
                Int = glGA(glGlobal.RTSGame).GAStats(StatID).Data(20)
                If Int > 1 Then AddRZHigh(Format(Int) & " Interceptions", .Players(1 - .OldPoss).Players(.Play.PlayerInt).UID, 1 - .OldPoss)
            End If
            ' Catches read column 78 and have no threshold, so every set Catches flag makes an
            ' entry.
            If .Play.ShowStats.Catches Then
                StatID = .Players(.OldPoss).Players(.Play.Player).StatID
                Int = glGA(glGlobal.RTSGame).GAStats(StatID).Data(78)
                AddRZHigh(Format(Int) & " Catches", .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss)
            End If

        End With
    End Sub

    ''' <summary>
    ''' Counts the latest play-by-play entry as a play for the OldPoss team and for each of its
    ''' players marked PickedRB or PickedRec.
    ''' </summary>
    Sub UpDatePlayCount()

        With glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1)

            Select Case .Play
                ' The Play codes listed here fall into an empty case and are never counted.
                Case 7, 8, 9, 10, 13, 14, 15, 16, 18, 19, 21, 22, 25, 27, 39
                Case Else
                    ' An entry flagged NoPlay1 is not counted either.
                    If .NoPlay1 Then Exit Sub

                    With glGame(glGlobal.RTSGame)

                        .Teams(.OldPoss).Plays += 1

                        ' The loop starts at index 1, so the player at index 0 never has Plays
                        ' raised here.
                        For X As Integer = 1 To .Players(.OldPoss).Players.Count - 1
                            With .Players(.OldPoss).Players(X)
                                If .PickedRB Or .PickedRec Then .Plays += 1
                            End With
                        Next

                    End With

            End Select
        End With
    End Sub

    ''' <summary>
    ''' Returns True, meaning overtime may end, whenever the 2010 rule is off or the game is not in
    ''' overtime.
    ''' </summary>
    Function fGet2010OTOverNew() As Boolean 'Returns if OT is over for the AI.

        fGet2010OTOverNew = True

        If Not glSeasonRules.OT2010 Then Exit Function

        With glGA(glGlobal.RTSGame)
            If Not .OT Then Exit Function

            ' Returns False only when team 1 - OT1st leads by exactly 3, has had one possession,
            ' and OT1st has had fewer than two. For example, with OT1st = 0, a 3-point lead for
            ' team 1 and OTPoss(1) = 1 gives False, while a lead of 6 or 7 leaves True.
            If .Pts(0, 1 - glGame(glGlobal.RTSGame).OT1st) - .Pts(0, glGame(glGlobal.RTSGame).OT1st) = 3 And .OT Then
                If glGame(glGlobal.RTSGame).OTPoss(1 - glGame(glGlobal.RTSGame).OT1st) = 1 And glGame(glGlobal.RTSGame).OTPoss(glGame(glGlobal.RTSGame).OT1st) < 2 Then
                    fGet2010OTOverNew = False                       'Game Over'
                End If
            End If

        End With
    End Function

    ''' <summary>
    ''' Returns True unless the 2022 rule is on, the game is in overtime, team 1 - OT1st leads by
    ''' any margin after one possession, and OT1st has had fewer than two.
    ''' </summary>
    Function fGet2022OTOver() As Boolean
        'Game Over when both teams had an opportunity on offense

        fGet2022OTOver = True

        If Not glSeasonRules.OT2022 Then Exit Function

        With glGA(glGlobal.RTSGame)
            If .Pts(0, 1 - glGame(glGlobal.RTSGame).OT1st) > .Pts(0, glGame(glGlobal.RTSGame).OT1st) And .OT Then
                If glGame(glGlobal.RTSGame).OTPoss(1 - glGame(glGlobal.RTSGame).OT1st) = 1 And glGame(glGlobal.RTSGame).OTPoss(glGame(glGlobal.RTSGame).OT1st) < 2 Then
                    fGet2022OTOver = False                       'Game Over'
                End If
            End If
        End With

    End Function

    ''' <summary>
    ''' True only under the 2010 rule while neither team has reached a second overtime possession;
    ''' the OT flag itself is not checked here.
    ''' </summary>
    Function fNotSuddenDeath2010()
        fNotSuddenDeath2010 = False

        If Not glSeasonRules.OT2010 Then Exit Function

        If glGame(glGlobal.RTSGame).OTPoss(1 - glGame(glGlobal.RTSGame).OT1st) < 2 And glGame(glGlobal.RTSGame).OTPoss(glGame(glGlobal.RTSGame).OT1st) < 2 Then
            fNotSuddenDeath2010 = True
        End If

    End Function

    ''' <summary>
    ''' The same test as fNotSuddenDeath2010, gated on the 2022 rule instead.
    ''' </summary>
    Function fNotSuddenDeath2022()
        fNotSuddenDeath2022 = False

        If Not glSeasonRules.OT2022 Then Exit Function

        If glGame(glGlobal.RTSGame).OTPoss(1 - glGame(glGlobal.RTSGame).OT1st) < 2 And glGame(glGlobal.RTSGame).OTPoss(glGame(glGlobal.RTSGame).OT1st) < 2 Then
            fNotSuddenDeath2022 = True
        End If

    End Function

    ''' <summary>
    ''' True under the 2010 rule in overtime when the scores are level, team 1 - OT1st has had one
    ''' possession and OT1st fewer than two.
    ''' </summary>
    Function f2010OTNew()
        f2010OTNew = False

        If Not glSeasonRules.OT2010 Then Exit Function

        With glGA(glGlobal.RTSGame)
            If .OT Then
                If .Pts(0, 1 - glGame(glGlobal.RTSGame).OT1st) = .Pts(0, glGame(glGlobal.RTSGame).OT1st) And .OT Then
                    If glGame(glGlobal.RTSGame).OTPoss(1 - glGame(glGlobal.RTSGame).OT1st) = 1 And glGame(glGlobal.RTSGame).OTPoss(glGame(glGlobal.RTSGame).OT1st) < 2 Then
                        f2010OTNew = True
                    End If
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' The 2022 counterpart of f2010OTNew; here the OT flag is tested inside the score comparison
    ''' instead of before it.
    ''' </summary>
    Function f2022OT()
        f2022OT = False

        If Not glSeasonRules.OT2022 Then Exit Function

        With glGA(glGlobal.RTSGame)
            If .Pts(0, 1 - glGame(glGlobal.RTSGame).OT1st) = .Pts(0, glGame(glGlobal.RTSGame).OT1st) And .OT Then
                If glGame(glGlobal.RTSGame).OTPoss(1 - glGame(glGlobal.RTSGame).OT1st) = 1 And glGame(glGlobal.RTSGame).OTPoss(glGame(glGlobal.RTSGame).OT1st) < 2 Then
                    f2022OT = True
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Copies the live game's table result fields and its Table into the newest FilmHeader entry,
    ''' so at least one FilmHeader must exist before this is called.
    ''' </summary>
    Sub SetGFTable()

        With glGA(glGlobal.RTSGame).FilmHeader(glGA(glGlobal.RTSGame).FilmHeader.Count - 1).TableRes
            .FinalLine = glGame(glGlobal.RTSGame).TableRes.FinalLine
            .FinalLine_Return = glGame(glGlobal.RTSGame).TableRes.FinalLine_Return
            .FinalRating = glGame(glGlobal.RTSGame).TableRes.FinalRating
            .FinalRating_Return = glGame(glGlobal.RTSGame).TableRes.FinalRating_Return
            .LG = glGame(glGlobal.RTSGame).TableRes.LG
            .LGD = glGame(glGlobal.RTSGame).TableRes.LGD
            .OrigDR = glGame(glGlobal.RTSGame).TableRes.OrigDR
            .OrigDR_Return = glGame(glGlobal.RTSGame).TableRes.OrigDR_Return
            .OrigRat = glGame(glGlobal.RTSGame).TableRes.OrigRat
            .OrigRat_Return = glGame(glGlobal.RTSGame).TableRes.OrigRat_Return
            .RunType = glGame(glGlobal.RTSGame).TableRes.RunType
        End With

        glGA(glGlobal.RTSGame).FilmHeader(glGA(glGlobal.RTSGame).FilmHeader.Count - 1).table = glGame(glGlobal.RTSGame).Table
    End Sub

    ''' <summary>
    ''' Returns True, which makes CallTimeOut refuse a timeout, only when sT is the defending team,
    ''' the offense has no timeouts left, the clock is at 0 or below in quarter 4 or later, and the
    ''' offense is not ahead. For example, an offense trailing 17-20 gives Diff -3 and True.
    ''' </summary>
    Function fCheckDefTO(sT As Integer) As Boolean
        fCheckDefTO = False

        Dim Diff As Integer

        With glGame(glGlobal.RTSGame)
            If sT = 1 - .Poss Then
                If .TimeOuts(.Poss) = 0 Then
                    If .Seconds <= 0 And glGA(glGlobal.RTSGame).Quarter > 3 Then
                        Diff = glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)
                        If Not Diff > 0 Then fCheckDefTO = True
                    End If
                End If
            End If

        End With
    End Function
    ''' <summary>
    ''' Stops the clock for team sT by giving back part of the last play's runoff (LastTime).
    ''' Returns False only when fCheckDefTO refuses; every other outcome, including no timeout being
    ''' taken, returns True.
    ''' </summary>
    Function CallTimeOut(ByVal sT As Integer, Optional ByVal sToEnd As Boolean = False, Optional ByVal sInj As Boolean = False) As Boolean
        Dim S12, ToName As String : CallTimeOut = True
        With glGame(glGlobal.RTSGame)
            If Not sInj Then
                ' Injury timeouts (sInj) skip the defensive refusal check.
                If fCheckDefTO(sT) Then CallTimeOut = False : Exit Function
            End If
            ' A play-by-play entry that already holds a timeout, or a spiked play, gets no second
            ' stoppage.
            If glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Timeout Then Exit Function
            If .Play.Spiked Then Exit Function
            ' The team needs a timeout left, and none is taken on a ThisPlay 12 when the OldPoss
            ' offense and the other side's defense are both AI.
            If .TimeOuts(sT) > 0 And Not (.Play.ThisPlay = 12 And .Teams(.OldPoss).AIOff And .Teams(1 - .OldPoss).AIDef) Then
                .FullPlay = False
                .Play24 = False
                .HurryPlays = 0
                Dim Time As Integer
                ' With sToEnd, the play is charged all but 4 of the seconds that were on the clock
                ' before it: Seconds 20 with LastTime 30 gives Time 46, and the clock is then set
                ' back to 4.
                If sToEnd = True Then
                    IRN("Time ToEnd")
                    'randomness
                    Time = fRand(4, 1)
                    Time = .Seconds + .LastTime - 4
                Else
                    IRN("Time TO")
                    Time = glOptions.TimeoutBase + fRand(glTiming.S12R, 1)
                    ' The kept value is the play's ActualPlayTime plus 2, or plus 1 inside the
                    ' last 15 seconds of a hurry-up.
                    If Not glGame(glGlobal.RTSGame).Last15 Then
                        Time = .Play.ActualPlayTime + 2                              'min time
                    Else
                        Time = .Play.ActualPlayTime + 1                              'min time
                    End If
                    ' The charge can never exceed the time that was on the clock before the play,
                    ' so the restored clock is never negative.
                    If Time > .Seconds + .LastTime Then Time = .Seconds + .LastTime  ' max time

                End If
                ' NFL only, in even quarters, in periods with an even ActualQuarters, or in
                ' regular-season overtime.
                If Not glUserOpt.College Then                   'NFL Only, "lose" TO
                    If glGA(glGlobal.RTSGame).Quarter Mod 2 = 0 Or .ActualQuarters Mod 2 = 0 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff) Then
                        ' If the play started above 2:00 and the clock after the timeout would
                        ' still be at or below 2:00, the routine exits with the count unchanged
                        ' and no timeout recorded. For example, 125 before the play with LastTime
                        ' 10 and Time 7 leaves 118, so it exits.
                        If .Seconds + .LastTime > 120 Then
                            If Not .Seconds - .LastTime > 120 Then
                                If Not .Seconds + .LastTime - Time > 120 Then Exit Function
                            End If
                        End If
                    End If
                End If
                ' The count is lowered before the commentary is picked, so the key depends on what
                ' remains.
                .TimeOuts(sT) = .TimeOuts(sT) - 1
                If .Teams(sT).NickAll Then
                    ToName = "the " & Trim(glTeamDB(.Teams(sT).ID).Nickname)
                ElseIf .YearGame Then
                    ToName = fGetYearName(.Teams(sT).ID)
                Else
                    ToName = Trim(glTeamDB(.Teams(sT).ID).AKA)
                End If
                ' "N" picks the nickname wording of each commentary key; otherwise S12 stays unset
                ' and the base key is used.
                If .Teams(sT).NickAll Then S12 = "N"
                If glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).InjuryType > 0 And sInj = True Then
                    ' And binds before Or: 2 left, or 1 left beyond quarter 4, plays the "1st"
                    ' line, 0 left plays "Last", and any other count plays "2nd". A team starting
                    ' with three uses 1st, 2nd and Last in turn.
                    If .TimeOuts(sT) = 2 Or .TimeOuts(sT) = 1 And glGA(glGlobal.RTSGame).Quarter > 4 Then ShowComm("Other\TimeOut", "TimeOut1stInj" & S12, ToName, False, False)
                    If .TimeOuts(sT) = 0 Then ShowComm("Other\TimeOut", "TimeOutLastInj" & S12, ToName, False, False)     'last timeout
                    If Not .TimeOuts(sT) = 2 And Not (.TimeOuts(sT) = 1 And glGA(glGlobal.RTSGame).Quarter > 4) And Not .TimeOuts(sT) = 0 Then ShowComm("Other\TimeOut", "TimeOut2ndInj" & S12, ToName, False, False)
                Else
                    If .TimeOuts(sT) = 2 Or .TimeOuts(sT) = 1 And glGA(glGlobal.RTSGame).Quarter > 4 Then ShowComm("Other\TimeOut", "TimeOut1st" & S12, ToName, False, False)
                    If .TimeOuts(sT) = 0 Then ShowComm("Other\TimeOut", "TimeOutLast" & S12, ToName, False, False)     'last timeout
                    If Not .TimeOuts(sT) = 2 And Not (.TimeOuts(sT) = 1 And glGA(glGlobal.RTSGame).Quarter > 4) And Not .TimeOuts(sT) = 0 Then ShowComm("Other\TimeOut", "TimeOut2nd" & S12, ToName, False, False)
                End If
                NeedCommercial()
                ' The clock gets back the part of the last play not charged: Seconds 80, LastTime
                ' 40 and Time 8 give 112. LastTime then becomes the charged amount.
                .Seconds = .Seconds + (.LastTime - Time)

                .LastTime = Time
                .ClockStopped = True
                .FullPlay = False
                .Play24 = False
                ' The entry records the caller as sT + 1 (1 or 2), or -1 - sT (-1 or -2) for an
                ' injury timeout; AddTime uses -3 for an injury stoppage that costs no timeout.
                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Timeout = sT + 1
                If sInj Then glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Timeout = -1 - sT
                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Seconds = Time
            End If
        End With
    End Function

    ''' <summary>
    ''' Gives the seconds that would be left after a spike, using the same arithmetic as SpikeBall
    ''' but changing nothing; 0 or less means there is no time to spike.
    ''' </summary>
    Function GetSpikeTime() As Integer
        Dim SpikeTime As Integer
        With glGame(glGlobal.RTSGame)
            ' The play before the spike is charged its ActualPlayTime plus 2, or plus 1 with 30
            ' seconds or less in quarters other than 1 and 3 and no try pending, capped at the
            ' time it started with.
            SpikeTime = .Play.ActualPlayTime + 2
            If Not glGA(glGlobal.RTSGame).Quarter = 1 And Not glGA(glGlobal.RTSGame).Quarter = 3 And Not .Play.NeedXP Then
                If Not .Seconds > 30 Then SpikeTime = .Play.ActualPlayTime + 1
            End If
            If SpikeTime > .Seconds + .LastTime Then SpikeTime = .Seconds + .LastTime

            ' The spike itself takes 7 seconds, 6 in that late window, plus one per 10 yards of
            ' return and fumble yardage once that sum passes 10, plus 2 without the Spike rule.
            ' For example, 25 return yards add 2.
            Dim S36 As Integer = 7

            If Not glGA(glGlobal.RTSGame).Quarter = 1 And Not glGA(glGlobal.RTSGame).Quarter = 3 And Not .Play.NeedXP Then
                If Not .Seconds > 30 Then S36 = 6
            End If

            If .Play.ReturnYds + Math.Abs(glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds) > 10 Then S36 = S36 + Int((.Play.ReturnYds + Math.Abs(glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds)) / 10)    'adds time to S36
            If Not glSeasonRules.Spike Then S36 = S36 + 2
            If S36 > .Seconds + .LastTime Then S36 = .Seconds + .LastTime
            ' Example: Seconds 20, LastTime 25 and ActualPlayTime 5 in quarter 4 give a charge of
            ' 6 and a spike of 6, so 45 - 6 - 6 = 33 remain.
            GetSpikeTime = .Seconds + .LastTime - SpikeTime - S36

        End With

    End Function

    ''' <summary>
    ''' Rebooks the last play's runoff and then logs a spike, or a throw-away without the Spike
    ''' rule, as its own incomplete-pass play. It uses the same figures as GetSpikeTime, so both
    ''' must be changed together.
    ''' </summary>
    Sub SpikeBall()
        Dim Spike, S36, Player, Tot As Integer
        With glGame(glGlobal.RTSGame)

            IRN("Time Spike")
            Spike = glOptions.TimeoutBase + fRand(glTiming.S12R, 1)
            ' The value kept for the charge is ActualPlayTime plus 2, or plus 1 in the late
            ' window, as in GetSpikeTime.
            Spike = .Play.ActualPlayTime + 2
            If Not glGA(glGlobal.RTSGame).Quarter = 1 And Not glGA(glGlobal.RTSGame).Quarter = 3 And Not .Play.NeedXP Then
                If Not .Seconds > 30 Then Spike = .Play.ActualPlayTime + 1
            End If

            If Spike > .Seconds + .LastTime Then Spike = .Seconds + .LastTime
            IRN("Time Spike")

            S36 = 7
            If Not glGA(glGlobal.RTSGame).Quarter = 1 And Not glGA(glGlobal.RTSGame).Quarter = 3 And Not .Play.NeedXP Then
                If Not .Seconds > 30 Then S36 = 6
            End If
            If .Play.ReturnYds + Math.Abs(glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds) > 10 Then S36 = S36 + Int((.Play.ReturnYds + Math.Abs(glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds)) / 10)    'adds time to S36
            If Not glSeasonRules.Spike Then S36 = S36 + 2
            If S36 > .Seconds + .LastTime Then S36 = .Seconds + .LastTime

            SetLeadChange()
            If Not .AutoPlay Or .Viewing Then ShowIGStats()
            ' When the charge plus the spike use up all the time, the out-of-time line for the
            ' rule in force is played and the clock goes to 0. The routine exits before Spiked is
            ' set, so nothing is logged as a spike.
            If .Seconds + .LastTime - Spike - S36 <= 0 Then
                'Out of time
                If glSeasonRules.Spike Then
                    ShowComm("Other\Timeout", "OutOfTime-Spike", Trim(glTeamDB(.Teams(.Poss).ID).Name), False, False)
                Else
                    ShowComm("Other\Timeout", "OutOfTime-ThrowOB", Trim(glTeamDB(.Teams(.Poss).ID).Name), False, False)
                End If
                .Seconds = 0
                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Seconds = .LastTime
                Exit Sub
            End If
            ' Spiked makes CallTimeOut refuse a timeout on this play.
            .Play.Spiked = True
            SetPBP_Snap()
            Tot = Spike + S36
            ' The play before the spike keeps only the reduced charge as its runoff.
            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Seconds = Spike
            .Play.Incomplete = True
            .Play.Complete = False
            .ClockStopped = True
            .FullPlay = False
            .Play24 = False
            .Play.LateralYds = 0
            .Play.YardAdded = 0
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).YardLine = .YardLine
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Hurry = .Hurry(.Poss)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SlowDown = .SlowDown(.Poss)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Team = .Poss
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Time = .Seconds
            .Play.OriginalQB = .QB(.Poss)
            .Play.VeryOriginalQB = .QB(.Poss)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Qtr = glGA(glGlobal.RTSGame).Quarter
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Defense = .Defense.DDefense
            ' Down and distance are stored except for ThisPlay 6 or 8 and tries; the distance is
            ' capped at the goal line, so YardLine 95 with ToGo 10 stores 5.
            If .Play.ThisPlay <> 6 And .Play.ThisPlay <> 8 And Not .Play.NeedXP Then
                If .ToGo + .YardLine >= 100 Then
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ToGo = 100 - .YardLine
                Else
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ToGo = .ToGo
                End If
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Down = .Down
            End If
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OffT = Trim(glTeamDB(.Teams(.Poss).ID).sName)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefT = Trim(glTeamDB(.Teams(1 - .Poss).ID).sName)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OffPts = glGA(glGlobal.RTSGame).Pts(0, .Poss)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefPts = glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)
            .Play.PlayType = 3
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 3
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = 0
            .Play.Player = 0
            ' PlayNumber 0 marks a spike and -1 a throw-away, following the Spike rule.
            If glSeasonRules.Spike Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 0 Else glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = -1
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).YardLine = .YardLine
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Team = .Poss
            ' The clock at the spike's snap is the pre-play clock minus the reduced charge.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Time = .Seconds + .LastTime - Spike
            ' The charge counts as possession time for the current drive's team: in GATeam row 1 +
            ' ScoringQtr, in the drive's TimePoss, and in row 21 while ScoringQtr is below 5.
            Player = glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).Team       'Keep track of stats' time possessions (Team)
            glGA(glGlobal.RTSGame).GATeam(1 + .ScoringQtr, Player) += Spike
            glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).TimePoss += Spike

            If .ScoringQtr < 5 Then glGA(glGlobal.RTSGame).GATeam(21, Player) += Spike

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Qtr = glGA(glGlobal.RTSGame).Quarter
            ' The clock is first given back LastTime - Spike and then loses S36. With Seconds 20,
            ' LastTime 25, Spike 6 and S36 6, it goes to 39 and then 33, the same result as
            ' GetSpikeTime.
            .Seconds = .Seconds + (.LastTime - Spike)
            .Play.ReturnYds = 0 : glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID

            .Seconds = .Seconds - S36                   'Time Gained
            If .Seconds > 0 Then
                If glSeasonRules.Spike Then ShowComm("Other\TimeOut", "Spike", "", False, False) Else ShowComm("Other\TimeOut", "ThrowOB", "", False, False)
            End If

            ' Passing stats and the drive's play count are updated only when time remains after
            ' the spike.
            If .Seconds > 0 Then            'If some time left
                UpdatePassStats()    'pbp Data moved up here
                glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).NoOfPlays += 1
            End If

            ' LastTime becomes the spike's own runoff, so a later timeout refund works on the
            ' spike, not on the play before it.
            .LastTime = S36
            .ClockStopped = True
            .HurryPlays = 0
            .FullPlay = False
            .Play24 = False

            AddtoPlaybyPlay()
            ' AddtoPlaybyPlay adds a new last entry, and that entry gets the spike's runoff.
            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Seconds = .LastTime
            UpdateDown(False)
        End With

    End Sub

    ''' <summary>
    ''' Works out the seconds the play just finished used and runs them off the clock. Time starts
    ''' as a code: 36 for a running clock, 24 for a clock that restarts on the ready, 12 for a
    ''' stopped clock, or below 12 for a fixed number of seconds. The code is then turned into
    ''' seconds and adjusted in order. sPen marks a call made for a penalty, which affects only the
    ''' drive play count.
    ''' </summary>
    Sub AddTime(Optional ByVal sPen As Boolean = False)
        Dim Time, Youngy As Integer : Dim NoTime, FullPlay, Play24, Good, Writen, TFC, InDown As Boolean
        Dim PBP As Integer = glGA(glGlobal.RTSGame).GAPBP.Count - 1
        ' Both flags are reset on every call; Last15 is then set again only in the last 15 seconds
        ' of quarters 2, 4 and 5 for a team in sHurry, with no try pending.
        glGame(glGlobal.RTSGame).ShowingPenalty = False : glGame(glGlobal.RTSGame).Last15 = False
        With glGame(glGlobal.RTSGame)
            If Not glGA(glGlobal.RTSGame).Quarter = 1 And Not glGA(glGlobal.RTSGame).Quarter = 3 And Not .Play.NeedXP Then
                If .Seconds <= 15 And .sHurry(.Poss) Then .Last15 = True
            End If

            ' TFC is set in a tied 4th quarter under 5:00 on 4th down with YardLine below 30; it
            ' forces the slow-down timing and blocks the hurry-up additions further down.
            If glGA(glGlobal.RTSGame).Quarter = 4 And .Seconds < 300 And glGA(glGlobal.RTSGame).Pts(0, .Poss) = glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                If .Down = 4 And .YardLine < 30 Then TFC = True
            End If

            Time = 36
            .Play.ActualPlayTime = 0
            ' Snapshot of the previous play's clock state, used by the penalty 21 case near the
            ' end.
            NoTime = .ClockStopped
            FullPlay = .FullPlay
            Play24 = .Play24
            .WhichTime = 0

            ' Out of bounds, or a fumble with FumblePlayerRec -1, stops the clock (12). TimeStopNo
            ' makes it 24 except in the last 2:00 of the 2nd, the last 5:00 of the 4th and of
            ' regular-season overtime; TimeStopNoC makes it 24 except in the last 2:00 of either
            ' half.
            If .Play.OB = True Or glGA(glGlobal.RTSGame).GAPBP(PBP).FumblePlayerRec = -1 Then
                Time = 12
                If glSeasonRules.TimeStopNo Then
                    Time = 24
                    If (glGA(glGlobal.RTSGame).Quarter = 2 Or .ActualQuarters Mod 4 = 2) And .Seconds <= 120 Then Time = 12
                    If (glGA(glGlobal.RTSGame).Quarter = 4 Or .ActualQuarters Mod 4 = 0) And .Seconds <= 300 Then Time = 12
                    If glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff And Not .Seconds > 300 Then Time = 12 'Regular season OT
                End If
                If glSeasonRules.TimeStopNoC Then
                    Time = 24
                    If (glGA(glGlobal.RTSGame).Quarter = 2 Or .ActualQuarters Mod 4 = 2) And .Seconds <= 120 Then Time = 12
                    If (glGA(glGlobal.RTSGame).Quarter = 4 Or .ActualQuarters Mod 4 = 0) And .Seconds <= 120 Then Time = 12
                End If
            End If
            ' Penalties stop the clock in the pro game and restart it on the ready in college;
            ' ClockPen forces 12, and the same TimeStopNo and TimeStopNoC windows apply.
            If .Play.PenNo > 0 Then
                Time = 12 : If glUserOpt.College Then Time = 24
                If glSeasonRules.ClockPen Then Time = 12
                If glSeasonRules.TimeStopNo Then
                    Time = 24
                    If (glGA(glGlobal.RTSGame).Quarter = 2 Or .ActualQuarters Mod 4 = 2) And .Seconds <= 120 Then Time = 12
                    If (glGA(glGlobal.RTSGame).Quarter = 4 Or .ActualQuarters Mod 4 = 0) And .Seconds <= 300 Then Time = 12
                    If glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff And Not .Seconds > 300 Then Time = 12 'Regular season OT
                End If
                If glSeasonRules.TimeStopNoC Then
                    Time = 24
                    If (glGA(glGlobal.RTSGame).Quarter = 2 Or .ActualQuarters Mod 4 = 2) And .Seconds <= 120 Then Time = 12
                    If (glGA(glGlobal.RTSGame).Quarter = 4 Or .ActualQuarters Mod 4 = 0) And .Seconds <= 120 Then Time = 12
                End If
            End If
            If .Play.PenNo > 0 And Not .Play.FlagDown Then
                If Time > 24 Then Time = 24
            End If
            ' A first down turns a running clock into 24 under ClockD1, and under ClockD1M2 only
            ' in the last 2:00 of quarters 2 and 4.
            If glGA(glGlobal.RTSGame).GAPBP(PBP).FirstDown And Time > 24 And glSeasonRules.ClockD1 Then Time = 24 'First and 10 stop clock
            If glGA(glGlobal.RTSGame).GAPBP(PBP).FirstDown And Time > 24 And glSeasonRules.ClockD1M2 Then  'First and 10 stop clock under 2 min
                If (glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter = 4) And .Seconds <= 120 Then Time = 24
            End If


            If .Play.TD = True Then Time = 12
            If .JustKickedFG = True Then Time = 12
            ' Touchdowns, field goals and incompletions stop the clock. Under NFLE an incompletion
            ' restarts on the ready except in the last 2:00 of the 2nd and the last 5:00 of the
            ' 4th, where the empty branches keep 12.
            If .Play.Incomplete = True Then
                Time = 12

                'Downhill
                If glSeasonRules.NFLE Then
                    If (glGA(glGlobal.RTSGame).Quarter = 2 Or .ActualQuarters Mod 4 = 2) And .Seconds <= 120 Then
                    ElseIf glGA(glGlobal.RTSGame).Quarter = 4 And .Seconds <= 300 Then
                    Else
                        Time = 24
                    End If
                End If

                'End Downhill

            End If
            If .Play.ThisPlay = 6 Then Time = 12
            ' The statements after the colon belong to the same If, so a change of possession
            ' gives 12, and under Time06 it gives 24 unless the play was a TD, a safety or
            ' ThisPlay 6. The next line does the same for COP, excluding ThisPlay 7.
            If Not .Play.OriginalPoss = .Poss Then Time = 12 : If glSeasonRules.Time06 Then If Not .Play.TD And Not .Play.SAF And Not .Play.ThisPlay = 6 Then Time = 24
            If .Play.COP = True Then Time = 12 : If glSeasonRules.Time06 Then If Not .Play.TD And Not .Play.SAF And Not .Play.ThisPlay = 7 Then Time = 24
            ' Kickoffs use fixed seconds below 12: 0 for out of bounds, a kick penalty or a
            ' touchback; a fRand draw for OSKR; 2 plus a draw for a recovered squib; otherwise 12.
            If .JustKickedOff Then
                If glGA(glGlobal.RTSGame).GAPBP(PBP).KickOB Or glGA(glGlobal.RTSGame).GAPBP(PBP).KickPen Then
                    Time = 0
                ElseIf .Play.OSKR = True Then
                    IRN("TimeOSKR") : Time = fRand(3, 1)
                ElseIf .Play.SquibRec = True Then
                    IRN("TimeSquibRec") : Time = 2 + fRand(3, 1)
                Else
                    Time = 12
                End If
                If .Play.TB = True Then Time = 0
            End If

            If .Play.NeedXP Then
                If Not .Play.TD Then If Not .JustKickedOff Then Time = 0
            End If
            If .Play.PenNo = 21 Then If .ClockStopped = True Then Time = 0
            ' A dead-ball NoPlay takes no time in the last 2:00 of the 2nd, the last 5:00 of the
            ' 4th or of regular-season overtime, or whenever the clock was already stopped.
            If .Play.NoPlay = True Then
                If (glGA(glGlobal.RTSGame).Quarter = 2 Or .ActualQuarters Mod 4 = 2) And .Seconds <= 120 Then Time = 0
                If (glGA(glGlobal.RTSGame).Quarter = 4 Or .ActualQuarters Mod 4 = 0) And .Seconds <= 300 Then Time = 0
                If glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff And Not .Seconds > 300 Then Time = 0 'Regular season OT
                If .ClockStopped Then Time = 0
            End If

            ' Injury types 1 to 6 outside the two-minute windows stop a running clock at 12, and
            ' the entry is marked -3 as an injury stoppage that costs no timeout.
            If glGA(glGlobal.RTSGame).GAPBP(PBP).InjuryType > 0 And glGA(glGlobal.RTSGame).GAPBP(PBP).InjuryType < 7 Then
                If Not ((glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter > 3) And .Seconds < 120) Then
                    If Time > 12 Then
                        Time = 12
                        glGA(glGlobal.RTSGame).GAPBP(PBP).Timeout = -3
                        ShowComm("Other\TimeOut", "InjuryTimeout", "", False, False)
                    End If
                End If
            End If

            ' HurryPlays counts running-clock plays in a row by a hurry-up offense; any other
            ' clock code or a change of possession resets it.
            If Time = 36 Then
                If .Hurry(.OldPoss) Then .HurryPlays += 1
            Else
                .HurryPlays = 0
            End If

            If Not .Poss = .OldPoss Then .HurryPlays = 0
            .FullPlay = False : .Play24 = False
            IRN("Playtime")
            ' ActualPlayTime is snap to whistle: S12 plus a draw, 3 more for Play 6. In the last
            ' 15 seconds an sHurry offense uses a flat S12 with small changes for incompletions,
            ' Play 6 and Play 5.
            .Play.ActualPlayTime = glTiming.S12 + fRand(glTiming.S12R, 1)
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 6 Then .Play.ActualPlayTime = .Play.ActualPlayTime + 3
            If .Last15 Then
                If .sHurry(.OldPoss) Then
                    .Play.ActualPlayTime = glTiming.S12
                    If .Play.PassLength = 5 And Not .Play.PlayNumber = 4 Then IRN("Playtime S12+-Pass") : .Play.ActualPlayTime -= fRand(2, 1) 'Pass incomplete
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 6 Then .Play.ActualPlayTime += 2 'Scramble
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 5 Then .Play.ActualPlayTime += fRand(3, 1) - 1 'punt

                ElseIf .Hurry(.OldPoss) Then
                    IRN("Playtime S12+")
                    .Play.ActualPlayTime = glTiming.S12
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 6 Then .Play.ActualPlayTime = .Play.ActualPlayTime + 2 'Scramble
                End If
            End If

            Select Case Time
                ' Fixed-second codes are used as they stand and mark the result Good, which skips
                ' the return and hurry additions below.
                Case Is < 12    'Already played
                    Good = True
                    .ClockStopped = True : .FullPlay = False : .Play24 = False
                Case 12                     'Normal incomplete pass

                    IRN("Time 12S")
                    ' Stopped-clock plays take S12 plus a draw, TimingInc plus a draw for
                    ' incompletions, or ActualPlayTime in the last 15 seconds; GoForEZ caps them
                    ' at 7.
                    Time = glTiming.S12 + fRand(glTiming.S12R, 1)
                    If .Play.Incomplete Then IRN("Time 12S Inc") : Time = glOptions.TimingInc + fRand(glOptions.TimingIncR, 1) 'incomplete pass, different time
                    If .Last15 = True Then Time = .Play.ActualPlayTime
                    .ClockStopped = True : .FullPlay = False : .Play24 = False
                    If .Play.GoForEZ = True Then If Time > 7 Then Time = 7
                    Good = True
                    If .JustKickedOff Then
                        If .Play.TD Then
                            IRN("Time 12S KO") : Time = 14 + fRand(2, 1)
                        ElseIf .Play.ReturnYds > 0 Then
                            ' Kickoff returns take 3 + Round(1 + yards / 10) plus a draw;
                            ' Math.Round rounds halves to even, so 25 yards gives Round(3.5) = 4
                            ' and 15 yards gives Round(2.5) = 2.
                            IRN("Time 12S KO") : Time = 3 + Math.Round(1 + (.Play.ReturnYds / 10), 0) + fRand(2, 1)
                        Else
                            IRN("Time 12S KO") : Time = 2 + fRand(2, 1)
                        End If
                    End If
                    If .JustKickedFG Then If Time > 4 Then Time = 4
                    If .ReturnFG > 0 Then If .Play.TD Then IRN("Time 12S ReturnFG") : Time = 10 + fRand(2, 1) Else IRN("Time 12S ReturnFG") : Time = 4 + Math.Round(1 + (.Play.ReturnYds / 10), 0) + fRand(2, 1)
                    ' Each Else pairs with the nearest If, so punts take 14 plus a draw for a TD,
                    ' 4 + Round(1 + yards / 10) plus a draw for a return, and 4 plus a draw
                    ' otherwise.
                    If .Play.ThisPlay = 5 Then If .Play.TD Then IRN("Time 12S Punt") : Time = 14 + fRand(2, 1) Else If .Play.ReturnYds > 0 Then IRN("Time 12S Punt") : Time = 4 + Math.Round(1 + (.Play.ReturnYds / 10), 0) + fRand(2, 1) Else IRN("Time 12S Punt") : Time = 4 + fRand(2, 1)

                    If .Play.Hurry And Not .Last15 Then Time = Time + 2
                    Select Case .Play.ThisPlay
                        Case 1, 2, 9
                            Time = Time + 1
                    End Select

                Case 24
                    .Play.CanTO = True : IRN("Time 24S")
                    ' Restart-on-ready plays take S24 plus a draw, less half of PlayAdj / 1.4 when
                    ' no hurry or slow-down is on. PlayAdj is clamped to -6..18; 18 removes
                    ' Int(6.43) = 6, and -6 adds 3 because Int rounds -2.14 down to -3.
                    Time = glTiming.S24 + fRand(glTiming.S24R, 1)
                    Dim PlayAdj As Integer = glTeamDB(.Teams(.Play.OriginalPoss).ID).PlayAdj

                    If PlayAdj > 18 Then PlayAdj = 18
                    If PlayAdj < -6 Then PlayAdj = -6
                    If Not .Hurry(.Play.OriginalPoss) Then
                        If .SlowDown(.Play.OriginalPoss) = 0 And Not .Play.SlowDownTiming Then Time = Time - (Int(PlayAdj / 1.4 / 2))
                    End If
                    If .Play.NoPlay Then Time = Time - glTiming.NoPlay
                    .ClockStopped = False
                    If .Play.PenNo > 0 Then .ClockStopped = True
                    If .Play.COP Then .ClockStopped = True
                    .WhichTime = 1 : .Play24 = True : IRN("Time- time-1")
                    If fRand(100, 1) <= glOptions.TimingAdj Then If Not glUserOpt.College Then Time = Time - 1       'College timing has never been adjusted
                    If Time > 20 Then If .Pace(.Play.OriginalPoss) = 1 Then Time = Time - 4 'Hurry-Up offense
                ' A running clock takes S36SD plus a draw for TFC or any slow-down, capped at
                ' S36SD + S36SDR - 3 when Seconds is below that. Otherwise it takes S36 plus a
                ' draw, less Int(PlayAdj / 1.4) unless hurrying: 18 removes 12 and -6 adds 5.
                Case 36

                    .Play.CanTO = True : .ClockStopped = False
                    If TFC Or .SlowDown(.Play.OriginalPoss) Or .Play.SlowDownTiming Or .Pace(.Play.OriginalPoss) = -1 Then
                        IRN("Time 36sd Punt") : Time = glTiming.S36SD + fRand(glTiming.S36SDR, 1)
                        If .Seconds < glTiming.S36SD + glTiming.S36SDR - 3 Then Time = glTiming.S36SD + glTiming.S36SDR - 3
                        .WhichTime = 2
                    Else
                        IRN("Time 36s")
                        Time = glTiming.S36 + fRand(glTiming.S36R, 1)
                        If .Last15 Then If .sHurry(.Play.OriginalPoss) Then Time = glTiming.S36
                        If .Pace(.Play.OriginalPoss) = 1 Then Time = Time - 4
                        Dim PlayAdj As Integer = glTeamDB(.Teams(.Play.OriginalPoss).ID).PlayAdj
                        If PlayAdj > 18 Then PlayAdj = 18
                        If PlayAdj < -6 Then PlayAdj = -6
                        If Not .Hurry(.Play.OriginalPoss) Then Time = Time - (Int(PlayAdj / 1.4))
                        .WhichTime = 3
                    End If
                    ' In college with no slow-down, games with an option offense (Type 5) lose 2
                    ' more seconds, or 3 with RUN3, and teams whose Year is before 1980 lose 2.
                    If Not TFC And .SlowDown(0) = 0 And .SlowDown(1) = 0 And glUserOpt.College Then
                        If Not .Play.SlowDownPlay Then
                            If .Teams(0).Type = 5 Or .Teams(1).Type = 5 Then                     'Options
                                If .Teams(0).RUN3 Or .Teams(1).RUN3 Then Time = Time - 1
                                Time = Time - 2
                            End If
                            If Val(.Teams(.Play.OriginalPoss).Year) < 1980 Then Time = Time - 2   'College Offense pre-1980
                        End If
                    End If
                    ' Every running-clock play loses one more second, and NFL games lose another
                    ' with a TimingAdj percent chance.
                    Time = Time - 1
                    IRN("Timing Adj-1")
                    If fRand(100, 1) <= glOptions.TimingAdj Then If Not glUserOpt.College Then Time = Time - 1       'College timing has never been adjusted
                    .ClockStopped = False
                    .FullPlay = True
            End Select

            ' Outside the last 15 seconds, a hurry-up ThisPlay 10, 9 or 8 adds 4, 3 or 2 seconds
            ' to both Time and ActualPlayTime.
            If Not .Last15 Then
                If .Hurry(.Play.OriginalPoss) Then
                    If Not .Play.NeedXP And Not .JustKickedOff Then
                        If .Play.ThisPlay = 10 Then
                            Time = Time + 4
                            .Play.ActualPlayTime = .Play.ActualPlayTime + 4
                        ElseIf .Play.ThisPlay = 9 Then
                            Time = Time + 3
                            .Play.ActualPlayTime = .Play.ActualPlayTime + 3
                        ElseIf .Play.ThisPlay = 8 Then
                            Time = Time + 2
                            .Play.ActualPlayTime = .Play.ActualPlayTime + 2
                        End If
                    End If
                End If
            End If

            ' In college, with the clock running and no penalty return, penalty 2 under 1:00 of a
            ' half adds 10 seconds under FS10 and allows a timeout.
            If .Play.PenReturn = 0 And glUserOpt.College And Not .ClockStopped Then
                If .Play.PenNo = 2 And (glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter = 4 Or .ActualQuarters Mod 2 = 0) And .Seconds < 60 Then
                    If glSeasonRules.FS10 Then Time = Time + 10 : .Play.CanTO = True
                End If

            End If

            ' For ThisPlay 12, any figure above S24 + S24R is replaced by glTiming.Kneel with the
            ' clock running.
            If .Play.ThisPlay = 12 Then If Time > glTiming.S24 + glTiming.S24R Then .ClockStopped = False : Time = glTiming.Kneel
            If Not Good Then
                ' Non-Good plays add a second per 10 return yards beyond 20: 45 yards gives
                ' Int(4.5) - 2 = 2.
                Youngy = Int(.Play.ReturnYds / 10) - 2
                If Youngy > 0 Then Time = Time + Youngy
            End If
            ' Return and fumble yards over 10 lengthen ActualPlayTime by one second per 10 yards.
            If .Play.ReturnYds + Math.Abs(glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds) > 10 Then .Play.ActualPlayTime = .Play.ActualPlayTime + Int((.Play.ReturnYds + Math.Abs(glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds)) / 10)

            If .Play.Incomplete Then
                If .Play.PassLength = 1 Or glGA(glGlobal.RTSGame).GAPBP(PBP).HailMary Then
                    Time = Time + 3 : .Play.ActualPlayTime = .Play.ActualPlayTime + 3
                ElseIf .Play.PassLength = 2 Then
                    Time = Time + 1 : .Play.ActualPlayTime = .Play.ActualPlayTime + 1
                End If

            End If

            ' Hurry-up offenses add Hurry1 on the first straight running play and Hurry2 on the
            ' second. An sHurry offense adds Hurry2 + 4 after that, less 4 plus a draw in the last
            ' 15 seconds. WhichTime gains 10 or 20 as a record of which was applied.
            If Not Good And Not .Play.SquibRec And Not TFC Then
                If .Hurry(.Play.OriginalPoss) Then
                    If .HurryPlays = 1 Then
                        Time = Time + glTiming.Hurry1 : .WhichTime = .WhichTime + 10
                    ElseIf .HurryPlays = 2 Then
                        Time = Time + glTiming.Hurry2 : .WhichTime = .WhichTime + 20
                    ElseIf .sHurry(.Play.OriginalPoss) Then
                        Time = Time + glTiming.Hurry2 + 4 : If .Last15 Then Time = Time - (4 + fRand(2, 1))
                        .WhichTime = .WhichTime + 20
                    End If
                End If
            End If
            If .JustKickedOff Then If glSeasonRules.Time06 Then Time = Time + 4
            If glGA(glGlobal.RTSGame).GAPBP(PBP).HailMary Then If Time < 8 Then Time = 8
            ' Penalty 21 charges the rest of a normal play: 0 if the clock had been stopped, 25 -
            ' LastTime after a restart-on-ready play, else S36 + S36R - LastTime.
            If .Play.PenNo = 21 Then
                Good = False
                If NoTime = True Then
                    Time = 0
                ElseIf Play24 = True Then
                    Time = 25 - .LastTime
                Else
                    Time = glTiming.S36 + glTiming.S36R - .LastTime
                End If
            End If
            If glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 25 Then
                Time = 3
                .Play.ActualPlayTime = 3
            End If

            ' NFL two-minute mark: when a play would take a clock above 2:00 below it, the clock
            ' stops. It stops at exactly 2:00 unless ActualPlayTime alone crosses the mark, in
            ' which case that is charged and timeouts are barred. Seconds 135, Time 30 and
            ' ActualPlayTime 6 give a charge of 15; Seconds 125 with ActualPlayTime 7 gives a
            ' charge of 7.
            If Not glUserOpt.College Then
                If glGA(glGlobal.RTSGame).Quarter Mod 2 = 0 Or .ActualQuarters Mod 2 = 0 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff) Then
                    If .Seconds > 120 Then
                        If .Seconds - Time < 120 Then
                            If .Seconds < 129 Then
                                .Play.CanTO = False : .ClockStopped = True
                            End If
                            If .Seconds - .Play.ActualPlayTime < 120 And Not .Delay Then
                                Time = .Play.ActualPlayTime : .Play.CanTO = False : .ClockStopped = True
                            Else
                                Time = .Seconds - 120
                            End If

                            Writen = True : .FullPlay = False : .Play24 = False
                        End If
                    End If

                End If
            End If

            If .Play.ThisPlay = 4 Or .Play.ThisPlay = 3 Then If .Play.PassLength > 2 Then InDown = True
            If Good And InDown Then
                If glGA(glGlobal.RTSGame).Quarter Mod 2 = 0 Or .ActualQuarters Mod 2 = 0 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff) Then
                    ' A stopped-clock deep pass late in a half that would use all of 7 to S12 +
                    ' S12R seconds leaves 1 second on the clock.
                    If Time > .Seconds And .Seconds > 6 And .Seconds <= glTiming.S12 + glTiming.S12R Then
                        Time = .Seconds - 1
                    End If
                End If
            End If

            ' A declined defensive penalty runs off every remaining second; the cap below keeps
            ' every other charge within Seconds.
            If .Play.DefDecline Then Time = .Seconds

            If Time > .Seconds Then Time = .Seconds
            If .Play.ActualPlayTime > .Seconds Then .Play.ActualPlayTime = .Seconds

            ' The drive's play count rises only outside penalty calls, on penalty returns or the
            ' listed penalty numbers, and only for entries not of the excluded Play codes, PT2 or
            ' NoPlay. Any counted play other than Play 13 clears the drive's Kneel flag.
            If Not sPen Or .Play.PenReturn Or (.Play.PenNo = 9 Or .Play.PenNo = 11 Or .Play.PenNo = 12 Or .Play.PenNo = 15 Or .Play.PenNo = 16 Or .Play.PenNo = 23 Or .Play.PenNo = 24) Then
                If Not glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 14 And Not glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 16 And Not glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 15 And
                   Not glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 27 And Not .Play.ThisPlay = 8 And Not glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 8 And
                   Not glGA(glGlobal.RTSGame).GAPBP(PBP).PT2 And Not glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 38 And Not glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 39 And
                   Not glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 9 And Not glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 22 And Not glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 18 And
                   Not glGA(glGlobal.RTSGame).GAPBP(PBP).NoPlay Then
                    glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).NoOfPlays += 1
                    If Not glGA(glGlobal.RTSGame).GAPBP(PBP).Play = 13 Then glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).Kneel = False
                End If
            End If

            ' College overtime and tries take no time.
            If glGA(glGlobal.RTSGame).OT And glUserOpt.College Then Time = 0
            If .Play.NeedXP Then
                If Not .Play.TD Then
                    If Not .JustKickedOff Then
                        Time = 0
                    End If
                End If
            End If

            ' Any running charge is at least the play's own snap-to-whistle time, still capped at
            ' the clock, unless Delay is set.
            If .Play.ActualPlayTime > Time And Time > 0 And Not .Delay Then
                Time = .Play.ActualPlayTime
                If Time > .Seconds Then Time = .Seconds
            End If

            If .JustKickedFG Then
                If Time > 4 Then Time = 4
                If Time > .Seconds Then Time = .Seconds
                .Play.ActualPlayTime = Time
            End If
            ' LastTime keeps the charge so CallTimeOut, SpikeBall and GetSpikeTime can give part
            ' of it back.
            .Seconds = .Seconds - Time
            If .Seconds < 0 Then .Seconds = 0
            .LastTime = Time

            ' Crossing 4:00 in an even quarter or regular-season overtime sets ClockWatch for both
            ' teams: 250 going to 230 sets it.
            If .Seconds + .LastTime >= 240 And .Seconds <= 240 And (glGA(glGlobal.RTSGame).Quarter Mod 2 = 0 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff)) Then
                .ClockWatch(0) = True : .ClockWatch(1) = True
            End If
            ' Timeouts are barred after a play that ran the clock out, on a stopped clock, and
            ' after a safety, touchdown or good kick.
            If .Seconds = 0 Then If .Play.ActualPlayTime >= Time Then .Play.CanTO = False
            If .ClockStopped = True Then .Play.CanTO = False
            If glGA(glGlobal.RTSGame).GAPBP(PBP).SAF Or glGA(glGlobal.RTSGame).GAPBP(PBP).TD Or glGA(glGlobal.RTSGame).GAPBP(PBP).Good Then .Play.CanTO = False
            ' In the two-minute windows an injury lets InjuryTeam (-1 for none) spend a timeout
            ' through CallTimeOut if it has one and timeouts are allowed.
            If glGA(glGlobal.RTSGame).GAPBP(PBP).InjuryType > 0 And glGA(glGlobal.RTSGame).GAPBP(PBP).InjuryType < 7 Then
                If (glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter > 3) And .Seconds < 120 Then
                    Dim Temp As Integer = .InjuryTeam
                    If .Play.CanTO Then If Not Temp = -1 Then If .TimeOuts(Temp) > 0 Then CallTimeOut(Temp, False, True)
                End If
            End If

            If .Play.NoPlay Then .ClockStopped = True
        End With
    End Sub

    ''' <summary>
    ''' False only in quarter 2 or beyond quarter 3, under 2:00, when the OldPoss team has no
    ''' timeouts left; True in every other case.
    ''' </summary>
    Function fTOInj() As Boolean
        'Used to check for valid Injury after solving for Time to see if team can call a timeout

        fTOInj = True

        If glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter > 3 Then
            If glGame(glGlobal.RTSGame).Seconds < 120 Then
                If glGame(glGlobal.RTSGame).TimeOuts(glGame(glGlobal.RTSGame).OldPoss) = 0 Then
                    fTOInj = False
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Picks the online clock-watch setting. The side on offense decides; if its setting is 4, the
    ''' defense's is used instead. If either side's setting is 5, the other side's setting replaces
    ''' the result unless that one is 4. A side that matches no team leaves CWDecision as it was.
    ''' </summary>
    Sub InternetCWDecision()

        With glGame(glGlobal.RTSGame)
            If glInternet.ClientTeam = .Poss Then glInternet.CWDecision = glInternet.ClientClockwatch
            If glInternet.ServerTeam = .Poss Then glInternet.CWDecision = glInternet.ServerClockwatch

            If glInternet.CWDecision = 4 Then
                If glInternet.ClientTeam = 1 - .Poss Then glInternet.CWDecision = glInternet.ClientClockwatch
                If glInternet.ServerTeam = 1 - .Poss Then glInternet.CWDecision = glInternet.ServerClockwatch
            End If

            If glInternet.ClientClockwatch = 5 Then
                If Not glInternet.ServerClockwatch = 4 Then glInternet.CWDecision = glInternet.ServerClockwatch
            End If

            If glInternet.ServerClockwatch = 5 Then
                If Not glInternet.ClientClockwatch = 4 Then glInternet.CWDecision = glInternet.ClientClockwatch
            End If
        End With
    End Sub

    ''' <summary>
    ''' Brings the clock and timeouts up to date after a timeout, spike or kickoff penalty: the
    ''' snapshot the internet update page prints, as UpdateSnapshot_Snap sets it at the snap, and the
    ''' scoreboard of a game on screen (DisplayScoreboard draws nothing in autoplay).
    ''' </summary>
    Sub UpdateTime()
        With glGame(glGlobal.RTSGame)
            glLUD.Timeout(0) = .TimeOuts(0)
            glLUD.Timeout(1) = .TimeOuts(1)
            ' The line shows the clock from fGetTime, then " - " and either "OT" or fGetTH for the
            ' quarter.
            glLUD.TimeString = fGetTime() & " - "
            If glGA(glGlobal.RTSGame).Quarter = 5 Then
                glLUD.TimeString &= "OT"
            Else
                glLUD.TimeString &= fGetTH(glGA(glGlobal.RTSGame).Quarter)
            End If
            If .AutoPlay = False Or .Viewing = True Then Game_ToGame.DisplayScoreboard(True)
        End With
    End Sub

    ''' <summary>
    ''' Runs after every play, before the next one is set up. With time left, or a try still to
    ''' come, nothing changes. Otherwise the quarter ends: after the 1st and 3rd the teams change
    ''' ends and play on; after the 2nd the second half starts with a kickoff (NewQTR, which
    ''' FallThrough hands to ClearQuarter). After the 4th a game that is not level is over, and a
    ''' level one goes to overtime (OT) with its own toss. Pro overtime is a period that starts with
    ''' a kickoff; a team that gains the ball there has one more OTPoss. Any lead ends it at once
    ''' (before a try), unless the 2010 or 2022 rules still owe the first kicking team (OT1st) its
    ''' possession (fGet2010OTOverNew, fGet2022OTOver). A level pro overtime period ends a
    ''' regular-season game as a tie; a playoff game plays further periods, changing ends or
    ''' kicking off again as after the 1st and 2nd quarters. College overtime has no clock: it is
    ''' a series of possessions from the 75, each ending with a score (after the try) or when the
    ''' ball changes hands, and it ends when, after equal possessions, the scores differ; until
    ''' then SetOTPoss sets up the next one. ActualQuarters counts every period played, Quarter
    ''' stops at 5.
    ''' </summary>
    Sub CheckEndOfPeriod()
        With glGame(glGlobal.RTSGame)
            If .AllOver Then Exit Sub
            Dim bLevel As Boolean = glGA(glGlobal.RTSGame).Pts(0, 0) = glGA(glGlobal.RTSGame).Pts(0, 1)
            If glGA(glGlobal.RTSGame).OT And Not glUserOpt.College Then
                ' A possession counts only when Poss changed on this play, and the count is raised
                ' before the end-of-overtime test reads it.
                If .Poss <> .OldPoss Then .OTPoss(.Poss) += 1
                ' Each rule check returns True when its rule is off, so with neither rule on, any
                ' lead ends the game.
                If Not bLevel And fGet2010OTOverNew() And fGet2022OTOver() Then
                    GameOver()
                    Exit Sub
                End If
            End If
            If glGA(glGlobal.RTSGame).OT And glUserOpt.College Then
                ' FinaliseToss counts the first series; a watched autoplay game skips the toss, so
                ' there it is counted after its first snap.
                If .OTPoss(0) + .OTPoss(1) = 0 Then .OTPoss(.OldPoss) = 1
                ' A score leaves the kickoff (6) to come, which college overtime never plays.
                If .Play.ThisPlay <> 6 And (.Play.NeedXP Or .Poss = .OldPoss) Then Exit Sub
                ' Equal series with unequal scores ends the game; otherwise SetOTPoss hands over
                ' the next series.
                If .OTPoss(0) = .OTPoss(1) And Not bLevel Then GameOver() Else SetOTPoss()
                Exit Sub
            End If
            ' A pending try holds the period open, except after ThisPlay 6.
            If .Play.ThisPlay <> 6 And .Play.NeedXP Then Exit Sub
            If .Seconds > 0 Then Exit Sub

            ' From the 4th quarter on, a lead ends the game, and a regular-season overtime period
            ' ends it regardless of the score.
            If glGA(glGlobal.RTSGame).Quarter >= 4 And (Not bLevel Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff)) Then
                GameOver()
                Exit Sub
            End If

            .ActualQuarters += 1
            ' Quarter stops at 5 while ActualQuarters keeps counting: a level playoff game goes 5
            ' (kickoff), 6 (change of ends), 7 (kickoff), and so on.
            If glGA(glGlobal.RTSGame).Quarter < 5 Then glGA(glGlobal.RTSGame).Quarter += 1
            ' Each new period gets its length from GetQuarterLength, and every overtime period
            ' uses the quarter-5 length.
            .Seconds = GetQuarterLength(glGA(glGlobal.RTSGame).Quarter)
            .ClockStopped = True
            If glGA(glGlobal.RTSGame).Quarter = 5 Then glGA(glGlobal.RTSGame).OT = True
            ' A new half (ActualQuarters 3, 5, 7 ...) starts with a kickoff, any other quarter with
            ' a change of ends.
            If .ActualQuarters Mod 2 = 1 Then
                .NewQTR = True
            Else
                .Left(0) = Not .Left(0)
                .Left(1) = Not .Left(1)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sets up the next college overtime series (the count of each team's is in OTPoss). The team
    ''' that has had fewer series takes the ball; after a full round the team that had the last one
    ''' starts the next, so the order alternates. The try flag left by a score is dropped, NewQTR
    ''' has ClearQuarter place the ball, and the series' first play is marked for the box score.
    ''' FinaliseToss (or CheckEndOfPeriod, with no toss shown) counts the first series.
    ''' </summary>
    Sub SetOTPoss()
        With glGame(glGlobal.RTSGame)
            ' Example: with OTPoss 1 and 1 and OldPoss 1, team 1 takes a third series (OTPoss(1) =
            ' 2); the next call finds 1 against 2 and gives team 0 the ball.
            If .OTPoss(0) = .OTPoss(1) Then
                .Poss = .OldPoss
            ElseIf .OTPoss(0) < .OTPoss(1) Then
                .Poss = 0
            Else
                .Poss = 1
            End If
            .OTPoss(.Poss) += 1
            .Play.NeedXP = False
            .NewQTR = True
            .OT1stPlay = True
        End With
    End Sub

    ''' <summary>
    ''' Ends the game. A game played through AIGame (autoplay and previews) is finished by its
    ''' caller; any other, on screen or in a simulcast, is archived here by FinishGame, and the
    ''' summary shown when it is the game on screen (after autoplay from the stadium, by APG_Click
    ''' once its loop ends).
    ''' </summary>
    Sub GameOver()
        With glGame(glGlobal.RTSGame)
            ' The flags are set before the AIGame exit, so the caller finds the game finished, and
            ' AllOver makes later CheckEndOfPeriod calls return at once.
            .AllOver = True
            .Finished = True
            .ClockStopped = True
            If Game_Run.InAIGame Then Exit Sub
            Engine_FinishGame.FinishGame()
            If .AutoPlay = False Then ShowStadiumSummary()
        End With
    End Sub

End Module
