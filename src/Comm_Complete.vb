''' <summary>
''' Builds the play-by-play commentary for a completed pass by feeding a sequence of category paths
''' and keys to ShowComm, reading and occasionally setting fields of the current game's Play record.
''' It first settles some flags: whether the fumble wording survives, whether the catch becomes a
''' queried one (C), whether an extra measuring yard applies (coo) and whether out-of-bounds option
''' lines can be used. It then emits the throw and catch or query lines and a gain line chosen by
''' yards after the catch. Long gains get a ten-yard marker loop. Query resolution, touchdown and
''' two-point lines follow. Hail Mary and safety plays leave this order early.
''' </summary>
Module Comm_Complete
    Public Sub CommComplete(Optional ByVal sFumb As Boolean = False)
        Dim t As Integer
        Dim BigPass As Boolean
        Dim sx As Integer
        Dim Track As Boolean
        Dim t1 As Integer
        Dim Extra As Integer
        ' All Play, ToGo and PassCatch values below are read through this game, the one selected
        ' by glGlobal.RTSGame.
        Dim G As c_Game = glGame(glGlobal.RTSGame)
        Dim IBOB As String
        With G
            Dim Com As String = ""
            ' Com becomes the suffix of the throw key: "O" for an outside pass, or "I" for a
            ' hurried possession that is not outside. Outside wins because the "I" test requires
            ' PassOutside to be False.
            If .Play.PassOutside Then Com = "O"
            If .sHurry(.Poss) = True And .Play.PassOutside = False Then Com = "I"
            ' fbb keeps the caller's fumble flag before the roll below may clear sFumb, so the
            ' query test still sees the original value.
            Dim fbb As Boolean = sFumb
            IRN("Comm Complete Fumble")
            ' When the roll beats FumbleDes the fumble wording is dropped for the rest of the sub.
            ' This removes the "F" suffix, allows the measure check and allows OB messages.
            If fRand(100, 2) > glOptions.FumbleDes And sFumb = True Then sFumb = False
            If sFumb = True Then .Play.NoShowFumble = True
            Dim PC1 As String
            Dim PC2 As String
            Dim C As Boolean
            Dim coo As Integer
            Dim ToGo As Integer
            ' A query can only arise when the catch yards equal the return yards, with no original
            ' fumble, safety or clutch play and no hurried inside throw. Zeroing both assist
            ' fields also prevents the "+" suffix later.
            If .PassCatch = .Play.ReturnYds And fbb = False And .Play.SAF = False And .Play.ClutchOff = False _
            And Com <> "I" Then
                If .Play.PassOutside = True Then
                    If glInternet.Connected = True Then IRN("Comm Comp Query")
                    ' The outside branch rolls with 100 and the inside branch with 200, both
                    ' against the same CompDes threshold.
                    If fRand(100, 2) <= (glOptions.CompDes) Then
                        C = True
                        .Play.Player_Assist = 0
                        .Play.Player_Assist1 = 0
                    End If
                Else
                    If glInternet.Connected = True Then IRN("Comm Comp Query")
                    If fRand(200, 2) <= (glOptions.CompDes) Then
                        C = True
                        .Play.Player_Assist = 0
                        .Play.Player_Assist1 = 0
                    End If
                End If
            End If
            ToGo = .ToGo
            IRN("Comm Measure Add Yard")
            ' The measuring yard is considered only without a fumble, stuff or penalty, and only
            ' on a roll within D1Measure.
            If sFumb = False And fRand(100, 2) <= (glOptions.D1Measure) And .Play.Stuff = False And .Play.PenNo = 0 Then
                If .ToGo + .Play.OriginalYardLine > 100 Then
                    ToGo = 100 - .Play.OriginalYardLine
                End If
                If .YardLine < 99 Then
                    ' Return plus lateral yards landing exactly on ToGo gives YardAdded 1, and one
                    ' yard short gives YardAdded 2. Either sets coo to 1, which adds a yard to t1
                    ' and Distance. Example: ToGo 10, ReturnYds 9, lateral 0 gives YardAdded 2.
                    If .Play.ReturnYds + glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds = .ToGo Then
                        .Play.YardAdded = 1
                        coo = 1
                    End If
                    If .Play.ReturnYds + glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds = .ToGo - 1 Then
                        .Play.YardAdded = 2
                        coo = 1
                    End If
                End If
            End If
            Dim ObpOp As Boolean = False
            Dim PassBy1 As Boolean = False
            Dim PassBy2 As Boolean = False
            ' Option OB lines need a play ending short of the 95, no added yard, ChooseOBP and OB
            ' set, and no lateral. PassBy1 covers gains that make the line by 0 to 3 yards, and
            ' PassBy2 covers ones falling 1 or 2 short.
            If .Play.OriginalYardLine + .Play.ReturnYds < 95 And .Play.YardAdded = 0 And .Play.ChooseOBP = True _
            And .Play.OB = True And _
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds = 0 Then
                ObpOp = True
                If .Play.ReturnYds - .ToGo = 1 Or .Play.ReturnYds - .ToGo = 2 Or .Play.ReturnYds - .ToGo = 3 Or .Play.ReturnYds - .ToGo = 0 Then PassBy1 = True
                If .Play.ReturnYds - .ToGo = -1 Or .Play.ReturnYds - .ToGo = -2 Then
                    If .Play.YardAdded = 0 Then PassBy2 = True
                End If
            End If
            IRN("Comm Comp Clutch")
            ' A tipped pass skips the throw and catch lines and goes straight to the result
            ' section.
            If .Play.Tipped = False Then
                ' A Hail Mary emits its own lines and leaves the sub, so no gain, query, flag or
                ' two-point lines follow.
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True Then
                    C = False
                    ShowComm("Pass\Hailmary", "HailMary", "", False, False)
                    If .Play.PassTD Then
                        ShowComm("Pass\Hailmary", "HMEZ", "", False, False)
                        Comm_Touchdown(-1, False)
                        ShowComm("Pass\PassGeneral", "TDPass", "", False, False)
                    Else
                        ShowComm("Pass\Hailmary", "HM", "", False, False)
                    End If
                    Exit Sub
                End If
                ' Takes a two-character slice indexed by PassLength and trims it: 1 gives "L", 2
                ' "ML", 3 "M", 4 "MS", 5 "S".
                PC1 = Trim(Mid$("L MLM MSS ", 1 + (.Play.PassLength - 1) * 2, 2))
                PC2 = Trim(Mid$("L MLM MSS ", 1 + (.Play.PassLength - 1) * 2, 2))
                If .Play.PassLength = 5 Then
                    If .Play.PlayNumber = 4 Then
                        PC1 = "SC"
                        Com = ""
                    ElseIf .Play.ThisPlay = 4 Then
                        PC1 = "SRB"
                    End If
                End If
                ' Example key: PassLength 2 outside gives "ThrowMLO".
                ShowComm("Pass\Throw", "Throw" & PC1 & Com, "", False, False)
                If .Play.HoldingPen = True Then ThrowFlagOnField()
                ' For a queried catch the catch key takes PC2 plus OB or IB, e.g. "MCatchOB", when
                ' the pass was outside or the play was out of bounds.
                If C = True Then
                    ThrowFlagOnField()
                    If .Play.PassOutside = True Or .Play.PlayOB = True Or .Play.OB = True Then
                        ShowComm("Query\Query", PC2 & "CatchOB", "", False, False)
                    Else
                        ShowComm("Query\Query", PC2 & "CatchIB", "", False, False)
                    End If
                Else
                    ' A short straight-into-the-end-zone touchdown needs PassLength 5, PlayNumber
                    ' other than 4, a TD, fRand(25, 2) equal to 1 and under 6 return yards.
                    ' BigPass then skips the whole gain section.
                    If .Play.PassLength = 5 And .Play.PlayNumber <> 4 And .Play.PassTD = True _
                    And fRand(25, 2) = 1 And .Play.ReturnYds < 6 Then
                        ShowComm("Pass\PassGeneral", "StraightTDEZ", "", False, False)
                        BigPass = True
                        ThrowFlagOnField()
                    Else
                        ' PassReason selects the folder (1 QB, 2 Def, 3 Rec, anything else N), and
                        ' the key is the length prefix alone.
                        Select Case .Play.PassReason
                            Case 1 : ShowComm("Pass\Complete-QB", PC2, "", False, False)
                            Case 3 : ShowComm("Pass\Complete-Rec", PC2, "", False, False)
                            Case 2 : ShowComm("Pass\Complete-Def", PC2, "", False, False)
                            Case Else : ShowComm("Pass\Complete-N", PC2, "", False, False)
                        End Select
                    End If
                End If
            End If
            ' A safety replaces all result lines, including query, touchdown and two-point
            ' commentary.
            If .Play.SAF Then
                ShowComm("Pass\PassGeneral", "SAFETY", "", False, False)
            Else
                ' IBOB is built in order: "-", "F" for a surviving fumble, "WR" when the weather
                ' roll fails, "T", then "+" when an assist remains. Example: fumble, no weather,
                ' assist gives "-FT+".
                IBOB = "-"
                If sFumb Then IBOB &= "F"
                If .Play.Weather_Fumble Then
                    'sun, 1-2=rain/wind 3-4=snow/wind 5=snow/hail/wind, 6=rain/hail/wind, 7-8=strong wind
                    sx = fRand(.Weather(6, 0), 2)
                    If sx <= .Weather(6, 1) Then
                        Track = True
                    Else
                        IBOB &= "WR"
                    End If
                End If
                IBOB &= "T"
                If .Play.Player_Assist > 0 Then IBOB &= "+"
                Dim PassChange As String = ""
                Dim PlayMessage As String = ""
                If glUserOpt.DRComm = True Then
                    ShowDiceComm("Comp", False)
                    ShowDiceComm("Comp *", False)
                End If
                If BigPass = False Then
                    ' t1 is yards gained after the catch plus the measuring yard. Example:
                    ' ReturnYds 12, PassCatch 8, coo 0 gives 4, the medium bucket.
                    t1 = coo + .Play.ReturnYds - .PassCatch
                    ' Negative yards after the catch use PassLoss when the whole play lost ground,
                    ' and PassLossAC otherwise.
                    If t1 < 0 Then
                        If coo + .Play.ReturnYds < 0 Then
                            PassChange = "Pass\PassLoss" & IBOB
                        Else
                            PassChange = "Pass\PassLossAC" & IBOB
                        End If
                        PlayMessage = "IB"
                        If (.Play.PlayOB And sFumb = False) Then PlayMessage = "OB"
                    ElseIf t1 = 0 Then
                        If coo + .Play.ReturnYds < 0 Then
                            PassChange = "Pass\PassLoss" & IBOB
                            PlayMessage = "IB"
                            If (.Play.PlayOB And sFumb = False) Then PlayMessage = "OB"
                        Else
                            If C = False Then
                                If (.Play.PassTD = False And .Play.Good = False) Then
                                    PassChange = "Pass\PassNoGain" & IBOB
                                    PlayMessage = "IB"
                                    If (.Play.PlayOB And sFumb = False) Then PlayMessage = "OB"
                                End If
                            End If
                        End If
                    ElseIf t1 >= 1 And t1 <= 3 Then
                        ' Scoring plays use the TD path with no IBOB suffix. Out-of-bounds plays
                        ' prefer PassBy1, then PassBy2, then the plain option line.
                        If .Play.PassTD = True Or .Play.Good = True Then 'xp here too
                            PassChange = "Pass\PassShort-TD"
                            PlayMessage = "TD"
                        Else
                            If (.Play.PlayOB And sFumb = False) Then
                                If PassBy1 = True Then
                                    PassChange = "Pass\Pass-Opt-OB"
                                    PlayMessage = "Short-GetD1"
                                ElseIf PassBy2 = True Then
                                    PassChange = "Pass\Pass-Opt-OB"
                                    PlayMessage = "Short-MissD1"
                                ElseIf ObpOp = True Then
                                    PassChange = "Pass\Pass-Opt-OB"
                                    PlayMessage = "Short"
                                Else
                                    PassChange = "Pass\PassShort" & IBOB
                                    PlayMessage = "OB"
                                End If
                            Else
                                PassChange = "Pass\PassShort" & IBOB
                                PlayMessage = "IB"
                            End If
                        End If
                    ElseIf t1 >= 4 And t1 <= 7 Then
                        If .Play.PassTD = True Or .Play.Good = True Then
                            PassChange = "Pass\PassMedium-TD"
                            PlayMessage = "TD"
                        Else
                            If (.Play.PlayOB And sFumb = False) Then
                                If PassBy1 = True Then
                                    PassChange = "Pass\Pass-Opt-OB"
                                    PlayMessage = "Medium-GetD1"
                                ElseIf PassBy2 = True Then
                                    PassChange = "Pass\Pass-Opt-OB"
                                    PlayMessage = "Medium-MissD1"
                                ElseIf ObpOp = True Then
                                    PassChange = "Pass\Pass-Opt-OB"
                                    PlayMessage = "Medium"
                                Else
                                    PassChange = "Pass\PassMedium" & IBOB
                                    PlayMessage = "OB"
                                End If
                            Else
                                PassChange = "Pass\PassMedium" & IBOB
                                PlayMessage = "IB"
                            End If
                        End If
                    ElseIf t1 >= 8 And t1 <= 15 Then
                        If .Play.PassTD = True Or .Play.Good = True Then
                            PassChange = "Pass\PassLong-TD"
                            PlayMessage = "TD"
                        Else
                            If (.Play.PlayOB And sFumb = False) Then
                                If PassBy1 = True Then
                                    PassChange = "Pass\Pass-Opt-OB"
                                    PlayMessage = "Long-GetD1"
                                ElseIf PassBy2 = True Then
                                    PassChange = "Pass\Pass-Opt-OB"
                                    PlayMessage = "Long-MissD1"
                                ElseIf ObpOp = True Then
                                    PassChange = "Pass\Pass-Opt-OB"
                                    PlayMessage = "Long"
                                Else
                                    PassChange = "Pass\PassLong" & IBOB
                                    PlayMessage = "OB"
                                End If
                            Else
                                PassChange = "Pass\PassLong" & IBOB
                                PlayMessage = "IB"
                            End If
                        End If
                    Else
                        ' Sets sound 20 on the latest commentary entry when there is more than one
                        ' entry and the game is being watched.
                        If .Comm.Count - 1 > 0 Then
                            If .AutoPlay = False Or .Viewing = True Or (glSeasonOpt.GameFilm = True And glGlobal.Preview = False) Then
                                .Comm(.Comm.Count - 1).Sound = 20
                            End If
                        End If
                        ' Rounds the end spot down to a ten, dropping one more ten when the units
                        ' digit is under 4. Examples: 63 gives 60, and 72 gives 60.
                        Dim Distance As Integer = .Play.OriginalYardLine + .Play.ReturnYds + coo
                        If Distance Mod 10 < 4 Then
                            Distance = Int(Distance / 10) * 10 - 10
                        Else
                            Distance = Int(Distance / 10) * 10
                        End If
                        ' Each ten-yard marker past the catch point and up to Distance gets a
                        ' line. 50 is midfield, and 90 is a TD when the play reaches 100. Other
                        ' markers beyond 50 are mirrored, so 70 is announced as "30". The loop
                        ' stops at the first marker past Distance.
                        For t = 10 To 90 Step 10
                            If fRand(3, 2) = 1 Then ThrowFlagOnField()
                            If .Play.OriginalYardLine + .PassCatch < t Then
                                If Distance >= t Then
                                    If t = 50 Then
                                        ShowComm("Long\Long", "OverMidField", "", False, False)
                                    ElseIf t = 90 And (.Play.OriginalYardLine + .Play.ReturnYds + coo >= 100) Then
                                        ShowComm("Long\Long", "TD", "", False, False)
                                    Else
                                        If t < 50 Then
                                            ShowComm("Long\Long", "Into", Format(t, ""), False, False)
                                        Else
                                            ShowComm("Long\Long", "Into", Format(100 - t, ""), False, False)
                                        End If
                                    End If
                                    ' Extra counts announced markers. From the third onward, a
                                    ' scoring play may end the sequence early with "Gone" when
                                    ' fRand(10, 2) is at most Extra.
                                    Extra += 1
                                    If Extra > 2 And (.Play.PassTD = True Or .Play.Good = True) Then
                                        If glInternet.Connected = True Then IRN("Comm Comp Long Gone")
                                        If fRand(10, 2) <= Extra Then ShowComm("Long\Long", "Gone", "", False, False) : Exit For
                                    End If
                                Else
                                    Exit For
                                End If
                            End If
                        Next t
                        ' A non-scoring long gain emits its line here and clears PassChange so the
                        ' shared call below does not repeat it. Then, unless there was a fumble, a
                        ' gain-size line follows, chosen by ReturnYds thresholds 30, 50 and 70.
                        If .Play.PassTD = False And .Play.Good = False Then
                            PassChange = "Pass\PassVLong" & IBOB
                            PlayMessage = "IB"
                            If (.Play.PlayOB And sFumb = False) Then PlayMessage = "OB"
                            ShowComm(PassChange, PlayMessage, "", False, False)
                            PassChange = ""
                            If sFumb = False Then
                                Select Case .Play.ReturnYds
                                    Case Is < 30 : ShowComm("Long\Long", "Gain30", "", False, False)
                                    Case Is < 50 : ShowComm("Long\Long", "Gain50", "", False, False)
                                    Case Is < 70 : ShowComm("Long\Long", "Gain70", "", False, False)
                                    Case Else : ShowComm("Long\Long", "Gain100", "", False, False)
                                End Select
                            End If
                        End If
                    End If
                End If
                ' The single emission point for the result line chosen by the t1 buckets above.
                If PassChange <> "" Then ShowComm(PassChange, PlayMessage, "", False, False)
                If Track Then ShowComm("Analyst\Cold", "Cold", "", False, False)
                ThrowFlagOnField()
                ' The query resolves by PlayOB, and QueryOK is added only when the play did not
                ' score.
                If C Then
                    If .Play.PlayOB Then
                        ShowComm("Query\Query", "QueryOB", "", False, False)
                    Else
                        ShowComm("Query\Query", "QueryIB", "", False, False)
                    End If
                    If .Play.PassTD = False Then ShowComm("Query\Query", "QueryOK", "", False, False)
                End If
                ' The touchdown call is skipped for slapped passes and for touchdowns recorded as
                ' fumble returns.
                If .Play.PassTD = True And .Play.Slapped = False And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD = False Then
                    Comm_Touchdown(-1, False)
                    ShowComm("Pass\PassGeneral", "TDPass", "", False, False)
                End If
                ' Two-point commentary runs only when an extra point is pending and Pt2Def is 0.
                If .Play.NeedXP = True And .Play.Pt2Def = 0 Then Comm_PT2()
            End If
        End With
    End Sub
End Module
