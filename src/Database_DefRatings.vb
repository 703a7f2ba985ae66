''' <summary>
''' Computes per-player rating shares for the team in glGlobal.Team: offensive-line run and pass
''' blocking, defensive run stopping, pass coverage, LPC, interceptions and sacks. Each routine
''' turns a team statistic into a target total and stores it on glTeamDB. Eligible glDefDB players
''' get a base score from their Starter and Star flags. The best few are kept and nudged one point
''' at a time until their scores add up to the target, and unselected players inherit the smallest
''' selected score. AdjustDR is the entry point, and it runs SetSack before SetDefRun and SetDefPC
''' because those two read the SackDef values SetSack writes.
''' </summary>
Module Database_DefRatings

    ''' <summary>
    ''' Entry point. It derives workload-weighted RB and QB averages from glPlayersDB and uses them
    ''' to rebuild both offensive-line ratings. Unless sUpDate is True, it then recomputes all five
    ''' defensive ratings. sInitial is passed through, so the line routines either store a fresh
    ''' team target or reuse the one already saved.
    ''' </summary>
    Public Sub AdjustDR(ByVal sInitial As Boolean, Optional ByVal sUpDate As Boolean = False)

        ' sRB and sQB accumulate the weights (RPG and ATTS). sRBT and sQBT accumulate the rating
        ' times that weight, so each pair yields a weighted mean.
        Dim sRB, sQB As Integer
        Dim sRBT As Integer = 0
        Dim sQBT As Integer = 0
        Dim x As Integer
        'Set Initial Offensive Ratings

        For x = 1 To glPlayersDB.Count - 1
            ' Index 0 of glPlayersDB is skipped, and only players on the current team contribute.
            With glPlayersDB(x)
                If .Team = glGlobal.Team Then
                    ' An RB counts only when it has a position and RPGS is 0. Its weight is RPG.
                    ' For example, RPG 10 with Rat 5 plus RPG 5 with Rat 8 gives sRB 15 and sRBT
                    ' 90.
                    If .RB.Pos > 0 And .RB.RPGS = 0 Then
                        sRB += .RB.RPG
                        sRBT = CInt(sRBT + (.RB.Rat * .RB.RPG))
                    End If
                    ' QBs are weighted by ATTS, with HUR as the value being averaged.
                    If .QB.IsQB Then
                        sQB = sQB + .QB.ATTS
                        sQBT = CInt(sQBT + (.QB.HUR * .QB.ATTS))
                    End If
                End If
            End With
        Next

        ' Both weights must be positive, which avoids dividing by zero. With sRBT 90 and sRB 15
        ' the RB average passed on is 6. SetOffLineR uses only the first average and SetOffLineP
        ' only the second.
        If sRB > 0 And sQB > 0 Then
            SetOffLineR(CInt(sRBT / sRB), CInt(sQBT / sQB), sInitial)
            SetOffLineP(CInt(sRBT / sRB), CInt(sQBT / sQB), sInitial)
        End If 'Else did not click pass or Run 

        ' The order matters: SetSack fills SackDef before SetDefRun and SetDefPC read it to score
        ' linebacker-range players.
        If sUpDate = False Then
            SetInt()
            SetSack()
            SetDefRun()
            SetDefPC()
            SetPD()
        End If

    End Sub

    ''' <summary>
    ''' Shares the team LPC target among players with DefPos above 20. The top five by base score
    ''' are adjusted until they sum to the target. The remaining players in that group get the
    ''' lowest adjusted score.
    ''' </summary>
    Public Sub SetPD()

        Dim x, y, xx As Integer
        Dim a, aa As Integer
        Dim aPos(0) As Integer
        Dim aYrRat(0) As Integer
        Dim aRun(0) As Integer
        Dim aInjRat(0) As Integer
        Dim z As Integer
        Dim b(0) As Integer
        Dim c(0) As Integer
        Dim d(0) As Integer
        Dim q As Integer
        Dim NotOrdered As Boolean
        Dim sMAX, tTot As Integer
        ' A larger LPD gives a smaller target. For example, LPD 4 gives 30 - 12 = 18. The value is
        ' written to DefLPC and drives all adjustment below.
        Dim TeamValue As Integer = CInt(30 - glTeamDB(glGlobal.Team).LPD * 3)


        glTeamDB(glGlobal.Team).DefLPC = TeamValue

        'Reset Arrays
        ReDim aPos(0)
        ReDim aYrRat(0)
        ReDim aRun(0)
        ReDim b(0)
        ReDim c(0)
        ReDim d(0)
        ReDim aPos(0)
        ReDim aYrRat(0)
        ReDim aInjRat(0)

        q = 0

        ' LPCDef is zeroed for every eligible player during the scan. The later fill step relies
        ' on that 0 to find players who were not selected. The arrays are 1-based, and slot 0
        ' stays unused.
        For x = 1 To glDefDB.Count - 1
            With glDefDB(x)
                If .Def.DefPos > 20 And .Team = glGlobal.Team Then
                    q = q + 1 'Increase Number of People to Ratings
                    .Def.LPCDef = 0
                    ReDim Preserve aPos(q)
                    ReDim Preserve aYrRat(q)
                    ReDim Preserve aRun(q)
                    ReDim Preserve aInjRat(q)
                    aPos(q) = x
                    ' The base score is 4 plus 3 per Starter(1) and 3 per Star(1). For example, a
                    ' starter with Star(1) 2 scores 4 + 3 + 6 = 13.
                    aYrRat(q) = 4 + (.Def.Starter(1) * 3) + (.Def.Star(1) * 3)
                    ' This priority key is lower for more prominent players: Star 2 gives 200,
                    ' Star 1 gives 300, a starter gives 400, and anyone else 500. SackNum and
                    ' IntNum are added on top. It decides who is adjusted first later.
                    If .Def.Star(1) = 2 Then
                        aRun(q) = 200
                    ElseIf .Def.Star(1) = 1 Then
                        aRun(q) = 300
                    ElseIf .Def.Starter(1) = 1 Then
                        aRun(q) = 400
                    Else
                        aRun(q) = 500
                    End If
                    aRun(q) = aRun(q) + .Def.SackNum + .Def.IntNum
                    aInjRat(q) = .InjRat
                End If
            End With
        Next

        '*** Sort Players by Rating
        Do
            ' This is a bubble sort that repeats until a full pass makes no swap. It orders by
            ' base score descending and moves all four parallel arrays together so each index
            ' still describes one player.
            NotOrdered = True
            For x = 1 To q - 1
                If aYrRat(x) < (aYrRat(x + 1)) Then
                    z = aYrRat(x)
                    aYrRat(x) = aYrRat(x + 1)
                    aYrRat(x + 1) = z
                    z = aInjRat(x)
                    aInjRat(x) = aInjRat(x + 1)
                    aInjRat(x + 1) = z
                    z = aPos(x)
                    aPos(x) = aPos(x + 1)
                    aPos(x + 1) = z
                    z = aRun(x)
                    aRun(x) = aRun(x + 1)
                    aRun(x + 1) = z
                    NotOrdered = False
                ElseIf aYrRat(x) = ((aYrRat(x + 1))) And aInjRat(x) > aInjRat(x + 1) Then
                    z = aYrRat(x)
                    aYrRat(x) = aYrRat(x + 1)
                    aYrRat(x + 1) = z
                    z = aPos(x)
                    aPos(x) = aPos(x + 1)
                    aPos(x + 1) = z
                    z = aInjRat(x)
                    aInjRat(x) = aInjRat(x + 1)
                    aInjRat(x + 1) = z
                    z = aRun(x)
                    aRun(x) = aRun(x + 1)
                    aRun(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        sMAX = 5
        ' At most five players are selected. With fewer eligible players, all of them are
        ' selected.
        If q < 5 Then sMAX = q
        a = 0
        tTot = 0

        For y = 1 To sMAX
            a = a + 1
            ReDim Preserve b(a)
            ReDim Preserve c(a)
            ReDim Preserve d(a)
            b(a) = aPos(y)
            c(a) = aYrRat(y)
            d(a) = aRun(y)
            tTot = tTot + aYrRat(y)
        Next

        ' tTot is now the excess of the selected base scores over the target. For example, scores
        ' 13, 10, 7, 7 and 4 against 18 leave 23 points to remove. A negative value means points
        ' must be added.
        tTot = tTot - TeamValue

        '*** Sort Players by Rating
        Do
            ' The selected players are re-sorted by the priority key, ascending. Star-2 players
            ' then come first and non-starters last.
            NotOrdered = True
            For x = 1 To a - 1
                If d(x) > (d(x + 1)) Then
                    z = d(x)
                    d(x) = d(x + 1)
                    d(x + 1) = z
                    z = b(x)
                    b(x) = b(x + 1)
                    b(x + 1) = z
                    z = c(x)
                    c(x) = c(x + 1)
                    c(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        aa = 0
        ' Each round walks the list from the front and takes one point per player until the excess
        ' is gone.
        If tTot > 0 Then 'Decrease Ratings
            Do
                aa = aa + 1
                For xx = 1 To a
                    ' In round 1, players with Star(1) equal to 2 keep their score. From round 2
                    ' on they lose points like everyone else.
                    If Not (aa = 1 And glDefDB(b(xx)).Def.Star(1) = 2) Then
                        ' Scores stop at 2 for the first ten rounds. After that the floor is
                        ' lifted so the loop can still reach the target.
                        If c(xx) > 2 Or aa > 10 Then
                            c(xx) = c(xx) - 1
                            tTot = tTot - 1
                        End If
                    End If
                    If tTot = 0 Then Exit For
                Next
            Loop Until tTot = 0
        End If

        aa = 0
        ' A shortfall is spread the other way. Each round adds one point per player, starting from
        ' the back of the priority order, so non-starters gain first.
        If tTot < 0 Then 'Increase Ratings
            Do
                aa = aa + 1
                For xx = a To 1 Step -1
                    ' Scores stop at 15 for the first ten rounds, then the cap is lifted.
                    If c(xx) < 15 Or aa > 10 Then
                        c(xx) = c(xx) + 1
                        tTot = tTot + 1
                    End If
                    If tTot = 0 Then Exit For
                Next
            Loop Until tTot = 0
        End If

        ' 100 is a starting value for the minimum search. After this loop sMAX holds the lowest
        ' score among the selected players.
        sMAX = 100
        'Update Ratings
        For y = 1 To a
            glDefDB(b(y)).Def.LPCDef = c(y)
            If c(y) < sMAX Then sMAX = c(y)
        Next
        ' Eligible players who were not selected still have LPCDef 0 from the scan, so each one
        ' receives that lowest selected score.
        For y = 1 To q
            If glDefDB(aPos(y)).Def.LPCDef = 0 Then glDefDB(aPos(y)).Def.LPCDef = sMAX
        Next

    End Sub

    ''' <summary>
    ''' Shares the team run-defense target between two groups: up to five players with DefPos 15 to
    ''' 17 and up to five with DefPos 18 to 20. The combined list is adjusted to the target.
    ''' Unselected players in each group are then filled from that group's lowest score.
    ''' </summary>
    Public Sub SetDefRun()
        ' For a college game whose current team has this particular name and year, RunDef is
        ' overwritten with 14.1 before the target is computed.
        If glUserOpt.College And glTeamDB(glGlobal.Team).Name = "Connecticut" And glTeamDB(glGlobal.Team).Year = 2018 Then
            glTeamDB(glGlobal.Team).RunDef = 14.1
        End If

        Dim x, y, xx As Integer
        Dim aa As Integer
        Dim db, Sack, SDP As Integer
        Dim aPos(0) As Integer
        Dim aYrRat(0) As Integer
        Dim aRun(0) As Integer
        Dim aInjRat(0) As Integer
        Dim bPos(0) As Integer
        Dim bYrRat(0) As Integer
        Dim bRun(0) As Integer
        Dim bInjRat(0) As Integer
        Dim z As Integer
        Dim q As Integer
        Dim NotOrdered As Boolean
        Dim sMAX, tTot As Integer
        Dim bb(0) As Integer
        Dim bc(0) As Integer
        Dim bd(0) As Integer
        Dim bq As Integer

        ' A higher RunDef gives a lower target. For example, RunDef 4 gives 60 - 20 = 40. With the
        ' overwritten 14.1, 60 - 70.5 = -10.5, and CInt rounds that to -10 using banker's
        ' rounding.
        Dim TeamValue As Integer = CInt(60 - glTeamDB(glGlobal.Team).RunDef * 5)
        glTeamDB(glGlobal.Team).DefRun = TeamValue

        'Reset Arrays
        ReDim aPos(0)
        ReDim aYrRat(0)
        ReDim aRun(0)
        ReDim aPos(0)
        ReDim aYrRat(0)
        ReDim aInjRat(0)

        q = 0

        For x = 1 To glDefDB.Count - 1
            With glDefDB(x)
                ' Group A is DefPos 15, 16 and 17. Every member has RunDef cleared so the fill
                ' step later can spot unselected players.
                If .Def.DefPos > 14 And .Def.DefPos < 18 And .Team = glGlobal.Team Then
                    q = q + 1 'Increase Number of People to Ratings
                    .Def.RunDef = 0
                    ReDim Preserve aPos(q)
                    ReDim Preserve aYrRat(q)
                    ReDim Preserve aRun(q)
                    ReDim Preserve aInjRat(q)
                    aPos(q) = x
                    ' The base depends on position: 5 for DefPos 17, 4 for 15 and 3 for 16. Each
                    ' starter flag and star level adds 3.
                    If .Def.DefPos = 17 Then
                        aYrRat(q) = 5 + (.Def.Starter(1) * 3) + (.Def.Star(1) * 3)
                    ElseIf .Def.DefPos = 15 Then
                        aYrRat(q) = 4 + (.Def.Starter(1) * 3) + (.Def.Star(1) * 3)
                    Else
                        aYrRat(q) = 3 + (.Def.Starter(1) * 3) + (.Def.Star(1) * 3)
                    End If
                    If .Def.Star(1) = 2 Then
                        aRun(q) = 200
                    ElseIf .Def.Star(1) = 1 Then
                        aRun(q) = 300
                    ElseIf .Def.Starter(1) = 1 Then
                        aRun(q) = 400
                    Else
                        aRun(q) = 500
                    End If
                    aRun(q) = aRun(q) + .Def.SackNum + .Def.IntNum
                    aInjRat(q) = .InjRat
                End If
            End With
        Next

        '*** Sort Players by Rating
        Do
            NotOrdered = True
            ' The group A arrays are ordered the same way as in SetPD: by base score descending,
            ' then by lower InjRat.
            For x = 1 To q - 1
                If aYrRat(x) < (aYrRat(x + 1)) Then
                    z = aYrRat(x)
                    aYrRat(x) = aYrRat(x + 1)
                    aYrRat(x + 1) = z
                    z = aInjRat(x)
                    aInjRat(x) = aInjRat(x + 1)
                    aInjRat(x + 1) = z
                    z = aPos(x)
                    aPos(x) = aPos(x + 1)
                    aPos(x + 1) = z
                    z = aRun(x)
                    aRun(x) = aRun(x + 1)
                    aRun(x + 1) = z
                    NotOrdered = False
                ElseIf aYrRat(x) = ((aYrRat(x + 1))) And aInjRat(x) > aInjRat(x + 1) Then
                    z = aYrRat(x)
                    aYrRat(x) = aYrRat(x + 1)
                    aYrRat(x + 1) = z
                    z = aPos(x)
                    aPos(x) = aPos(x + 1)
                    aPos(x + 1) = z
                    z = aInjRat(x)
                    aInjRat(x) = aInjRat(x + 1)
                    aInjRat(x + 1) = z
                    z = aRun(x)
                    aRun(x) = aRun(x + 1)
                    aRun(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        ReDim bPos(0)
        ReDim bYrRat(0)

        bq = 0

        For x = 1 To glDefDB.Count - 1
            With glDefDB(x)
                ' Group B is DefPos 18, 19 and 20. It is collected in its own arrays so each group
                ' contributes its own top five.
                If .Def.DefPos > 17 And .Def.DefPos < 21 And .Team = glGlobal.Team Then
                    bq = bq + 1 'Increase Number of People to Ratings
                    .Def.RunDef = 0
                    ReDim Preserve bPos(bq)
                    ReDim Preserve bYrRat(bq)
                    ReDim Preserve bInjRat(bq)
                    ReDim Preserve bRun(bq)
                    bPos(bq) = x
                    ' CInt of a True comparison is -1, so subtracting it adds 1 when SackDef
                    ' exceeds 9. For example, a starter with Star 1 and SackDef 12 scores 4 + 3 +
                    ' 3 + 1 = 11.
                    bYrRat(bq) = 4 + (.Def.Starter(1) * 3) + (.Def.Star(1) * 3) - CInt(.Def.SackDef > 9)
                    ' Sack production lowers the run score. SackNum 5 to 9 costs 1 point, and
                    ' above 9 costs 2.
                    Select Case .Def.SackNum
                        Case 5 To 9
                            bYrRat(bq) = bYrRat(bq) - 1
                        Case Is > 9
                            bYrRat(bq) = bYrRat(bq) - 2
                    End Select
                    If .Def.Star(1) = 2 Then
                        bRun(bq) = 200
                    ElseIf .Def.Star(1) = 1 Then
                        bRun(bq) = 300
                    ElseIf .Def.Starter(1) = 1 Then
                        bRun(bq) = 400
                    Else
                        bRun(bq) = 500
                    End If
                    bRun(bq) = bRun(bq) + .Def.SackNum + .Def.IntNum
                    bInjRat(bq) = .InjRat
                End If
            End With
        Next

        '*** Sort Players by Rating
        Do
            NotOrdered = True
            For x = 1 To bq - 1
                If bYrRat(x) < (bYrRat(x + 1)) Then
                    z = bYrRat(x)
                    bYrRat(x) = bYrRat(x + 1)
                    bYrRat(x + 1) = z
                    z = bInjRat(x)
                    bInjRat(x) = bInjRat(x + 1)
                    bInjRat(x + 1) = z
                    z = bPos(x)
                    bPos(x) = bPos(x + 1)
                    bPos(x + 1) = z
                    z = bRun(x)
                    bRun(x) = bRun(x + 1)
                    bRun(x + 1) = z
                    NotOrdered = False
                ElseIf bYrRat(x) = ((bYrRat(x + 1))) And bInjRat(x) > bInjRat(x + 1) Then
                    z = bInjRat(x)
                    bInjRat(x) = bInjRat(x + 1)
                    bInjRat(x + 1) = z
                    z = bYrRat(x)
                    bYrRat(x) = bYrRat(x + 1)
                    bYrRat(x + 1) = z
                    z = bPos(x)
                    bPos(x) = bPos(x + 1)
                    bPos(x + 1) = z
                    z = bRun(x)
                    bRun(x) = bRun(x + 1)
                    bRun(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        db = 5
        Sack = 5
        ' Up to five are taken from each group, so the combined list SDP holds at most ten
        ' entries. Group A entries come first.
        If q < 5 Then db = q
        If bq < 5 Then Sack = bq
        SDP = 0
        tTot = 0

        For y = 1 To db
            SDP = SDP + 1
            ReDim Preserve bb(SDP)
            ReDim Preserve bc(SDP)
            ReDim Preserve bd(SDP)
            bb(SDP) = aPos(y)
            bc(SDP) = aYrRat(y)
            bd(SDP) = aRun(y)
            tTot = tTot + aYrRat(y)
        Next

        'Sack
        For y = 1 To Sack
            ' The group B selections are appended after group A's. Their base scores go into the
            ' same total.
            SDP = SDP + 1
            ReDim Preserve bb(SDP)
            ReDim Preserve bc(SDP)
            ReDim Preserve bd(SDP)
            bb(SDP) = bPos(y)
            bc(SDP) = bYrRat(y)
            bd(SDP) = bRun(y)
            tTot = tTot + bYrRat(y)
        Next

        ' tTot is the combined base total minus the target. For example, 52 against a target of 40
        ' leaves 12 points to remove.
        tTot = tTot - TeamValue

        '*** Sort Players by Rating
        Do
            NotOrdered = True
            For x = 1 To SDP - 1
                ' The combined list is re-sorted by priority key only, so group A and group B
                ' players end up interleaved.
                If bd(x) > (bd(x + 1)) Then
                    z = bd(x)
                    bd(x) = bd(x + 1)
                    bd(x + 1) = z
                    z = bb(x)
                    bb(x) = bb(x + 1)
                    bb(x + 1) = z
                    z = bc(x)
                    bc(x) = bc(x + 1)
                    bc(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        aa = 0
        If tTot > 0 Then 'Decrease Ratings Check for

            Do
                aa = aa + 1
                For xx = 1 To SDP
                    ' This uses the same decrease rules as SetPD: Star(1) 2 players are exempt in
                    ' the first round, and the floor of 2 applies through round 10.
                    If Not (aa = 1 And glDefDB(bb(xx)).Def.Star(1) = 2) Then
                        If bc(xx) > 2 Or aa > 10 Then
                            bc(xx) = bc(xx) - 1
                            tTot = tTot - 1
                        End If
                    End If
                    If tTot = 0 Then Exit For
                Next
            Loop Until tTot = 0

        End If

        aa = 0
        If tTot < 0 Then 'Increase Ratings Check for
            Do
                aa = aa + 1
                For xx = SDP To 1 Step -1
                    ' This is the same capped increase as SetPD, walking from the lowest-priority
                    ' end.
                    If bc(xx) < 15 Or aa > 10 Then
                        bc(xx) = bc(xx) + 1
                        tTot = tTot + 1
                    End If
                    If tTot = 0 Then Exit For
                Next
            Loop Until tTot = 0
        End If

        sMAX = 100

        'Update Ratings
        For y = 1 To SDP
            ' Every selected player except DefPos 18 is written here, including selected DefPos 19
            ' and 20 players. The lowest of these values becomes the group A fill value.
            If glDefDB(bb(y)).Def.DefPos <> 18 Then
                glDefDB(bb(y)).Def.RunDef = bc(y)
                If bc(y) < sMAX Then sMAX = bc(y)
            End If
        Next

        For y = 1 To q
            ' Unselected group A players still hold 0 from the scan and take that minimum.
            If glDefDB(aPos(y)).Def.RunDef = 0 Then glDefDB(aPos(y)).Def.RunDef = sMAX
        Next

        ' The group A minimum is kept as a fallback in case no DefPos 18 player was selected.
        Dim sRest As Integer = sMAX
        sMAX = 100

        'Update Ratings LB
        For y = 1 To SDP
            ' Selected DefPos 18 players are written in a second pass, and their lowest score
            ' becomes the fill value for unselected group B players.
            If glDefDB(bb(y)).Def.DefPos = 18 Then
                glDefDB(bb(y)).Def.RunDef = bc(y)
                If bc(y) < sMAX Then sMAX = bc(y)
            End If
        Next

        ' If no DefPos 18 player was selected, sMAX is still 100, so the group A minimum is used
        ' instead.
        If sMAX = 100 Then sMAX = sRest
        For y = 1 To bq
            ' Any group B player still at 0, whether unselected or selected with a score of 0,
            ' gets the fill value.
            If glDefDB(bPos(y)).Def.RunDef = 0 Then glDefDB(bPos(y)).Def.RunDef = sMAX
        Next

    End Sub
    ''' <summary>
    ''' Shares the team pass-coverage target. Group A is up to five players with DefPos above 20,
    ''' and group B is up to five with DefPos 18 to 20. The adjust-and-fill scheme is the same as
    ''' SetDefRun, writing to PCDef.
    ''' </summary>
    Public Sub SetDefPC()

        Dim x, y, xx As Integer
        Dim aa As Integer
        Dim db, Sack, SDP As Integer
        Dim aPos(0) As Integer
        Dim aYrRat(0) As Integer
        Dim aRun(0) As Integer
        Dim aInjRat(0) As Integer
        Dim bPos(0) As Integer
        Dim bYrRat(0) As Integer
        Dim bRun(0) As Integer
        Dim bInjRat(0) As Integer
        Dim z As Integer
        Dim q As Integer
        Dim NotOrdered As Boolean
        Dim sMAX, tTot As Integer
        Dim bb(0) As Integer
        Dim bc(0) As Integer
        Dim bd(0) As Integer
        Dim bq As Integer

        ' A higher PC gives a lower target. For example, PC 5 gives 60 - 15 = 45. The value is
        ' stored as DefPC.
        Dim TeamValue As Integer = CInt(60 - glTeamDB(glGlobal.Team).PC * 3)
        glTeamDB(glGlobal.Team).DefPC = TeamValue

        'Reset Arrays
        ReDim aPos(0)
        ReDim aYrRat(0)
        ReDim aRun(0)
        ReDim aPos(0)
        ReDim aYrRat(0)
        ReDim aInjRat(0)

        q = 0

        For x = 1 To glDefDB.Count - 1
            With glDefDB(x)
                ' Group A is the same DefPos above 20 set used by SetPD, here with a base of 6.
                If .Def.DefPos > 20 And .Team = glGlobal.Team Then
                    q = q + 1 'Increase Number of People to Ratings
                    .Def.PCDef = 0
                    ReDim Preserve aPos(q)
                    ReDim Preserve aYrRat(q)
                    ReDim Preserve aRun(q)
                    ReDim Preserve aInjRat(q)
                    aPos(q) = x
                    ' For example, a starter with Star(1) 1 scores 6 + 3 + 3 = 12.
                    aYrRat(q) = 6 + (.Def.Starter(1) * 3) + (.Def.Star(1) * 3)
                    If .Def.Star(1) = 2 Then
                        aRun(q) = 200
                    ElseIf .Def.Star(1) = 1 Then
                        aRun(q) = 300
                    ElseIf .Def.Starter(1) = 1 Then
                        aRun(q) = 400
                    Else
                        aRun(q) = 500
                    End If
                    aRun(q) = aRun(q) + .Def.SackNum + .Def.IntNum
                    aInjRat(q) = .InjRat
                End If
            End With
        Next

        '*** Sort Players by Rating
        Do
            NotOrdered = True
            For x = 1 To q - 1
                If aYrRat(x) < (aYrRat(x + 1)) Then
                    z = aYrRat(x)
                    aYrRat(x) = aYrRat(x + 1)
                    aYrRat(x + 1) = z
                    z = aInjRat(x)
                    aInjRat(x) = aInjRat(x + 1)
                    aInjRat(x + 1) = z
                    z = aPos(x)
                    aPos(x) = aPos(x + 1)
                    aPos(x + 1) = z
                    z = aRun(x)
                    aRun(x) = aRun(x + 1)
                    aRun(x + 1) = z
                    NotOrdered = False
                ElseIf aYrRat(x) = ((aYrRat(x + 1))) And aInjRat(x) > aInjRat(x + 1) Then
                    z = aYrRat(x)
                    aYrRat(x) = aYrRat(x + 1)
                    aYrRat(x + 1) = z
                    z = aPos(x)
                    aPos(x) = aPos(x + 1)
                    aPos(x + 1) = z
                    z = aInjRat(x)
                    aInjRat(x) = aInjRat(x + 1)
                    aInjRat(x + 1) = z
                    z = aRun(x)
                    aRun(x) = aRun(x + 1)
                    aRun(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        ReDim bPos(0)
        ReDim bYrRat(0)

        bq = 0

        For x = 1 To glDefDB.Count - 1
            With glDefDB(x)
                ' Group B is DefPos 18 to 20. Its base of 2 is lower than in SetDefRun, and
                ' SackNum brings no penalty here.
                If .Def.DefPos > 17 And .Def.DefPos < 21 And .Team = glGlobal.Team Then
                    bq = bq + 1 'Increase Number of People to Ratings
                    .Def.PCDef = 0
                    ReDim Preserve bPos(bq)
                    ReDim Preserve bYrRat(bq)
                    ReDim Preserve bInjRat(bq)
                    ReDim Preserve bRun(bq)
                    bPos(bq) = x
                    ' As in SetDefRun, the CInt of a True comparison adds 1 point when SackDef is
                    ' above 9.
                    bYrRat(bq) = 2 + (.Def.Starter(1) * 3) + (.Def.Star(1) * 3) - CInt(.Def.SackDef > 9)
                    If .Def.Star(1) = 2 Then
                        bRun(bq) = 200
                    ElseIf .Def.Star(1) = 1 Then
                        bRun(bq) = 300
                    ElseIf .Def.Starter(1) = 1 Then
                        bRun(bq) = 400
                    Else
                        bRun(bq) = 500
                    End If
                    bRun(bq) = bRun(bq) + .Def.SackNum + .Def.IntNum
                    bInjRat(bq) = .InjRat
                End If
            End With
        Next

        '*** Sort Players by Rating
        Do
            NotOrdered = True
            For x = 1 To bq - 1
                If bYrRat(x) < (bYrRat(x + 1)) Then
                    z = bYrRat(x)
                    bYrRat(x) = bYrRat(x + 1)
                    bYrRat(x + 1) = z
                    z = bInjRat(x)
                    bInjRat(x) = bInjRat(x + 1)
                    bInjRat(x + 1) = z
                    z = bPos(x)
                    bPos(x) = bPos(x + 1)
                    bPos(x + 1) = z
                    z = bRun(x)
                    bRun(x) = bRun(x + 1)
                    bRun(x + 1) = z
                    NotOrdered = False
                ElseIf bYrRat(x) = ((bYrRat(x + 1))) And bInjRat(x) > bInjRat(x + 1) Then
                    z = bInjRat(x)
                    bInjRat(x) = bInjRat(x + 1)
                    bInjRat(x + 1) = z
                    z = bYrRat(x)
                    bYrRat(x) = bYrRat(x + 1)
                    bYrRat(x + 1) = z
                    z = bPos(x)
                    bPos(x) = bPos(x + 1)
                    bPos(x + 1) = z
                    z = bRun(x)
                    bRun(x) = bRun(x + 1)
                    bRun(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        db = 5
        ' Up to five are taken from each group, and group A entries lead the combined list.
        Sack = 5
        If q < 5 Then db = q
        If bq < 5 Then Sack = bq
        SDP = 0
        tTot = 0

        For y = 1 To db
            SDP = SDP + 1
            ReDim Preserve bb(SDP)
            ReDim Preserve bc(SDP)
            ReDim Preserve bd(SDP)
            bb(SDP) = aPos(y)
            bc(SDP) = aYrRat(y)
            bd(SDP) = aRun(y)
            tTot = tTot + aYrRat(y)
        Next

        'Sack
        For y = 1 To Sack
            SDP = SDP + 1
            ReDim Preserve bb(SDP)
            ReDim Preserve bc(SDP)
            ReDim Preserve bd(SDP)
            bb(SDP) = bPos(y)
            bc(SDP) = bYrRat(y)
            bd(SDP) = bRun(y)
            tTot = tTot + bYrRat(y)
        Next

        ' A positive tTot means the combined selection is above the target and must be reduced. A
        ' negative one means it is below and must be raised.
        tTot = tTot - TeamValue

        '*** Sort Players by Rating
        Do
            NotOrdered = True
            For x = 1 To SDP - 1
                If bd(x) > (bd(x + 1)) Then
                    z = bd(x)
                    bd(x) = bd(x + 1)
                    bd(x + 1) = z
                    z = bb(x)
                    bb(x) = bb(x + 1)
                    bb(x + 1) = z
                    z = bc(x)
                    bc(x) = bc(x + 1)
                    bc(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        aa = 0

        If tTot > 0 Then 'Decrease Ratings Check for

            Do
                aa = aa + 1
                For xx = 1 To SDP
                    If Not (aa = 1 And glDefDB(bb(xx)).Def.Star(1) = 2) Then
                        If bc(xx) > 2 Or aa > 10 Then
                            bc(xx) = bc(xx) - 1
                            tTot = tTot - 1
                        End If
                    End If
                    If tTot = 0 Then Exit For
                Next
            Loop Until tTot = 0

        End If

        aa = 0
        If tTot < 0 Then 'Increase Ratings Check for
            Do
                aa = aa + 1
                For xx = SDP To 1 Step -1
                    If bc(xx) < 15 Or aa > 10 Then
                        bc(xx) = bc(xx) + 1
                        tTot = tTot + 1
                    End If
                    If tTot = 0 Then Exit For
                Next
            Loop Until tTot = 0
        End If

        sMAX = 100

        'Update Ratings
        For y = 1 To SDP
            If glDefDB(bb(y)).Def.DefPos <> 18 Then
                glDefDB(bb(y)).Def.PCDef = bc(y)
                If bc(y) < sMAX Then sMAX = bc(y)
            End If
        Next

        ' If the group A minimum came out as 0, the fill value is raised to 1. Otherwise
        ' unselected players would be left at 0.
        If sMAX = 0 Then sMAX = 1

        For y = 1 To q
            If glDefDB(aPos(y)).Def.PCDef = 0 Then glDefDB(aPos(y)).Def.PCDef = sMAX
        Next

        Dim sRest As Integer = sMAX
        sMAX = 100

        'Update Ratings
        For y = 1 To SDP
            ' Selected DefPos 18 players are written last, and their minimum becomes the group B
            ' fill value.
            If glDefDB(bb(y)).Def.DefPos = 18 Then
                glDefDB(bb(y)).Def.PCDef = bc(y)
                If bc(y) < sMAX Then sMAX = bc(y)
            End If
        Next

        ' If no DefPos 18 player was selected, the group B fill falls back to the group A value
        ' computed above.
        If sMAX = 100 Then sMAX = sRest
        For y = 1 To bq
            If glDefDB(bPos(y)).Def.PCDef = 0 Then glDefDB(bPos(y)).Def.PCDef = sMAX
        Next

    End Sub

    ''' <summary>
    ''' Sets the offensive-line pass-blocking share for players with an OffPos. The seven best by
    ''' base score are adjusted until they sum to the team target. Everyone else on the line gets
    ''' the lowest adjusted score.
    ''' </summary>
    Public Sub SetOffLineP(ByVal sRB As Integer, ByVal sQB As Integer, ByVal sInitial As Boolean)

        Dim x, y, xx As Integer
        Dim a, aa As Integer
        Dim aPos(0) As Integer
        Dim aYrRat(0) As Integer
        Dim aRun(0) As Integer
        Dim aInjRat(0) As Integer
        Dim z As Integer
        Dim b(0) As Integer
        Dim c(0) As Integer
        Dim d(0) As Integer
        Dim q, e As Integer
        Dim NotOrdered As Boolean
        Dim sMAX, tTot As Integer
        ' The target follows the QB average from AdjustDR. For example, sQB 60 gives 60 / 100 * 75
        ' - 16 = 29.
        Dim TeamValue As Integer = CInt(sQB / 100 * 75 - 16)

        ' On an initial run the target is stored in OffPR. Otherwise the stored OffPR is used, and
        ' the sQB argument has no effect.
        If sInitial Then
            glTeamDB(glGlobal.Team).OffPR = TeamValue
        Else
            TeamValue = glTeamDB(glGlobal.Team).OffPR
        End If

        'Reset Arrays
        ReDim aPos(0)
        ReDim aYrRat(0)
        ReDim aInjRat(0)

        q = 0

        For x = 1 To glDefDB.Count - 1
            With glDefDB(x)
                ' Every player with an OffPos on the team is eligible. PROff is zeroed here so the
                ' fill step can find unselected players.
                If .Def.OffPos > 0 And .Team = glGlobal.Team Then
                    q = q + 1 'Increase Number of People to Ratings
                    .Def.PROff = 0
                    ReDim Preserve aPos(q)
                    ReDim Preserve aYrRat(q)
                    ReDim Preserve aRun(q)
                    ReDim Preserve aInjRat(q)
                    aPos(q) = x
                    ' OffPos 12 gets a base of 5 and other line positions 3. Starter(0) and
                    ' Star(0) each add 3.
                    If .Def.OffPos = 12 Then
                        aYrRat(q) = 5 + (.Def.Starter(0) * 3) + (.Def.Star(0) * 3)
                    Else
                        aYrRat(q) = 3 + (.Def.Starter(0) * 3) + (.Def.Star(0) * 3)
                    End If
                    ' The priority key reads index 1 of Star and Starter and, unlike the defensive
                    ' routines, adds no SackNum or IntNum.
                    If .Def.Star(1) = 2 Then
                        aRun(q) = 200
                    ElseIf .Def.Star(1) = 1 Then
                        aRun(q) = 300
                    ElseIf .Def.Starter(1) = 1 Then
                        aRun(q) = 400
                    Else
                        aRun(q) = 500
                    End If
                    aInjRat(q) = .InjRat
                End If
            End With
        Next

        '*** Sort Players by Rating
        Do
            NotOrdered = True
            For x = 1 To q - 1
                If aYrRat(x) < (aYrRat(x + 1)) Then
                    z = aYrRat(x)
                    aYrRat(x) = aYrRat(x + 1)
                    aYrRat(x + 1) = z
                    z = aInjRat(x)
                    aInjRat(x) = aInjRat(x + 1)
                    aInjRat(x + 1) = z
                    z = aPos(x)
                    aPos(x) = aPos(x + 1)
                    aPos(x + 1) = z
                    z = aRun(x)
                    aRun(x) = aRun(x + 1)
                    aRun(x + 1) = z
                    NotOrdered = False
                ElseIf aYrRat(x) = ((aYrRat(x + 1))) And aInjRat(x) > aInjRat(x + 1) Then
                    z = aYrRat(x)
                    aYrRat(x) = aYrRat(x + 1)
                    aYrRat(x + 1) = z
                    z = aPos(x)
                    aPos(x) = aPos(x + 1)
                    aPos(x + 1) = z
                    z = aInjRat(x)
                    aInjRat(x) = aInjRat(x + 1)
                    aInjRat(x + 1) = z
                    z = aRun(x)
                    aRun(x) = aRun(x + 1)
                    aRun(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        e = 7
        ' Up to seven players are selected, or all of them when there are fewer.
        If q < 7 Then e = q
        a = 0
        tTot = 0

        For y = 1 To e
            a = a + 1
            ReDim Preserve b(a)
            ReDim Preserve c(a)
            ReDim Preserve d(a)
            b(a) = aPos(y)
            c(a) = aYrRat(y)
            d(a) = aRun(y)
            tTot = tTot + aYrRat(y)
        Next

        ' For example, seven base scores summing to 40 against a target of 29 leave 11 points to
        ' remove, taken one per player per round.
        tTot = tTot - TeamValue

        '*** Sort Players by Rating
        Do
            NotOrdered = True
            For x = 1 To a - 1
                If d(x) > (d(x + 1)) Then
                    z = d(x)
                    d(x) = d(x + 1)
                    d(x + 1) = z
                    z = b(x)
                    b(x) = b(x + 1)
                    b(x + 1) = z
                    z = c(x)
                    c(x) = c(x + 1)
                    c(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        aa = 0

        If tTot > 0 Then 'Decrease Ratings
            Do
                aa = aa + 1
                For xx = 1 To a
                    ' In the first round, players whose Star(0) is 2 are exempt from losing
                    ' points.
                    If Not (aa = 1 And glDefDB(b(xx)).Def.Star(0) = 2) Then
                        If c(xx) > 2 Or aa > 10 Then
                            c(xx) = c(xx) - 1
                            tTot = tTot - 1
                        End If
                        If tTot = 0 Then Exit For
                    End If
                Next
            Loop Until tTot = 0
        End If

        aa = 0
        If tTot < 0 Then 'Increase Ratings
            Do
                aa = aa + 1
                For xx = a To 1 Step -1
                    ' Raising stops at 15 until round 10 has passed. The walk starts at the
                    ' lowest-priority end.
                    If c(xx) < 15 Or aa > 10 Then
                        c(xx) = c(xx) + 1
                        tTot = tTot + 1
                    End If
                    If tTot = 0 Then Exit For
                Next
            Loop Until tTot = 0
        End If

        sMAX = 100
        'Update Ratings
        For y = 1 To a
            glDefDB(b(y)).Def.PROff = c(y)
            If c(y) < sMAX Then sMAX = c(y)
        Next
        For y = 1 To q
            ' Line players outside the selected seven take the lowest selected score.
            If glDefDB(aPos(y)).Def.PROff = 0 Then glDefDB(aPos(y)).Def.PROff = sMAX
        Next

    End Sub
    ''' <summary>
    ''' Sets the offensive-line run-blocking share, with the same selection and adjustment as
    ''' SetOffLineP. The target comes from the RB average, and the position bases are reversed.
    ''' </summary>
    Public Sub SetOffLineR(ByVal sRB As Integer, ByVal sQB As Integer, ByVal sInitial As Boolean)

        Dim x, y, xx As Integer
        Dim a, aa As Integer
        Dim aPos(0) As Integer
        Dim aYrRat(0) As Integer
        Dim aRun(0) As Integer
        Dim aInjRat(0) As Integer
        Dim z As Integer
        Dim b(0) As Integer
        Dim c(0) As Integer
        Dim d(0) As Integer
        Dim q, e As Integer
        Dim NotOrdered As Boolean
        Dim sMAX, tTot As Integer
        ' The target is sRB times 3.25, rounded with Math.Round, which rounds halves to even. For
        ' example, sRB 6 gives 19.5, which rounds to 20, and sRB 4 gives 13.
        Dim TeamValue As Integer = CInt(Math.Round(sRB * 0.25 * 13, 0))

        ' Only an initial run stores the computed target in OffRun. Later runs reuse the stored
        ' value, so sRB is ignored.
        If sInitial Then
            glTeamDB(glGlobal.Team).OffRun = TeamValue
        Else
            TeamValue = glTeamDB(glGlobal.Team).OffRun
        End If

        'Reset Arrays
        ReDim b(0)
        ReDim c(0)
        ReDim d(0)
        ReDim aPos(0)
        ReDim aYrRat(0)
        ReDim aRun(0)

        q = 0

        For x = 1 To glDefDB.Count - 1
            With glDefDB(x)
                If .Def.OffPos > 0 And .Team = glGlobal.Team Then
                    q = q + 1 'Increase Number of People to Ratings
                    .Def.RunOff = 0
                    ReDim Preserve aPos(q)
                    ReDim Preserve aYrRat(q)
                    ReDim Preserve aRun(q)
                    ReDim Preserve aInjRat(q)
                    aPos(q) = x
                    ' Here OffPos 12 gets the lower base of 3 and other positions get 5, the
                    ' reverse of the pass routine.
                    If .Def.OffPos = 12 Then
                        aYrRat(q) = 3 + (.Def.Starter(0) * 3) + (.Def.Star(0) * 3)
                    Else
                        aYrRat(q) = 5 + (.Def.Starter(0) * 3) + (.Def.Star(0) * 3)
                    End If
                    If .Def.Star(1) = 2 Then
                        aRun(q) = 200
                    ElseIf .Def.Star(1) = 1 Then
                        aRun(q) = 300
                    ElseIf .Def.Starter(1) = 1 Then
                        aRun(q) = 400
                    Else
                        aRun(q) = 500
                    End If
                    aInjRat(q) = .InjRat
                End If
            End With
        Next

        '*** Sort Players by Rating
        Do
            NotOrdered = True
            For x = 1 To q - 1
                If aYrRat(x) < (aYrRat(x + 1)) Then
                    z = aYrRat(x)
                    aYrRat(x) = aYrRat(x + 1)
                    aYrRat(x + 1) = z
                    z = aInjRat(x)
                    aInjRat(x) = aInjRat(x + 1)
                    aInjRat(x + 1) = z
                    z = aPos(x)
                    aPos(x) = aPos(x + 1)
                    aPos(x + 1) = z
                    z = aRun(x)
                    aRun(x) = aRun(x + 1)
                    aRun(x + 1) = z
                    NotOrdered = False
                ElseIf aYrRat(x) = ((aYrRat(x + 1))) And aInjRat(x) > aInjRat(x + 1) Then
                    z = aYrRat(x)
                    aYrRat(x) = aYrRat(x + 1)
                    aYrRat(x + 1) = z
                    z = aPos(x)
                    aPos(x) = aPos(x + 1)
                    aPos(x + 1) = z
                    z = aInjRat(x)
                    aInjRat(x) = aInjRat(x + 1)
                    aInjRat(x + 1) = z
                    z = aRun(x)
                    aRun(x) = aRun(x + 1)
                    aRun(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        e = 7
        If q < 7 Then e = q
        a = 0
        tTot = 0

        ' The top seven by base score are copied into the b, c and d working arrays, and their
        ' scores are totalled.
        For y = 1 To e
            a = a + 1
            ReDim Preserve b(a)
            ReDim Preserve c(a)
            ReDim Preserve d(a)
            b(a) = aPos(y)
            c(a) = aYrRat(y)
            d(a) = aRun(y)
            tTot = tTot + aYrRat(y)
        Next

        tTot = tTot - TeamValue

        '*** Sort Players by Rating
        Do
            NotOrdered = True
            For x = 1 To a - 1
                If d(x) > (d(x + 1)) Then
                    z = d(x)
                    d(x) = d(x + 1)
                    d(x + 1) = z
                    z = b(x)
                    b(x) = b(x + 1)
                    b(x + 1) = z
                    z = c(x)
                    c(x) = c(x + 1)
                    c(x + 1) = z
                    NotOrdered = False
                End If
            Next
        Loop Until NotOrdered = True
        '*** End  Sort

        aa = 0
        If tTot > 0 Then 'Decrease Ratings
            Do
                aa = aa + 1
                For xx = 1 To a
                    ' In the first round, players whose Star(0) is 2 keep their score. The floor
                    ' of 2 holds until round 10.
                    If Not (aa = 1 And glDefDB(b(xx)).Def.Star(0) = 2) Then
                        If c(xx) > 2 Or aa > 10 Then
                            c(xx) = c(xx) - 1
                            tTot = tTot - 1
                        End If
                    End If
                    If tTot = 0 Then Exit For
                Next
            Loop Until tTot = 0
        End If

        aa = 0
        If tTot < 0 Then 'Increase Ratings
            Do
                aa = aa + 1
                For xx = a To 1 Step -1
                    ' In this routine the 15 cap holds for twenty rounds before it is lifted,
                    ' rather than ten.
                    If c(xx) < 15 Or aa > 20 Then
                        c(xx) = c(xx) + 1
                        tTot = tTot + 1
                    End If
                    If tTot = 0 Then Exit For
                Next
            Loop Until tTot = 0
        End If

        sMAX = 100
        'Update Ratings
        For y = 1 To a
            glDefDB(b(y)).Def.RunOff = c(y)
            If c(y) < sMAX Then sMAX = c(y)
        Next
        For y = 1 To q
            ' Unselected line players take the lowest selected run score.
            If glDefDB(aPos(y)).Def.RunOff = 0 Then glDefDB(aPos(y)).Def.RunOff = sMAX
        Next

    End Sub
    ''' <summary>
    ''' Splits the team interception target among defenders in proportion to their IntNum. Each
    ''' share is capped at 15. Any remainder is handed out one point at a time, first to defenders
    ''' with interceptions and then to DefPos above 17.
    ''' </summary>
    Public Sub SetInt()

        Dim x As Integer
        ' The target is 40 plus 10 per Intercept plus AllS_DefInt, floored at 0 just below. For
        ' example, Intercept 1 and AllS_DefInt 5 give 55.
        Dim TeamValue As Integer = CInt(40 + glTeamDB(glGlobal.Team).Intercept * 10 + glTeamDB(glGlobal.Team).AllS_DefInt)
        If TeamValue < 0 Then TeamValue = 0
        glTeamDB(glGlobal.Team).DefInt = 0
        Dim sTSack, sSum As Integer
        Dim NotOrdered As Boolean

        'Reset Int Ratings for This Team
        For x = 1 To glDefDB.Count - 1
            With glDefDB(x)
                If .Def.DefPos > 0 And .Team = glGlobal.Team Then
                    .Def.IntDef = 0
                    sTSack = sTSack + .Def.IntNum
                End If
            End With
        Next

        ' If no defender has an interception, every IntDef stays 0 and DefInt stays 0.
        If sTSack = 0 Then Exit Sub


        For x = 1 To glDefDB.Count - 1
            With glDefDB(x)
                If .Def.DefPos > 0 And .Team = glGlobal.Team Then
                    ' The proportional share is rounded with Math.Round. For example, 4 of 10
                    ' interceptions against a target of 50 gives 20, which the next line caps at
                    ' 15.
                    .Def.IntDef = CInt(Math.Round(glDefDB(x).Def.IntNum / sTSack * TeamValue, 0))
                    If .Def.IntDef > 15 Then .Def.IntDef = 15
                    ' Once the running total reaches the target, each later defender gets only
                    ' what is left, possibly 0, so the sum never exceeds TeamValue.
                    If sSum + .Def.IntDef > TeamValue Then .Def.IntDef = TeamValue - sSum
                    sSum = sSum + .Def.IntDef
                    glTeamDB(glGlobal.Team).DefInt = glTeamDB(glGlobal.Team).DefInt + .Def.IntDef
                End If
            End With
        Next

        ' sSum is reused as the remaining shortfall after capping and rounding.
        sSum = TeamValue - glTeamDB(glGlobal.Team).DefInt

        If sSum > 0 Then
            Do
                ' In this loop NotOrdered means at least one point was handed out during the pass.
                NotOrdered = False
                For x = 1 To glDefDB.Count - 1
                    With glDefDB(x)
                        ' Remaining points go one per pass to defenders who already have
                        ' interceptions and are below 15.
                        If .Def.DefPos > 0 And .Team = glGlobal.Team And .Def.IntNum > 0 Then
                            If .Def.IntDef < 15 Then
                                .Def.IntDef = .Def.IntDef + 1
                                glTeamDB(glGlobal.Team).DefInt = glTeamDB(glGlobal.Team).DefInt + 1
                                sSum = sSum - 1
                                NotOrdered = True
                            End If
                            If sSum = 0 Then Exit For
                        End If
                    End With
                Next
                ' If a full pass handed out nothing, meaning every interceptor is at 15, points
                ' move on to defenders with DefPos above 17 who are still below 15.
                If sSum > 0 And NotOrdered = False Then
                    Do
                        NotOrdered = False
                        For x = 1 To glDefDB.Count - 1
                            With glDefDB(x)
                                If .Def.DefPos > 0 And .Team = glGlobal.Team And .Def.DefPos > 17 Then
                                    If .Def.IntDef < 15 Then
                                        .Def.IntDef = .Def.IntDef + 1
                                        glTeamDB(glGlobal.Team).DefInt = glTeamDB(glGlobal.Team).DefInt + 1
                                        sSum = sSum - 1
                                        NotOrdered = True
                                    End If
                                    If sSum = 0 Then Exit For
                                End If
                            End With
                        Next
                    Loop Until sSum = 0
                End If
            Loop Until (sSum = 0) Or NotOrdered = False

        End If

    End Sub
    ''' <summary>
    ''' Splits the team sack target among defenders in proportion to their SackNum, capped at 15
    ''' each. The remainder goes first to defenders with sacks and then to DefPos below 21.
    ''' SetDefRun and SetDefPC read the resulting SackDef values.
    ''' </summary>
    Public Sub SetSack()

        Dim x As Integer
        ' The target is 30 plus the team Sack value plus AllS_DefSack. For example, Sack 10 and
        ' AllS_DefSack 2 give 42.
        Dim TeamValue As Integer = CInt(30 + glTeamDB(glGlobal.Team).Sack + glTeamDB(glGlobal.Team).AllS_DefSack)
        glTeamDB(glGlobal.Team).DefSack = 0
        Dim sTSack, sSum As Integer
        Dim NotOrdered As Boolean

        For x = 1 To glDefDB.Count - 1
            With glDefDB(x)
                If .Def.DefPos > 0 And .Team = glGlobal.Team Then
                    ' SackDef is reset here, so when the team has no sacks the routine exits
                    ' with every player's SackDef at 0.
                    .Def.SackDef = 0
                    sTSack = sTSack + .Def.SackNum
                End If
            End With
        Next

        If sTSack = 0 Then Exit Sub

        For x = 1 To glDefDB.Count - 1
            With glDefDB(x)
                If .Def.DefPos > 0 And .Team = glGlobal.Team Then
                    ' A negative SackNum is written back as 0 on the player record before the
                    ' share is computed.
                    If .Def.SackNum < 0 Then .Def.SackNum = 0
                    ' For example, 6 of 20 team sacks against a target of 42 gives 12.6, which
                    ' rounds to 13.
                    .Def.SackDef = CInt(Math.Round(glDefDB(x).Def.SackNum / sTSack * TeamValue, 0))
                    If .Def.SackDef < 0 Then .Def.SackDef = 0
                    If .Def.SackDef > 15 Then .Def.SackDef = 15
                    ' Like SetInt, the running total is clipped at the target, so later defenders
                    ' may get 0 once it is reached.
                    If sSum + .Def.SackDef > TeamValue Then .Def.SackDef = TeamValue - sSum
                    sSum = sSum + .Def.SackDef
                    glTeamDB(glGlobal.Team).DefSack = glTeamDB(glGlobal.Team).DefSack + .Def.SackDef
                End If
            End With
        Next

        ' Whatever the proportional pass left short of the target is spread one point at a time
        ' below.
        sSum = TeamValue - glTeamDB(glGlobal.Team).DefSack

        If sSum > 0 Then
            Do
                NotOrdered = False
                For x = 1 To glDefDB.Count - 1
                    With glDefDB(x)
                        ' The first choice for extra points is defenders who have sacks and are
                        ' still below 15.
                        If .Def.DefPos > 0 And .Team = glGlobal.Team And .Def.SackNum > 0 Then
                            If .Def.SackDef < 15 Then
                                .Def.SackDef = .Def.SackDef + 1
                                glTeamDB(glGlobal.Team).DefSack = glTeamDB(glGlobal.Team).DefSack + 1
                                sSum = sSum - 1
                                NotOrdered = True
                            End If
                            If sSum = 0 Then Exit For
                        End If
                    End With
                Next
                ' If no sack producer could take a point in a full pass, the points go to any
                ' defender with DefPos below 21 who is still below 15.
                If sSum > 0 And NotOrdered = False Then
                    Do
                        For x = 1 To glDefDB.Count - 1
                            With glDefDB(x)
                                If .Def.DefPos > 0 And .Team = glGlobal.Team And .Def.DefPos < 21 Then
                                    If .Def.SackDef < 15 Then
                                        .Def.SackDef = .Def.SackDef + 1
                                        glTeamDB(glGlobal.Team).DefSack = glTeamDB(glGlobal.Team).DefSack + 1
                                        sSum = sSum - 1
                                        NotOrdered = True
                                    End If
                                    If sSum = 0 Then Exit For
                                End If
                            End With
                        Next
                    Loop Until sSum = 0
                End If
            Loop Until sSum = 0
        End If

    End Sub
End Module
