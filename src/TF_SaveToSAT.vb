''' <summary>
''' Validates a team's roster, derives player and team ratings from the global player, defender and
''' team tables, and writes the team to a binary .T10 file in a folder chosen by league type and
''' season. The Integer entry point first runs fCheckBeforeSaveToSAT. It then runs either the
''' Boolean overload's full rating pass or, for draft teams, only the key-defender totals, and
''' afterward redraws a screen. Both paths end in SetTeamDefAdjust and SaveSingleTeam; the former
''' works on glGlobal.Team while the latter saves team slot 1. The fFind functions supply the depth
''' cutoffs that SetTeamDefAdjust compares against, and all state passes through the gl globals
''' rather than parameters.
''' </summary>
Module TF_SaveToSAT
    ''' <summary>
    ''' Entry point from the setup screens; iW picks the screen shown afterward, with 2 returning to
    ''' the roster and any other value ending drafting and leaving setup.
    ''' </summary>
    Public Sub SaveTeamToSAT(ByVal iW As Integer)

        ' A True result means the roster has blocking problems or the user declined the warning
        ' dialog, so nothing is saved and no screen changes.
        If fCheckBeforeSaveToSAT() Then Exit Sub

        If glTeamDB(glGlobal.Team).Draft = False Then
            ' Only non-draft teams get the full per-player rating pass, and the dialog's answer
            ' decides whether punt returners receive a fixed fair-catch value.
            RooMessage("Estimate Fair Catch Stats", "Click Yes to set a default FC rating for each punt returner.", "Click No to use their actual stats.", 4, True)
            ' The Boolean argument selects the other overload rather than recursing; MessageReturn
            ' 1 means Yes, so bFC becomes True.
            SaveTeamToSAT(glGlobal.MessageReturn = 1)
        Else
            ' Draft teams skip per-player rating and only rebuild key-defender totals, team
            ' ratings and defensive adjustments before saving.
            GetKeyTrade()
            SetTeamDefAdjust(0)
            SaveSingleTeam()
        End If


        If iW = 2 Then
            ShowTeamRoster()
        Else
            glGlobal.Drafting = False
            ShowDraftTools()
            HideShow(7) 'Leave Setup Screens
        End If
    End Sub
    ''' <summary>
    ''' Packs team slot 1, its player and defender lists and its stadium into a c_TeamFile and
    ''' serializes it. The lists are copied from index 1, so entry 0 of each global list is never
    ''' written.
    ''' </summary>
    Public Sub SaveSingleTeam()
        Dim z As New c_TeamFile
        Dim sPath As String, sTempFile As String

        ' Win, loss and tie come from offensive stat slots 37 to 39, so the saved record matches
        ' the compiled stats.
        glTeamDB(1).win = CInt(glTeamDB(1).StatsO(37))
        glTeamDB(1).Loss = CInt(glTeamDB(1).StatsO(38))
        glTeamDB(1).Tie = CInt(glTeamDB(1).StatsO(39))

        z.Team = glTeamDB(1)

        ' Clearing first means the file holds exactly the global list entries from index 1 onward.
        z.Players.Clear()
        For X = 1 To glPlayersDB.Count - 1
            z.Players.Add(glPlayersDB(X))
        Next

        z.Def.Clear()
        For X = 1 To glDefDB.Count - 1
            z.Def.Add(glDefDB(X))
        Next

        ' Pro and college teams use separate stadium tables and separate root folders, and the
        ' team's Stadium value indexes the matching table.
        If glUserOpt.College = False Then
            z.Stadium = glStadiumsPDB(z.Team.Stadium)
            sPath = glUserPath & "\teams\"
        Else
            z.Stadium = glStadiumsCDB(z.Team.Stadium)
            sPath = glUserPath & "\teams_C\"
        End If

spPart2:
        ' Seasons before 2000 go into decade or half-decade folders, while 2000 to 2025 each get
        ' their own folder, and year 0 or any later year falls into Other. For example 1987 lands
        ' in 1980-1989, 1997 in 1995-1999 and 2031 in Other; a negative year reaches the 1900-1949
        ' case because only 0 is caught first.
        Select Case Val(z.Team.Year)
            Case 0 : sPath = sPath & "Other"
            Case Is <= 1949 : sPath = sPath & "1900-1949"
            Case Is <= 1959 : sPath = sPath & "1950-1959"
            Case Is <= 1969 : sPath = sPath & "1960-1969"
            Case Is <= 1979 : sPath = sPath & "1970-1979"
            Case Is <= 1989 : sPath = sPath & "1980-1989"
            Case Is <= 1994 : sPath = sPath & "1990-1994"
            Case Is <= 1999 : sPath = sPath & "1995-1999"
            Case 2000 : sPath = sPath & "2000"
            Case 2001 : sPath = sPath & "2001"
            Case 2002 : sPath = sPath & "2002"
            Case 2003 : sPath = sPath & "2003"
            Case 2004 : sPath = sPath & "2004"
            Case 2005 : sPath = sPath & "2005"
            Case 2006 : sPath = sPath & "2006"
            Case 2007 : sPath = sPath & "2007"
            Case 2008 : sPath = sPath & "2008"
            Case 2009 : sPath = sPath & "2009"
            Case 2010 : sPath = sPath & "2010"
            Case 2011 : sPath = sPath & "2011"
            Case 2012 : sPath = sPath & "2012"
            Case 2013 : sPath = sPath & "2013"
            Case 2014 : sPath = sPath & "2014"
            Case 2015 : sPath = sPath & "2015"
            Case 2016 : sPath = sPath & "2016"
            Case 2017 : sPath = sPath & "2017"
            Case 2018 : sPath = sPath & "2018"
            Case 2019 : sPath = sPath & "2019"
            Case 2020 : sPath = sPath & "2020"
            Case 2021 : sPath = sPath & "2021"
            Case 2022 : sPath = sPath & "2022"
            Case 2023 : sPath = sPath & "2023"
            Case 2024 : sPath = sPath & "2024"
            Case 2025 : sPath = sPath & "2025"
            Case Else : sPath = sPath & "Other"
        End Select

        ' The file name joins year, trimmed name and trimmed nickname with underscores, and the
        ' .T10 file goes inside the season folder chosen above.
        SerializeBinary(z, sPath & "/" & Format(z.Team.Year, "") & "_" & Trim(z.Team.Name) & "_" & Trim(z.Team.Nickname) & ".T10")

        ' After the permanent save, the matching working copy under TempTeam or TempTeam_C is
        ' deleted.
        sTempFile = glTeamDB(1).Year & "_" & glTeamDB(1).Name & "_" & glTeamDB(1).Nickname
        If glUserOpt.College Then
            sTempFile = glUserPath & "TempTeam_C\" & sTempFile & ".T10"
        Else
            sTempFile = glUserPath & "TempTeam\" & sTempFile & ".T10"
        End If
        KillFile(sTempFile)
    End Sub
    ''' <summary>
    ''' Rebuilds the current team's seven key-player rating totals, then the team ratings and
    ''' defensive adjustments derived from them.
    ''' </summary>
    Public Sub GetKeyTrade()
        ' Key-player selection comes first because the loop below sums only ratings whose KeyPos
        ' flag equals 1.
        If glTeamDB(glGlobal.Team).Draft Then GetKeyDefDraft(False, False, 0, True) Else GetKeyDef(False, 0)
        ' Totals are zeroed before accumulating so that repeated calls do not stack onto earlier
        ' sums.
        glTeamDB(glGlobal.Team).OffRun = 0
        glTeamDB(glGlobal.Team).OffPR = 0
        glTeamDB(glGlobal.Team).DefRun = 0
        glTeamDB(glGlobal.Team).DefPC = 0
        glTeamDB(glGlobal.Team).DefSack = 0
        glTeamDB(glGlobal.Team).DefLPC = 0
        glTeamDB(glGlobal.Team).DefInt = 0
        ' Each KeyPos slot gates a different total, so one player can feed several. For example,
        ' KeyPos(3)=1 together with KeyPos(5)=1 adds both RunDef and SackDef.
        For X = 1 To glDefDB.Count - 1
            With glDefDB(X)
                If .Team = glGlobal.Team Then
                    If .Def.KeyPos(1) = 1 Then glTeamDB(glGlobal.Team).OffRun += .Def.RunOff
                    If .Def.KeyPos(2) = 1 Then glTeamDB(glGlobal.Team).OffPR += .Def.PROff
                    If .Def.KeyPos(3) = 1 Then glTeamDB(glGlobal.Team).DefRun += .Def.RunDef
                    If .Def.KeyPos(4) = 1 Then glTeamDB(glGlobal.Team).DefPC += .Def.PCDef
                    If .Def.KeyPos(5) = 1 Then glTeamDB(glGlobal.Team).DefSack += .Def.SackDef
                    If .Def.KeyPos(6) = 1 Then glTeamDB(glGlobal.Team).DefLPC += .Def.LPCDef
                    If .Def.KeyPos(7) = 1 Then glTeamDB(glGlobal.Team).DefInt += .Def.IntDef
                End If
            End With
        Next
        ' SetTeamRatingsTrade converts the fresh totals into team ratings, so it must run after
        ' the loop.
        SetTeamRatingsTrade()
        SetTeamDefAdjust(0)
    End Sub
    ''' <summary>
    ''' Builds the eight DefAdj values for glGlobal.Team. For each key player, the margin of a
    ''' rating over the depth cutoff is weighted by how many games of that player's injury rating
    ''' the backups can cover, then averaged per game and scaled. sWeek matters only for college
    ''' teams, where 0 switches the game count to the won-lost total.
    ''' </summary>
    Public Sub SetTeamDefAdjust(ByVal sWeek As Integer)
        Dim X, sOGames, sDGames, sCnt, sCntO, sCntDL, sCntD, sInjAttr As Integer
        Dim g8DefORating, g8DefOPRating, g6DefDLRating, g6DefLBRating, g6DefLBPRating, g6DefDBPRating, g6DefDBMPRating, g6DefDBLPRating As Integer
        Dim sOpen(8) As Integer

        ' Returning early when the team has no offensive games avoids division by zero below, but
        ' leaves DefAdj holding its previous values.
        GetTeamGames(sDGames, sOGames, glGlobal.Team, 0)
        If sOGames = 0 Then Exit Sub
        If glUserOpt.College Then
            If sWeek = 0 Then
                ' College week 0 uses wins plus losses, with ties excluded, and falls back to 12
                ' games when both are 0.
                sOGames = glTeamDB(glGlobal.Team).win + glTeamDB(glGlobal.Team).Loss : If sOGames = 0 Then sOGames = 12
            End If
        End If

        ' The cutoffs are the 8th best offensive line ratings and the 6th best defensive ratings
        ' by group; a rating must reach its cutoff to contribute.
        g8DefORating = fFind8OR(glGlobal.Team, True)
        g8DefOPRating = fFind8OP(glGlobal.Team, True)
        g6DefDLRating = fFind6DL(glGlobal.Team, True)
        g6DefLBRating = fFind6LBR(glGlobal.Team, True)
        g6DefLBPRating = fFind6LBP(glGlobal.Team, True)
        g6DefDBPRating = fFind6DBP(glGlobal.Team, True)
        g6DefDBMPRating = fFind6DBM(glGlobal.Team, True)
        g6DefDBLPRating = fFind6DBL(glGlobal.Team, True)

        ' DefAdj is reset here, so draft teams exit on the next line with all eight values at 0.
        For X = 1 To 8 : glTeamDB(glGlobal.Team).DefAdj(X) = 0 : Next

        If glTeamDB(glGlobal.Team).Draft Then Exit Sub

        ' Depth counts per group: OL is any OffPos above 0, DL is 15 to 17, LB is 18 to 20 and DB
        ' is 21 to 27.
        For X = 1 To glDefDB.Count - 1
            If glDefDB(X).Team = glGlobal.Team Then
                With glDefDB(X)
                    If .Def.OffPos > 0 Then sCnt += 1
                    Select Case .Def.DefPos
                        Case 15, 16, 17 : sCntDL += 1
                        Case 18 To 20 : sCntD += 1
                        Case 21 To 27 : sCntO += 1
                    End Select
                End With
            End If
        Next

        ' Each pool is the number of player-games of backup depth beyond the starters. With 9
        ' linemen and 16 games, sOpen(1) = (9 - 7) * 16 = 32; with fewer players than starters,
        ' the pool is negative.
        sOpen(1) = (sCnt - 7) * sOGames
        sOpen(2) = (sCntD - 5) * sOGames
        sOpen(3) = (sCntO - 5) * sOGames
        sOpen(4) = (sCntDL - 5) * sOGames

        For X = 1 To glDefDB.Count - 1
            If glDefDB(X).Team = glGlobal.Team Then
                With glDefDB(X)
                    ' Only key players draw on the pools. sInjAttr is the player's injury rating
                    ' capped at what remains in the pool, and the pool shrinks by the amount
                    ' granted; a player in two groups is capped by each pool in turn.
                    If .Def.KeyOff Or .Def.KeyDef Then
                        sInjAttr = .InjRat
                        If .Def.OffPos > 0 Then
                            ' Example: InjRat 5 against 32 remaining grants 5 and leaves 27, while
                            ' InjRat 40 against 27 grants 27 and empties the pool. A negative pool
                            ' makes sInjAttr negative, which the sInjAttr > 0 test then rejects.
                            If sInjAttr > sOpen(1) Then
                                sInjAttr = sOpen(1) : sOpen(1) = 0
                            Else : sOpen(1) -= sInjAttr
                            End If
                        End If
                        If .Def.DefPos > 17 And .Def.DefPos < 21 Then
                            If sInjAttr > sOpen(2) Then
                                sInjAttr = sOpen(2) : sOpen(2) = 0
                            Else : sOpen(2) -= sInjAttr
                            End If
                        End If
                        If .Def.DefPos > 20 And .Def.DefPos < 28 Then
                            If sInjAttr > sOpen(3) Then
                                sInjAttr = sOpen(3) : sOpen(3) = 0
                            Else : sOpen(3) -= sInjAttr
                            End If
                        End If
                        If .Def.DefPos > 14 And .Def.DefPos < 18 Then
                            If sInjAttr > sOpen(4) Then
                                sInjAttr = sOpen(4) : sOpen(4) = 0
                            Else : sOpen(4) -= sInjAttr
                            End If
                        End If
                    End If

                    ' sInjAttr is not reset for non-key players, so the key check is repeated here
                    ' to keep an earlier player's value from being applied.
                    If sInjAttr > 0 Then
                        If .Def.KeyOff Or .Def.KeyDef Then
                            Select Case .Def.OffPos
                                Case Is > 0
                                    ' An OL margin counts only when the team carries 8 or more
                                    ' linemen. For example, RunOff 50 against a cutoff of 45 with
                                    ' sInjAttr 4 adds (50 - 45) * 4 = 20 to DefAdj(1).
                                    If .Def.RunOff >= g8DefORating Then
                                        If sCnt < 8 Then

                                        Else : glTeamDB(glGlobal.Team).DefAdj(1) += ((.Def.RunOff - g8DefORating) * sInjAttr)
                                        End If
                                    End If
                                    If .Def.PROff >= g8DefOPRating Then
                                        If sCnt < 8 Then

                                        Else : glTeamDB(glGlobal.Team).DefAdj(2) += ((.Def.PROff - g8DefOPRating) * sInjAttr)
                                        End If
                                    End If
                            End Select

                            ' Defensive groups need at least 6 players before margins count. LBs
                            ' feed run (3) and pass coverage (4), while DBs feed pass coverage
                            ' (4), middle (5) and long (6).
                            If .Def.DefPos > 0 Then
                                Select Case .Def.DefPos
                                    Case 15 To 17
                                        If .Def.RunDef >= g6DefDLRating Then
                                            If sCntDL < 6 Then

                                            Else : glTeamDB(glGlobal.Team).DefAdj(3) += ((.Def.RunDef - g6DefDLRating) * sInjAttr)
                                            End If
                                        End If
                                    Case 18 To 20
                                        If .Def.RunDef >= g6DefLBRating Then
                                            If sCntD < 6 Then

                                            Else : glTeamDB(glGlobal.Team).DefAdj(3) += ((.Def.RunDef - g6DefLBRating) * sInjAttr)
                                            End If
                                        End If
                                        If .Def.PCDef >= g6DefLBPRating Then
                                            If sCntD < 6 Then

                                            Else : glTeamDB(glGlobal.Team).DefAdj(4) += ((.Def.PCDef - g6DefLBPRating) * sInjAttr)
                                            End If
                                        End If
                                    Case 21 To 27
                                        If .Def.PCDef >= g6DefDBPRating Then
                                            If sCntO < 6 Then

                                            Else : glTeamDB(glGlobal.Team).DefAdj(4) += ((.Def.PCDef - g6DefDBPRating) * sInjAttr)
                                            End If
                                        End If
                                        If .Def.MPCDef >= g6DefDBMPRating Then
                                            If sCntO < 6 Then

                                            Else : glTeamDB(glGlobal.Team).DefAdj(5) += ((.Def.MPCDef - g6DefDBMPRating) * sInjAttr)
                                            End If
                                        End If
                                        If .Def.LPCDef >= g6DefDBLPRating Then
                                            If sCntO < 6 Then

                                            Else : glTeamDB(glGlobal.Team).DefAdj(6) += ((.Def.LPCDef - g6DefDBLPRating) * sInjAttr)
                                            End If
                                        End If
                                End Select

                                ' Interceptions and sacks add the raw rating times sInjAttr with
                                ' no cutoff, subject to the same 6-player depth rule for the
                                ' player's group.
                                If .Def.IntDef > 0 Then
                                    If (.Def.DefPos < 18 And sCntDL < 6) Or (.Def.DefPos > 20 And sCntO < 6) Or (.Def.DefPos > 17 And .Def.DefPos < 21 And sCntD < 6) Then

                                    Else
                                        glTeamDB(glGlobal.Team).DefAdj(7) += (.Def.IntDef * sInjAttr)
                                    End If
                                End If

                                If .Def.SackDef > 0 Then
                                    If (.Def.DefPos < 18 And sCntDL < 6) Or (.Def.DefPos > 20 And sCntO < 6) Or (.Def.DefPos > 17 And .Def.DefPos < 21 And sCntD < 6) Then

                                    Else
                                        glTeamDB(glGlobal.Team).DefAdj(8) += (.Def.SackDef * sInjAttr)
                                    End If
                                End If
                            End If

                        End If
                    End If
                End With
            End If
        Next

        With glTeamDB(glGlobal.Team)
            ' Totals become per-game averages, then each slot gets its own scale, and defensive
            ' slots 3 to 6 are negated. Example: DefAdj(1) = 208 over 16 games is 13, and 13 / 6.5
            ' gives 2.0.
            For X = 1 To 8 : .DefAdj(X) = .DefAdj(X) / sOGames : Next

            .DefAdj(1) = Math.Round(.DefAdj(1) / 6.5, 1)
            .DefAdj(2) = Math.Round(.DefAdj(2), 1)
            .DefAdj(3) = -Math.Round(.DefAdj(3) / 5, 1)
            .DefAdj(4) = -Math.Round(.DefAdj(4) / 3, 1)
            .DefAdj(5) = -Math.Round(.DefAdj(5) / 10, 1)
            .DefAdj(6) = -Math.Round(.DefAdj(6) / 3, 1)
            .DefAdj(7) = Math.Round(.DefAdj(7) / 10, 1)
            .DefAdj(8) = Math.Round(.DefAdj(8), 1)
        End With
    End Sub
    ''' <summary>
    ''' Turns the key-player totals plus the AllS_ additions into team defensive ratings, each
    ''' measured against a fixed baseline.
    ''' </summary>
    Public Sub SetTeamRatingsTrade()
        With glTeamDB(glGlobal.Team)
            If glUserOpt.College And glTeamDB(glGlobal.Team).Name = "California" And glTeamDB(glGlobal.Team).Year = 1987 Then glGlobal.Team = glGlobal.Team

            ' Example: run totals of 45 give (60 - 45) / 5 = 3.0, coverage 48 gives 4.0, sacks 36
            ' give 6.0 and interceptions 55 give 1.5. Higher totals lower the run and coverage
            ' ratings but raise the sack and interception ratings.
            .RunDef = Math.Round((60 - (.DefRun + .AllS_DefRun)) / 5, 1)
            .PC = Math.Round((60 - (.DefPC + .AllS_DefPC)) / 3, 1)
            .LPD = Math.Round(((30 - (.DefLPC + .AllS_DefLPC)) / 3), 1)
            ' MLPD and Yds are both derived from LPD, so LPD must be set first.
            .MLPD = fGetMLPD(.LPD)
            .Yds = fGetYDS(.LPD)
            .Sack = Math.Round(.DefSack + .AllS_DefSack - 30, 1)
            .Intercept = Math.Round(((.DefInt + .AllS_DefInt) - 40) / 10, 1)
        End With
    End Sub
    ''' <summary>
    ''' Full save pass for non-draft teams: re-rates every offensive player, computes team-level
    ''' numbers and adjustments, then writes the file. When bFC is True, each punt returner with
    ''' attempts gets a fair-catch value of 7.
    ''' </summary>
    Public Sub SaveTeamToSAT(ByVal bFC As Boolean)
        Dim X As Integer
        For X = 1 To glPlayersDB.Count - 1
            ' SetRealGLs runs before each rating call, and a player with several roles is rated
            ' once per role.
            If glPlayersDB(X).QB.IsQB Then SetRealGLs() : RatePlayerQB(X)
            If glPlayersDB(X).RB.Pos > 0 Then SetRealGLs() : RatePlayerRB(X)
            If glPlayersDB(X).Rec.Pos > 0 Then SetRealGLs() : RatePlayerRec(X)

            If bFC = True Then If glPlayersDB(X).PR.BasePR_Att > 0 Then glPlayersDB(X).PR.fc = 7
        Next

        EstimateSacks()
        AdjustDR(True, False)
        With glTeamDB(glGlobal.Team)
            ' The record is copied into win, loss and tie before the later steps, as
            ' SaveSingleTeam also does for slot 1.
            .win = CInt(.StatsO(37))
            .Loss = CInt(.StatsO(38))
            .Tie = CInt(.StatsO(39))
        End With

        ' SetTeamDefAdjust reads each defender's KeyOff and KeyDef flags, so it runs after
        ' key-player selection.
        If glTeamDB(glGlobal.Team).Draft Then GetKeyDefDraft(False, False, 0, True) Else GetKeyDef(False, 0)
        AdjustRBRun()
        SetPV(False)
        SetTeamFumble()
        SetTeamDefAdjust(0)

        SaveSingleTeam()

    End Sub
    ''' <summary>
    ''' Removes each team's offensive line contribution from QB and back ratings to store base
    ''' values. Players with Team below 1 use a default line total of 40.
    ''' </summary>
    Public Sub AdjustRBRun()
        Dim X As Integer, sOPR As Single
        For X = 1 To glPlayersDB.Count - 1
            With glPlayersDB(X)
                If .QB.IsQB Then
                    ' Example: HUR 50 with team pass-protection totals of 42 gives a BaseHUR of 8.
                    If .Team > 0 Then sOPR = glTeamDB(.Team).OffPR + glTeamDB(.Team).AllS_OffPR Else sOPR = 40
                    .QB.BaseHUR = .QB.HUR - sOPR
                End If
                If .QB.IsQB Or .RB.Pos > 0 Then
                    ' The run total is scaled by 6.5, as in DefAdj(1). A total of 52 gives 8, so
                    ' Rat 12.5 becomes a BaseRat of 4.5; with no team the deduction is 40 / 6.5,
                    ' about 6.15. QBs get these base run values too.
                    If .Team < 1 Then sOPR = 40 / 6.5 Else sOPR = (glTeamDB(.Team).OffRun + glTeamDB(.Team).AllS_OffRun) / 6.5
                    .RB.BaseRat = Math.Round(.RB.Rat - sOPR, 1)
                    .RB.BaseRatI = Math.Round(.RB.RatI - sOPR, 1)
                    .RB.BaseRatO = Math.Round(.RB.RatO - sOPR, 1)
                End If
            End With
        Next
    End Sub


    ''' <summary>
    ''' Returns True when the save must stop. Missing-position counts always block, while rating
    ''' warnings only appear in the dialog and block only if it returns 2. With sNoWarn True no
    ''' dialog appears, so only the hard errors decide.
    ''' </summary>
    Public Function fCheckBeforeSaveToSAT(Optional ByVal sNoWarn As Boolean = False) As Boolean
        Dim X As Integer, sErrMsg As String = "", sBlock As Boolean = False
        Dim sCnt(4) As Integer, sCntDef(3) As Integer, sCntDef1 As Integer
        Dim sCntDB(3) As Integer
        ' Defender position checks apply only when team slot 1 is not a draft team; the offensive
        ' role checks below apply either way.
        If glTeamDB(1).Draft = False Then
            For X = 1 To glDefDB.Count - 1
                With glDefDB(X)
                    Select Case .Def.DefPos
                        ' DL slots 15 to 17 map to sCntDef(1..3), and DBs split into 21, 22 to 24
                        ' and 25 to 27, with sCntDef(0) and sCntDB(0) holding the totals.
                        Case 15 To 17 : sCntDef(.Def.DefPos - 14) += 1 : sCntDef(0) += 1
                        Case 21 : sCntDB(1) += 1 : sCntDB(0) += 1
                        Case 22 To 24 : sCntDB(2) += 1 : sCntDB(0) += 1
                        Case 25 To 27 : sCntDB(3) += 1 : sCntDB(0) += 1
                        Case 18 To 20 : sCntDef1 += 1
                    End Select
                    Select Case .Def.OffPos
                        ' OffPos 7 goes into sCnt(1), which the pro checks add to the center,
                        ' guard and tackle counts alike, so one such lineman counts toward each of
                        ' them.
                        Case 8 : sCnt(2) += 1 : sCnt(0) += 1
                        Case 9 To 11 : sCnt(3) += 1 : sCnt(0) += 1
                        Case 12 To 14 : sCnt(4) += 1 : sCnt(0) += 1
                        Case 7 : sCnt(1) += 1 : sCnt(0) += 1
                    End Select
                End With
            Next

            ' Each failed minimum appends a line to the message and forces a block.
            If sCntDef(0) < 5 Then sErrMsg &= " Need at least 5 Defensive Linemen" & vbCr : sBlock = True
            If sCntDef1 < 5 Then sErrMsg &= " Need at least 5 Linebackers" & vbCr : sBlock = True
            If sCntDB(0) < 5 Then sErrMsg &= " Need at least 5 Defensive Backs" & vbCr : sBlock = True
            If sCnt(0) < 7 Then sErrMsg &= " Need at least 7 Offensive Linemen" & vbCr : sBlock = True
            ' Center, guard and tackle minimums apply to pro teams only; college teams need only
            ' the 7-lineman total.
            If glUserOpt.College = False Then
                If sCnt(1) + sCnt(2) = 0 Then sErrMsg &= " Need at least 1 Center" & vbCr : sBlock = True
                If sCnt(1) + sCnt(3) < 2 Then sErrMsg &= " Need at least 2 Guards" & vbCr : sBlock = True
                If sCnt(1) + sCnt(4) < 2 Then sErrMsg &= " Need at least 2 Tackles" & vbCr : sBlock = True
            End If
        End If

        Dim sCntPer(9) As Integer
        For X = 1 To glPlayersDB.Count - 1
            With glPlayersDB(X)
                ' A player can count in several roles; for example, a back who also returns punts
                ' adds to slots 2 and 9.
                If .QB.IsQB Then sCntPer(1) += 1
                If .RB.Pos > 0 Then sCntPer(2) += 1
                If .Rec.Pos = 5 Then sCntPer(3) += 1
                If .Rec.Pos = 6 Then sCntPer(4) += 1
                If .K.BaseFG_Att > 0 Then sCntPer(5) += 1
                If .K.BaseXP_Att > 0 Then sCntPer(6) += 1
                If .P.BaseP_Att > 0 Then sCntPer(7) += 1
                If .KR.BaseKR_Att > 0 Then sCntPer(8) += 1
                If .PR.BasePR_Att > 0 Then sCntPer(9) += 1
            End With
        Next

        If sCntPer(1) = 0 Then sErrMsg &= " Need at least 1 Quarterback" & vbCr : sBlock = True
        If sCntPer(2) < 2 Then sErrMsg &= " Need at least 2 Running Backs" & vbCr : sBlock = True
        ' Y50 changes only the message wording, since both branches need at least 3 players at
        ' receiver positions 5 and 6.
        If glTeamDB(1).Y50 Then
            If sCntPer(3) + sCntPer(4) < 3 Then sErrMsg &= " Need at least 3 Ends\Flankers" & vbCr : sBlock = True
        Else : If sCntPer(3) + sCntPer(4) < 3 Then sErrMsg &= " Need at least 3 WR/TE" & vbCr : sBlock = True
        End If

        ' Having neither field-goal nor extra-point attempts gives one combined message; otherwise
        ' each missing kind is reported separately.
        If sCntPer(5) + sCntPer(6) = 0 Then
            sErrMsg &= " Need at least 1 kicker" & vbCr : sBlock = True
        Else
            If sCntPer(5) = 0 Then sErrMsg &= " Need at least 1 Kicker with FG attempts" & vbCr : sBlock = True
            If sCntPer(6) = 0 Then sErrMsg &= " Need at least 1 Kicker with XP attempts" & vbCr : sBlock = True
        End If

        If sCntPer(7) = 0 Then sErrMsg &= " Need at least 1 Punter" & vbCr : sBlock = True
        If sCntPer(8) = 0 Then sErrMsg &= " Need at least 1 Kick Returner" & vbCr : sBlock = True
        If sCntPer(9) = 0 Then sErrMsg &= " Need at least 1 Punt Returner" & vbCr : sBlock = True

        ' These checks only add message lines and never set sBlock themselves.
        For X = 1 To glPlayersDB.Count - 1
            With glPlayersDB(X)
                If .KR.TD > 100 Then sErrMsg &= Trim(.sName) & " has a KOR TD rating over 100" & vbCr
                If .PR.TD > 100 Then sErrMsg &= Trim(.sName) & " has a PR TD rating over 100" & vbCr
            End With
        Next

        For X = 1 To glDefDB.Count - 1
            With glDefDB(X)
                If .Def.IntNum > 0 And .Def.IntRat = 0 Then sErrMsg &= Trim(.sName) & " has no INT rating" & vbCr
            End With
        Next

        ' A dialog result of 2 turns any message, even one holding only warnings, into a block.
        If Trim(sErrMsg) <> "" And sNoWarn = False Then
            RooMessage("Roster Issue", sErrMsg, "", 1, True)
            If glGlobal.MessageReturn = 2 Then sBlock = True
        End If

        Return sBlock
    End Function
    ''' <summary>
    ''' Returns the 8th highest RunOff among sT's offensive linemen that pass fIOQual, or the lowest
    ''' when fewer than 8 qualify, or 0 when none do. Example: ratings 60, 55, 52, 50, 48, 47, 45,
    ''' 44, 40 give 44.
    ''' </summary>
    Public Function fFind8OR(ByVal sT As Integer, Optional ByVal sReset As Boolean = False) As Integer
        ' sScan and sValue grow by one slot per qualifier with index 0 unused, so the entries sit
        ' at 1 to X.
        Dim X, Z, zSave As Integer, sScan(0) As Integer, sValue(0) As Integer
        fFind8OR = 0
        For Z = 1 To glDefDB.Count - 1
            With glDefDB(Z)
                If .Def.OffPos > 0 And .Team = sT Then
                    If fIOQual(.GIn, .GOut, sReset) Then
                        X += 1
                        ReDim Preserve sScan(X)
                        ReDim Preserve sValue(X)
                        sScan(X) = Z : sValue(X) = .Def.RunOff
                    End If
                End If
            End With
        Next
        ' Bubble sort into descending order. zSave serves both as the swap temporary and as a
        ' flag, reset to 0 after any swap, so passes repeat until one makes no swaps.
        Do
            zSave = 1
            For Z = 1 To X - 1
                If sValue(Z) < sValue(Z + 1) Then
                    zSave = sValue(Z) : sValue(Z) = sValue(Z + 1) : sValue(Z + 1) = zSave
                    zSave = sScan(Z) : sScan(Z) = sScan(Z + 1) : sScan(Z + 1) = zSave
                    zSave = 0
                End If
            Next
        Loop Until zSave = 1

        ' After the descending sort, sValue(8) is the 8th best; with X from 1 to 7, sValue(X) is
        ' the lowest qualifier.
        If X > 7 Then fFind8OR = sValue(8) Else If X > 0 Then fFind8OR = sValue(X)
    End Function
    ''' <summary>
    ''' Same as fFind8OR but ranks PROff, giving the pass-protection cutoff.
    ''' </summary>
    Public Function fFind8OP(ByVal sT As Integer, Optional ByVal sReset As Boolean = False) As Integer
        Dim X, Z, zSave As Integer, sScan(0) As Integer, sValue(0) As Integer
        fFind8OP = 0
        For Z = 1 To glDefDB.Count - 1
            With glDefDB(Z)
                If .Def.OffPos > 0 And .Team = sT Then
                    If fIOQual(.GIn, .GOut, sReset) Then
                        X += 1
                        ReDim Preserve sScan(X)
                        ReDim Preserve sValue(X)
                        sScan(X) = Z : sValue(X) = .Def.PROff
                    End If
                End If
            End With
        Next
        Do
            zSave = 1
            For Z = 1 To X - 1
                If sValue(Z) < sValue(Z + 1) Then
                    zSave = sValue(Z) : sValue(Z) = sValue(Z + 1) : sValue(Z + 1) = zSave
                    zSave = sScan(Z) : sScan(Z) = sScan(Z + 1) : sScan(Z + 1) = zSave
                    zSave = 0
                End If
            Next
        Loop Until zSave = 1

        If X > 7 Then fFind8OP = sValue(8) Else If X > 0 Then fFind8OP = sValue(X)
    End Function
    ''' <summary>
    ''' Returns the 6th highest RunDef among qualifying linemen in DefPos 15 to 17, the lowest when
    ''' fewer than 6 qualify, or 0 when none do.
    ''' </summary>
    Public Function fFind6DL(ByVal sT As Integer, Optional ByVal sReset As Boolean = False) As Integer
        Dim X, Z, zSave As Integer, sScan(0) As Integer, sValue(0) As Integer
        fFind6DL = 0
        For Z = 1 To glDefDB.Count - 1
            With glDefDB(Z)
                If .Def.DefPos > 14 And .Def.DefPos < 18 And .Team = sT Then
                    If fIOQual(.GIn, .GOut, sReset) Then
                        X += 1
                        ReDim Preserve sScan(X)
                        ReDim Preserve sValue(X)
                        sScan(X) = Z : sValue(X) = .Def.RunDef
                    End If
                End If
            End With
        Next
        Do
            zSave = 1
            For Z = 1 To X - 1
                If sValue(Z) < sValue(Z + 1) Then
                    zSave = sValue(Z) : sValue(Z) = sValue(Z + 1) : sValue(Z + 1) = zSave
                    zSave = sScan(Z) : sScan(Z) = sScan(Z + 1) : sScan(Z + 1) = zSave
                    zSave = 0
                End If
            Next
        Loop Until zSave = 1

        ' X > 5 means at least 6 qualifiers, so sValue(6) is the 6th best.
        If X > 5 Then fFind6DL = sValue(6) Else If X > 0 Then fFind6DL = sValue(X)
    End Function
    ''' <summary>
    ''' Same ranking on RunDef for linebackers, DefPos 18 to 20.
    ''' </summary>
    Public Function fFind6LBR(ByVal sT As Integer, Optional ByVal sReset As Boolean = False) As Integer
        Dim X, Z, zSave As Integer, sScan(0) As Integer, sValue(0) As Integer
        fFind6LBR = 0
        For Z = 1 To glDefDB.Count - 1
            With glDefDB(Z)
                If .Def.DefPos > 17 And .Def.DefPos < 21 And .Team = sT Then
                    If fIOQual(.GIn, .GOut, sReset) Then
                        X += 1
                        ReDim Preserve sScan(X)
                        ReDim Preserve sValue(X)
                        sScan(X) = Z : sValue(X) = .Def.RunDef
                    End If
                End If
            End With
        Next
        Do
            zSave = 1
            For Z = 1 To X - 1
                If sValue(Z) < sValue(Z + 1) Then
                    zSave = sValue(Z) : sValue(Z) = sValue(Z + 1) : sValue(Z + 1) = zSave
                    zSave = sScan(Z) : sScan(Z) = sScan(Z + 1) : sScan(Z + 1) = zSave
                    zSave = 0
                End If
            Next
        Loop Until zSave = 1

        If X > 5 Then fFind6LBR = sValue(6) Else If X > 0 Then fFind6LBR = sValue(X)
    End Function
    ''' <summary>
    ''' Ranks PCDef for every DefPos above 20; unlike the DB depth count in SetTeamDefAdjust, there
    ''' is no upper bound of 27 here.
    ''' </summary>
    Public Function fFind6DBP(ByVal sT As Integer, Optional ByVal sReset As Boolean = False) As Integer
        Dim X, Z, zSave As Integer, sScan(0) As Integer, sValue(0) As Integer
        fFind6DBP = 0
        For Z = 1 To glDefDB.Count - 1
            With glDefDB(Z)
                If .Def.DefPos > 20 And .Team = sT Then
                    If fIOQual(.GIn, .GOut, sReset) Then
                        X += 1
                        ReDim Preserve sScan(X)
                        ReDim Preserve sValue(X)
                        sScan(X) = Z : sValue(X) = .Def.PCDef
                    End If
                End If
            End With
        Next
        Do
            zSave = 1
            For Z = 1 To X - 1
                If sValue(Z) < sValue(Z + 1) Then
                    zSave = sValue(Z) : sValue(Z) = sValue(Z + 1) : sValue(Z + 1) = zSave
                    zSave = sScan(Z) : sScan(Z) = sScan(Z + 1) : sScan(Z + 1) = zSave
                    zSave = 0
                End If
            Next
        Loop Until zSave = 1

        If X > 5 Then fFind6DBP = sValue(6) Else If X > 0 Then fFind6DBP = sValue(X)
    End Function
    ''' <summary>
    ''' Same ranking on LPCDef for DefPos above 20, giving the long pass cutoff.
    ''' </summary>
    Public Function fFind6DBL(ByVal sT As Integer, Optional ByVal sReset As Boolean = False) As Integer
        Dim X, Z, zSave As Integer, sScan(0) As Integer, sValue(0) As Integer
        fFind6DBL = 0
        For Z = 1 To glDefDB.Count - 1
            With glDefDB(Z)
                If .Def.DefPos > 20 And .Team = sT Then
                    If fIOQual(.GIn, .GOut, sReset) Then
                        X += 1
                        ReDim Preserve sScan(X)
                        ReDim Preserve sValue(X)
                        sScan(X) = Z : sValue(X) = .Def.LPCDef
                    End If
                End If
            End With
        Next
        Do
            zSave = 1
            For Z = 1 To X - 1
                If sValue(Z) < sValue(Z + 1) Then
                    zSave = sValue(Z) : sValue(Z) = sValue(Z + 1) : sValue(Z + 1) = zSave
                    zSave = sScan(Z) : sScan(Z) = sScan(Z + 1) : sScan(Z + 1) = zSave
                    zSave = 0
                End If
            Next
        Loop Until zSave = 1

        If X > 5 Then fFind6DBL = sValue(6) Else If X > 0 Then fFind6DBL = sValue(X)
    End Function
    ''' <summary>
    ''' Same ranking on MPCDef for DefPos above 20.
    ''' </summary>
    Public Function fFind6DBM(ByVal sT As Integer, Optional ByVal sReset As Boolean = False) As Integer
        Dim X, Z, zSave As Integer, sScan(0) As Integer, sValue(0) As Integer
        fFind6DBM = 0
        For Z = 1 To glDefDB.Count - 1
            With glDefDB(Z)
                If .Def.DefPos > 20 And .Team = sT Then
                    If fIOQual(.GIn, .GOut, sReset) Then
                        X += 1
                        ReDim Preserve sScan(X)
                        ReDim Preserve sValue(X)
                        sScan(X) = Z : sValue(X) = .Def.MPCDef
                    End If
                End If
            End With
        Next
        Do
            zSave = 1
            For Z = 1 To X - 1
                If sValue(Z) < sValue(Z + 1) Then
                    zSave = sValue(Z) : sValue(Z) = sValue(Z + 1) : sValue(Z + 1) = zSave
                    zSave = sScan(Z) : sScan(Z) = sScan(Z + 1) : sScan(Z + 1) = zSave
                    zSave = 0
                End If
            Next
        Loop Until zSave = 1

        If X > 5 Then fFind6DBM = sValue(6) Else If X > 0 Then fFind6DBM = sValue(X)
    End Function
    ''' <summary>
    ''' Same ranking on PCDef for linebackers, DefPos 18 to 20.
    ''' </summary>
    Public Function fFind6LBP(ByVal sT As Integer, Optional ByVal sReset As Boolean = False) As Integer
        Dim X, Z, zSave As Integer, sScan(0) As Integer, sValue(0) As Integer
        fFind6LBP = 0
        For Z = 1 To glDefDB.Count - 1
            With glDefDB(Z)
                If .Def.DefPos > 17 And .Def.DefPos < 21 And .Team = sT Then
                    If fIOQual(.GIn, .GOut, sReset) Then
                        X += 1
                        ReDim Preserve sScan(X)
                        ReDim Preserve sValue(X)
                        sScan(X) = Z : sValue(X) = .Def.PCDef
                    End If
                End If
            End With
        Next
        Do
            zSave = 1
            For Z = 1 To X - 1
                If sValue(Z) < sValue(Z + 1) Then
                    zSave = sValue(Z) : sValue(Z) = sValue(Z + 1) : sValue(Z + 1) = zSave
                    zSave = sScan(Z) : sScan(Z) = sScan(Z + 1) : sScan(Z + 1) = zSave
                    zSave = 0
                End If
            Next
        Loop Until zSave = 1

        If X > 5 Then fFind6LBP = sValue(6) Else If X > 0 Then fFind6LBP = sValue(X)
    End Function


End Module
