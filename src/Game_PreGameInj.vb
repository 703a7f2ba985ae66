''' <summary>
''' Rolls injuries before a game for one side of the current game glGame(glGlobal.RTSGame), one
''' player list at a time: RBNos, RecNos, the kicking and return lists, QBNos and DefNos groups.
''' Each SetInjuries routine first counts the players in its list who are still available, to cap
''' how many may be hurt. It then derives each candidate's expected injured games and subtracts
''' InjThisSeason. It rolls against a season length scaled by fInjFactor and picks a length clipped
''' to the schedule, to GOut and to fOKToInjure. A hit sets InjNew_Out, writes -1 into the covered
''' Injured slots (1 to 20) and mirrors them as 999 into glDefDB/glPlayersDB through SetInjTrack;
''' ClearGameInjuries later resets those 999 marks to 0.
''' </summary>
Module Game_PreGameInj
    ''' <summary>
    ''' Walks the schedule in glScheduleNos order, counting entries whose t(0) or t(1) equals sTeam,
    ''' and returns the Week of the sGame-th such entry. Returns 0 when sTeam appears fewer than
    ''' sGame times, or when sGame is 0 or less, because the count is raised before each comparison.
    ''' Example: if sTeam appears in entries with weeks 1, 3 and 4, sGame = 2 returns 3. Index 0 of
    ''' glScheduleNos is never read.
    ''' </summary>
    Function fFindWeek(ByVal sTeam As Integer, ByVal sGame As Integer) As Integer
        Dim mGames, t As Integer
        fFindWeek = 0
        For t = 1 To glScheduleDB.Count - 1
            If glScheduleDB(glScheduleNos(t)).t(0) = sTeam Then
                mGames += 1
                If mGames = sGame Then
                    fFindWeek = glScheduleDB(glScheduleNos(t)).Week
                    Exit For
                End If
            End If
            ' Checked on its own rather than as an Else, so an entry naming sTeam in both
            ' positions counts twice; the Exit For above stops the loop before this check when the
            ' t(0) match already reached sGame.
            If glScheduleDB(glScheduleNos(t)).t(1) = sTeam Then
                mGames += 1
                If mGames = sGame Then
                    fFindWeek = glScheduleDB(glScheduleNos(t)).Week
                    Exit For
                End If
            End If
        Next t
    End Function

    ''' <summary>
    ''' Returns the player's Games count, falling back to the season's GamesPT when Games is 0. The
    ''' floor of 14 applies only to that fallback. Examples: Games 0 with GamesPT 10 gives 14, while
    ''' Games 10 gives 10.
    ''' </summary>
    Function GetNoGames(ByVal iP As Integer, ByVal iT As Integer) As Integer
        With glGame(glGlobal.RTSGame).Players(iT).Players(iP)
            GetNoGames = .Games
            If GetNoGames = 0 Then
                GetNoGames = glSeasonOpt.GamesPT
                If GetNoGames < 14 Then
                    GetNoGames = 14
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Counts how many of the team's first iMaxGame games fall inside the player's GIn..GOut
    ''' window, where a GOut of 0 leaves the window open-ended. Each game's week comes from
    ''' fFindWeek on the team's ID, which rescans the whole schedule for every i. Example: GIn 3,
    ''' GOut 0 and weeks 1 to 5 give 3. A game fFindWeek cannot find yields week 0, which counts
    ''' only when GIn is 0 or less.
    ''' </summary>
    Function GetGA(ByVal iP As Integer, ByVal iT As Integer, ByVal iMaxGame As Integer) As Integer
        GetGA = 0
        For i = 1 To iMaxGame
            Dim mWeek As Integer = fFindWeek(glGame(glGlobal.RTSGame).Teams(iT).ID, i)
            With glGame(glGlobal.RTSGame).Players(iT).Players(iP)
                ' Both bounds are inclusive; e.g. GIn 3 and GOut 5 count weeks 3, 4 and 5.
                If .GIn <= mWeek Then
                    If .GOut >= mWeek Or .GOut = 0 Then
                        GetGA += 1

                    End If
                End If
            End With
        Next
    End Function

    ''' <summary>
    ''' Rescales InjRat, read as a count over the player's Games, to iMaxGame games, rounding to the
    ''' nearest whole number and raising a zero result to 1. Example: InjRat 4, Games 16, iMaxGame 8
    ''' gives 32/16 = 2. InjRat 1 with the same games gives 0.5, and Math.Round's default rounding
    ''' to even turns that into 0, then 1. An InjRat of 0 or less is returned as is.
    ''' </summary>
    Function GetInjAdj(ByVal iP As Integer, ByVal iT As Integer, ByVal iMaxGame As Integer) As Integer
        With glGame(glGlobal.RTSGame).Players(iT).Players(iP)
            GetInjAdj = .InjRat
            If GetInjAdj > 0 Then
                ' Shrinks the count when fewer games are considered than the player's Games.
                If iMaxGame < .Games Then
                    GetInjAdj = Math.Round((GetInjAdj * iMaxGame) / .Games, 0)
                    If GetInjAdj = 0 Then
                        GetInjAdj = 1
                    End If

                End If
                ' Grows the count when more games are considered; the .Games > 0 guard keeps Games
                ' of 0 from being divided by. After the first branch has run, iMaxGame can no
                ' longer exceed Games, so at most one rescale happens.
                If iMaxGame > .Games And .Games > 0 Then
                    GetInjAdj = Math.Round((GetInjAdj * iMaxGame) / .Games, 0)
                    If GetInjAdj = 0 Then
                        GetInjAdj = 1
                    End If
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Counts the run of consecutive positive Injured slots starting at iThisGame and stopping at
    ''' slot 20 or at the first slot that is 0 or below. Returns 0 when the iThisGame slot itself
    ''' isn't positive. The -1 marks this module writes never count. Example: slots 5 to 7 holding
    ''' 2, 2 and 0 give 2 from iThisGame 5.
    ''' </summary>
    Function GetInjGames(ByVal iP As Integer, ByVal iT As Integer, ByVal iThisGame As Integer) As Integer
        GetInjGames = 0
        With glGame(glGlobal.RTSGame).Players(iT).Players(iP)
            If .Injured(iThisGame) > 0 Then
                For t = iThisGame To 20
                    If .Injured(t) > 0 Then
                        GetInjGames += 1
                    Else
                        Exit For
                    End If
                Next t
            End If
        End With
    End Function

    ''' <summary>
    ''' Produces a MustBeInjured value in one of four bands 900 wide. A fRand(6, 0) result of 1
    ''' starts at 0, 2 or 3 at 900, 4 or 5 at 1800, and 6 at 2700; fRand(900, 0) is then added. The
    ''' two middle bands each take two of the six cases. Any other result leaves 0. Example: a 4
    ''' followed by 250 returns 2050.
    ''' </summary>
    Function fGetMustLength() As Integer
        fGetMustLength = 0
        Select Case CInt(fRand(6, 0))
            Case 1
                fGetMustLength = 0
                fGetMustLength += fRand(900, 0)
            Case 2, 3
                fGetMustLength = 900
                fGetMustLength += fRand(900, 0)
            Case 4, 5
                fGetMustLength = 1800
                fGetMustLength += fRand(900, 0)
            Case 6
                fGetMustLength = 2700
                fGetMustLength += fRand(900, 0)
        End Select
    End Function


    ''' <summary>
    ''' Returns the multiplier the SetInjuries routines apply to a season length to set the range of
    ''' the injury roll, which they then compare with the remaining injury count. Playoff,
    ''' exhibition and tourney games get a flat 1.5 before any other rule is tried. With FreeTeams
    ''' set to 1, a team whose ID exceeds 1 gets 1.4. Otherwise the factor comes from InjRat and the
    ''' share of the schedule reached.
    ''' </summary>
    Function fInjFactor(ByVal Available As Integer, ByVal sThisGame As Integer, ByVal sMaxGame As Integer, ByVal sRat As Integer, ByVal sT As Integer) As Single
        If glSeasonOpt.Playoff Then
            fInjFactor = (3.0!) / (2.0!)
            Exit Function
        End If
        If glSeasonOpt.Exhibition Then
            fInjFactor = (3.0!) / (2.0!)
            Exit Function
        End If
        If glSeasonOpt.Tourney Then
            fInjFactor = (3.0!) / (2.0!)
            Exit Function
        End If
        If glGame(glGlobal.RTSGame).Teams(sT).ID > 1 And glSeasonOpt.FreeTeams = 1 Then
            fInjFactor = 1.4!
            Exit Function
        End If
        ' When sRat exceeds three quarters of sMaxGame, the factor is 0.5. Otherwise it falls as
        ' the game number advances through the schedule: a share sThisGame/sMaxGame up to 0.125
        ' gives 1.1, up to 0.25 gives 0.8, up to 0.5 gives 0.4, up to 0.75 gives 0.2, and later
        ' games give 0.1. Example: game 6 of 16 is 0.375, so 0.4. The / here yields a fraction
        ' even with integer inputs.
        Select Case sRat
            Case Is > sMaxGame * 0.75
                fInjFactor = 0.5!
            Case Else
                Select Case sThisGame / sMaxGame
                    Case Is <= 0.125
                        fInjFactor = 1.1!
                    Case Is <= 0.25
                        fInjFactor = 0.8!
                    Case Is <= 0.5
                        fInjFactor = 0.4!
                    Case Is <= 0.75
                        fInjFactor = 0.2!
                    Case Else
                        fInjFactor = 0.1!
                End Select
        End Select
        ' Caps the factor at the player's active share when he was active for fewer than sMaxGame
        ' games. Example: Available 4 of 16 is 0.25, which replaces 0.4 but leaves 0.2 alone. This
        ' cap is skipped on the early-exit paths above.
        If Available < sMaxGame Then
            If Available / sMaxGame < fInjFactor Then
                fInjFactor = Available / sMaxGame
            End If
        End If

    End Function
    ''' <summary>
    ''' Rolls injuries for side sT's RBNos players. A first pass counts non-QB players who are
    ''' neither newly injured nor out for this game (mAvailTot), and how many of those have an
    ''' RB.Pos other than 1 (mNoIDB). The second pass gives each not-yet-injured player a roll only
    ''' while both caps stay above 0 and the player is not paired with an already-hurt first or
    ''' second listed player. When sInj is False, no roll happens.
    ''' </summary>
    Sub SetInjuriesRB(ByVal sT As Integer, ByVal sInj As Boolean)
        With glGame(glGlobal.RTSGame)
            Dim mGameDate As Integer
            ' mGameDate is passed to fGetThisGameNumber and afterwards serves as the number of
            ' games considered: it feeds GetGA, GetInjAdj and fInjFactor and sets the end slot for
            ' the length caps.
            Dim mThisGame As Integer = fGetThisGameNumber(.Teams(sT).ID, glGA(glGlobal.RTSGame).id, mGameDate)
            ' Clamped because Injured is indexed from 1 to 20 and mThisGame indexes it directly
            ' below.
            If mThisGame > 20 Then mThisGame = 20

            Dim mAvailTot, mNoIDB As Integer
            For t = 1 To .Teams(sT).RBNos.Count - 1
                With .Players(sT).Players(.Teams(sT).RBNos(t))
                    If .sName = "Gifford" Then
                        sT = sT
                    End If
                    If .InjNew_Inj = False And .Injured(mThisGame) = 0 Then
                        If .QB.IsQB = False Then
                            mAvailTot += 1
                            If .RB.Pos <> 1 Then
                                mNoIDB += 1
                            End If
                        End If

                    End If
                End With
            Next t

            ' mMaxNo is how many more players may be hurt: the available count minus 3, or minus 2
            ' when Y50 is False. Example: 5 available with Y50 True allows 2. Each injury lowers
            ' mMaxNo, and lowers mNoIDB when RB.Pos isn't 1; once either reaches 0, later players
            ' in the list no longer roll.
            Dim mMaxNo As Integer = mAvailTot - 3
            If .Teams(sT).Y50 = False Then
                mMaxNo = mAvailTot - 2
            End If
            For t As Integer = 1 To .Teams(sT).RBNos.Count - 1
                If .Players(sT).Players(.Teams(sT).RBNos(t)).sName = "Hoard" Then
                    sT = sT
                End If
                ' A MustBeInjured value may replace the InjNew_Inj flag when fRand(2, 0) returns
                ' 1. That option is withdrawn when NoInGameInj is 0 or when any of the player's 20
                ' slots is already negative.
                Dim mOKToMakeMustCarry As Boolean = False
                If fRand(2, 0) = 1 Then mOKToMakeMustCarry = True
                If .NoInGameInj = 0 Then
                    mOKToMakeMustCarry = False
                End If
                For i = 1 To 20
                    If .Players(sT).Players(.Teams(sT).RBNos(t)).Injured(i) < 0 Then
                        mOKToMakeMustCarry = False
                        Exit For
                    End If
                Next
                ' mIsTwo keeps RBNos(1) and RBNos(2) from both being newly injured: each is
                ' skipped when the other already carries InjNew_Inj. The Count check stops
                ' RBNos(2) being read when only one player is listed.
                Dim mIsTwo As Boolean = False
                If t = 2 And .Players(sT).Players(.Teams(sT).RBNos(1)).InjNew_Inj Then
                    mIsTwo = True
                End If
                If .Teams(sT).RBNos.Count - 1 > 1 Then
                    If t = 1 And .Players(sT).Players(.Teams(sT).RBNos(2)).InjNew_Inj Then
                        mIsTwo = True
                    End If
                End If
                If .Players(sT).Players(.Teams(sT).RBNos(t)).InjNew_Inj = False Then
                    ' mThisGa is the player's active games among the mGameDate considered, and
                    ' mTotInj is InjRat rescaled to those games by GetInjAdj.
                    Dim mThisGa As Integer = GetGA(.Teams(sT).RBNos(t), sT, mGameDate)
                    Dim mTotInj As Integer = GetInjAdj(.Teams(sT).RBNos(t), sT, mGameDate)
                    Dim mRem As Integer = GetInjGames(.Teams(sT).RBNos(t), sT, mThisGame)
                    If mMaxNo > 0 And mNoIDB > 0 And mIsTwo = False Then
                        If mTotInj > 0 And sInj = True Then
                            ' The remaining count is the scaled total minus InjThisSeason, and a
                            ' team with ManualInjuries gets none. Example: mTotInj 3 with 1
                            ' already taken leaves 2, so this player can roll.
                            Dim mLTotInj As Integer = mTotInj - .Players(sT).Players(.Teams(sT).RBNos(t)).InjThisSeason
                            If glTeamDB(.Players(sT).Players(.Teams(sT).RBNos(t)).Team).ManualInjuries Then
                                mLTotInj = 0
                            End If
                            If mLTotInj > 0 Then


                                ' The season length comes from GetNoGames, so Games of 0 falls
                                ' back to GamesPT floored at 14.
                                Dim mSLen As Integer = GetNoGames(.Teams(sT).RBNos(t), sT)
                                If .Players(sT).Players(.Teams(sT).RBNos(t)).sName = "Hoard" Then
                                    sT = sT
                                End If
                                ' The roll range is the season length times fInjFactor, rounded.
                                ' Example: 16 games times 0.4 gives Round(6.4) = 6, so fRand(6, 0)
                                ' is drawn.
                                Dim temp As Integer = fRand(Math.Round(mSLen * fInjFactor(mThisGa, mThisGame, mGameDate, .Players(sT).Players(.Teams(sT).RBNos(t)).InjRat, sT)), 0)
                                If glSeasonOpt.Playoff = False And glSeasonOpt.Tourney = False Then
                                    ' Outside playoffs and tourneys, a player is kept from being
                                    ' injured when all of these hold: his scaled total is under 5,
                                    ' the game falls in the first half of the considered games, he
                                    ' was active in all of them, and fRand(3, 0) exceeds 1.
                                    ' Pushing temp past the threshold is what prevents the injury.
                                    If mTotInj < 5 And mThisGame / mGameDate < 0.5 And fRand(3, 0) > 1 And mThisGa = mGameDate Then
                                        temp = mTotInj + 1
                                    End If
                                End If
                                ' Here the roll is compared with the full scaled total mTotInj,
                                ' while the length picked below is drawn from the remaining count
                                ' mLTotInj.
                                If temp <= mTotInj Then
                                    With .Players(sT).Players(.Teams(sT).RBNos(t))
                                        ' The length is a random pick up to mLTotInj. Outside
                                        ' playoffs and tourneys, a coin flip replaces it with the
                                        ' full mLTotInj.
                                        mRem = fRand(mLTotInj, 0)
                                        If glSeasonOpt.Playoff = False And glSeasonOpt.Tourney = False Then
                                            If fRand(2, 0) = 1 Then mRem = mLTotInj
                                        End If
                                        ' Clips the run so its last slot is mGameDate. Example:
                                        ' game 14 of 16 with a length of 5 becomes 16 - 13 = 3,
                                        ' covering slots 14, 15 and 16.
                                        If mThisGame - 1 + mRem > mGameDate Then
                                            mRem = mGameDate - (mThisGame - 1)
                                        End If
                                        If mRem > 0 Then
                                            ' Cuts the run at the first slot fOKToInjure rejects
                                            ' and keeps only the slots before it; the expression
                                            ' reduces to ii - mThisGame. A rejection at mThisGame
                                            ' itself leaves 0, and nothing is marked.
                                            For ii As Integer = mThisGame To mThisGame + mRem - 1
                                                If fOKToInjure(.UID, .Team, ii) = False Then
                                                    mRem = 1 + ii - mThisGame - 1
                                                    Exit For
                                                End If
                                            Next
                                            If mRem > 0 Then
                                                ' InjNew_Out records the final length. A player
                                                ' whose RB.Pos isn't 1 and who still holds the
                                                ' MustBeInjured option gets a fGetMustLength value
                                                ' instead of the InjNew_Inj flag. The slots below
                                                ' are marked in either case.
                                                .InjNew_Out = mRem
                                                If mOKToMakeMustCarry And .RB.Pos <> 1 Then
                                                    .MustBeInjured = fGetMustLength()
                                                Else
                                                    .InjNew_Inj = True
                                                End If

                                                ' Each covered slot becomes -1 here and is mirrored
                                                ' to the database records through SetInjTrack. The
                                                ' t3 < 21 test keeps writes inside the 20 slots.
                                                For t3 As Integer = mThisGame To mThisGame + mRem - 1
                                                    If t3 < 21 Then
                                                        .Injured(t3) = -1
                                                        SetInjTrack(.DefID, .OffID, .id, t3)
                                                    End If
                                                Next t3
                                                ' Uses up one place in the cap, so fewer players
                                                ' further down RBNos can be hurt.
                                                mMaxNo -= 1
                                                If .RB.Pos <> 1 Then
                                                    mNoIDB -= 1
                                                End If

                                            End If
                                        End If
                                    End With
                                End If
                            End If
                        End If
                    End If
                End If
            Next t
        End With
    End Sub

    ''' <summary>
    ''' Undoes every 999 mark SetInjTrack left in glDefDB and glPlayersDB, for all players on both
    ''' sides (indices 0 and 1) of the current game. Player index 0 is skipped, as in the other
    ''' loops.
    ''' </summary>
    Sub ClearGameInjuries()
        With glGame(glGlobal.RTSGame)
            For t1 As Integer = 0 To 1
                For t2 As Integer = 1 To .Players(t1).Players.Count - 1
                    ClearInjTrack(.Players(t1).Players(t2).DefID, .Players(t1).Players(t2).OffID)
                Next t2
            Next t1
        End With
    End Sub


    ''' <summary>
    ''' For each of slots 1 to 20, sets a value of exactly 999 back to 0 and leaves any other value
    ''' as it is, so only marks made by SetInjTrack are removed. An ID of 0 or less skips that
    ''' database.
    ''' </summary>
    Sub ClearInjTrack(ByVal DefID As Integer, ByVal OffID As Integer)
        For t3 As Integer = 1 To 20
            If DefID > 0 Then
                If glDefDB(DefID).Injured(t3) = 999 Then
                    glDefDB(DefID).Injured(t3) = 0
                End If
            End If
            If OffID > 0 Then
                If glPlayersDB(OffID).Injured(t3) = 999 Then
                    glPlayersDB(OffID).Injured(t3) = 0
                End If
            End If
        Next t3
    End Sub

    ''' <summary>
    ''' Writes 999 into slot GA of the glDefDB and glPlayersDB records, but only where that slot is
    ''' 0. An existing nonzero value is therefore never overwritten, and ClearInjTrack can later
    ''' reset just these marks. SetInjuriesDef reads the glDefDB mark to skip players already
    ''' counted for the game.
    ''' </summary>
    Sub SetInjTrack(ByVal DefID As Integer, ByVal OffID As Integer, ByVal ID As Integer, ByVal GA As Integer)
        If DefID > 0 Then
            If glDefDB(DefID).Injured(GA) = 0 Then
                glDefDB(DefID).Injured(GA) = 999
            End If
        End If
        If OffID > 0 Then
            If glPlayersDB(OffID).Injured(GA) = 0 Then
                glPlayersDB(OffID).Injured(GA) = 999

            End If
        End If
    End Sub


    ''' <summary>
    ''' Rolls injuries for side sT's RecNos players, keeping two separate caps: one for players
    ''' whose Rec.Pos is 6 (mMaxNoA) and one for all others (mMaxNo). The first pass counts only
    ''' players with a positive UID, no InjNew_Inj or InjNew_Pre flag, RB.Pos 0 and QB.IsQB False.
    ''' Rec.Pos 6 players go into mNoIDB and the rest into mAvailTot.
    ''' </summary>
    Sub SetInjuriesWR(ByVal sT As Integer, ByVal sInj As Boolean)
        With glGame(glGlobal.RTSGame)
            Dim mGameDate As Integer
            Dim mThisGame As Integer = fGetThisGameNumber(.Teams(sT).ID, glGA(glGlobal.RTSGame).id, mGameDate)
            Dim mRecNos As Integer = .Teams(sT).RecNos.Count - 1

            Dim mAvailTot, mNoIDB As Integer
            For t = 1 To mRecNos
                Dim mPlayerNo As Integer = .Teams(sT).RecNos(t)
                With .Players(sT).Players(mPlayerNo)
                    If .UID > 0 Then
                        If .InjNew_Inj = False And .InjNew_Pre = False Then
                            If .RB.Pos = 0 Then
                                If .QB.IsQB = False Then
                                    If .Rec.Pos = 6 Then
                                        mNoIDB += 1
                                    Else
                                        mAvailTot += 1
                                    End If
                                End If

                            End If

                        End If
                    End If
                End With
            Next t

            ' Without Y50, every counted non-6 player may be hurt and two Rec.Pos 6 players are
            ' kept back. With Y50, two non-6 players and one Pos 6 player are kept back. Example:
            ' 6 and 3 counted with Y50 allow 4 and 2; without Y50 they allow 6 and 1.
            Dim mMaxNo As Integer = mAvailTot
            Dim mMaxNoA As Integer = mNoIDB - 2
            If .Teams(sT).Y50 Then
                mMaxNo = mAvailTot - 2
                mMaxNoA = mNoIDB - 1
            End If
            For t As Integer = 1 To .Teams(sT).RecNos.Count - 1
                Dim mPlayerNo As Integer = .Teams(sT).RecNos(t)
                With .Players(sT).Players(mPlayerNo)
                    ' The MustBeInjured option starts from a fRand(2, 0) result below 2 and a
                    ' Rec.Pos other than 5. The checks below withdraw it for any negative slot,
                    ' for a NoInGameInj of 0, or for a nonzero Rec.Pos.
                    Dim mOKToMakeMustCarry As Boolean = False
                    If fRand(2, 0) < 2 Then
                        If .Rec.Pos <> 5 Then
                            mOKToMakeMustCarry = True
                        End If
                    End If


                    For ii As Integer = 1 To 20
                        If .Injured(ii) < 0 Then
                            mOKToMakeMustCarry = False
                            Exit For
                        End If
                    Next
                    If glGame(glGlobal.RTSGame).NoInGameInj = 0 Then
                        mOKToMakeMustCarry = False
                    End If
                    If .Rec.Pos <> 0 Then
                        mOKToMakeMustCarry = False
                    End If
                    Dim mInjNo As Integer = 0
                    ' As for RBNos, mThisGa is the player's active games and mTotInj is InjRat
                    ' rescaled by GetInjAdj to mGameDate games.
                    Dim mThisGa As Integer = GetGA(glGame(glGlobal.RTSGame).Teams(sT).RecNos(t), sT, mGameDate)
                    Dim mTotInj As Integer = GetInjAdj(glGame(glGlobal.RTSGame).Teams(sT).RecNos(t), sT, mGameDate)
                    ' A player rolls only when Rec.Pos, Rec.CPG and InjRat are all positive, sInj
                    ' is True, and his group (Rec.Pos 5 or 6) still has room in its cap.
                    If .Rec.Pos > 0 Then
                        If .Rec.CPG > 0 Then
                            If .InjRat > 0 And sInj = True Then
                                If (.Rec.Pos = 5 And mMaxNo > 0) Or (.Rec.Pos = 6 And mMaxNoA > 0) Then
                                    ' mLTotInj is the scaled total minus injuries already taken.
                                    ' The season length uses the same fallback as GetNoGames:
                                    ' Games, or GamesPT floored at 14 when Games is 0.
                                    Dim mLTotInj As Integer = mTotInj - .InjThisSeason
                                    Dim mSLen As Integer = .Games
                                    If mSLen = 0 Then
                                        mSLen = glSeasonOpt.GamesPT
                                        If mSLen < 14 Then
                                            mSLen = 14
                                        End If


                                    End If
                                    If glTeamDB(.Team).ManualInjuries Then
                                        mLTotInj = 0
                                    End If
                                    If .sName = "Palmer" Then
                                        mSLen = mSLen
                                    End If


                                    If mLTotInj > 0 Then
                                        ' The roll spans the season length times fInjFactor, and
                                        ' an injury fires when the roll is at most the remaining
                                        ' count. The forced value below lifts temp past that
                                        ' count, so the injury cannot fire.
                                        Dim temp As Integer = fRand((mSLen * fInjFactor(mThisGa, mThisGame, mGameDate, .InjRat, sT)), 0)
                                        If glSeasonOpt.Playoff = False And glSeasonOpt.Tourney = False Then
                                            If mTotInj < 5 And mThisGame / mGameDate < 0.5 And fRand(3, 0) > 1 And mThisGa = mGameDate Then
                                                temp = mLTotInj + 1
                                            End If
                                        End If


                                        If temp <= mLTotInj Then
                                            ' The length is a random pick up to the remaining
                                            ' count, and a coin flip replaces it with the full
                                            ' remaining count.
                                            mInjNo = fRand(mLTotInj, 0)
                                            If fRand(2, 0) = 1 Then
                                                mInjNo = mLTotInj
                                            End If
                                            ' A player with a GOut is never out past it. The
                                            ' length is capped at GOut minus the Week of the
                                            ' current schedule entry; for example, GOut 12 in week
                                            ' 9 caps it at 3.
                                            If .GOut > 0 Then
                                                If mInjNo > .GOut - glScheduleDB(glGA(glGlobal.RTSGame).id).Week Then
                                                    mInjNo = .GOut - glScheduleDB(glGA(glGlobal.RTSGame).id).Week
                                                End If
                                            End If

                                            ' Same schedule clip as for RBNos, ending the run at
                                            ' slot mGameDate.
                                            If mThisGame - 1 + mInjNo > mGameDate Then
                                                mInjNo = mGameDate - (mThisGame - 1)
                                            End If
                                            If mInjNo > 0 Then

                                                ' Cuts the run at the first slot fOKToInjure
                                                ' rejects; 1 + t3 - mThisGame - 1 is simply t3 -
                                                ' mThisGame.
                                                For t3 As Integer = mThisGame To mThisGame + mInjNo - 1
                                                    If fOKToInjure(.UID, .Team, t3) = False Then
                                                        mInjNo = 1 + t3 - mThisGame - 1
                                                        Exit For
                                                    End If
                                                Next t3
                                                If mInjNo > 0 Then
                                                    ' A MustBeInjured value replaces the InjNew_Inj flag
                                                    ' when the option survived the checks above. The -1
                                                    ' slots and the database marks are written either
                                                    ' way.
                                                    .InjNew_Out = mInjNo
                                                    If mOKToMakeMustCarry Then
                                                        .MustBeInjured = fGetMustLength()
                                                    Else
                                                        .InjNew_Inj = True
                                                    End If
                                                    For t2 As Integer = mThisGame To mThisGame + mInjNo - 1
                                                        If t2 < 21 Then
                                                            SetInjTrack(.DefID, .OffID, .id, t2)

                                                            .Injured(t2) = -1
                                                        End If
                                                    Next t2
                                                    ' Charges the injury to the cap of the player's
                                                    ' group. Because of the gate above, a Rec.Pos that
                                                    ' isn't 5 here can only be 6.
                                                    If .Rec.Pos = 5 Then
                                                        mMaxNo -= 1
                                                    Else
                                                        mMaxNoA -= 1
                                                    End If

                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                End With
            Next t
        End With
    End Sub

    ''' <summary>
    ''' Rolls injuries for one list chosen by iW: 1 uses KickNos, 2 PuntNos, 3 KRNos and 4 PRNos.
    ''' Any other iW uses the KickNos count but leaves the player index at 0. The first pass counts
    ''' listed players without InjNew_Inj. All but one of them may then be hurt, which keeps at
    ''' least one player in the list available.
    ''' </summary>
    Sub SetInjuriesST(ByVal iW As Integer, ByVal sT As Integer, ByVal sInj As Boolean)
        Dim mInjNo, mThisGa As Integer
        With glGame(glGlobal.RTSGame)
            Dim mGameDate As Integer
            Dim mThisGame As Integer = fGetThisGameNumber(.Teams(sT).ID, glGA(glGlobal.RTSGame).id, mGameDate)
            ' Clamped because mGameDate is the end slot for the length caps and Injured only has
            ' slots 1 to 20.
            If mGameDate > 20 Then mGameDate = 20
            Dim mPlayerNo As Integer
            Dim mMaxNo As Integer = .Teams(sT).KickNos.Count - 1
            Select Case iW
                Case 2
                    mMaxNo = .Teams(sT).PuntNos.Count - 1
                Case 3
                    mMaxNo = .Teams(sT).KRNos.Count - 1
                Case 4
                    mMaxNo = .Teams(sT).PRNos.Count - 1
            End Select

            Dim mAvailTot As Integer
            For t = 1 To mMaxNo
                mPlayerNo = 0
                Select Case iW
                    Case 1
                        mPlayerNo = .Teams(sT).KickNos(t)
                    Case 2
                        mPlayerNo = .Teams(sT).PuntNos(t)
                    Case 3
                        mPlayerNo = .Teams(sT).KRNos(t)
                    Case 4
                        mPlayerNo = .Teams(sT).PRNos(t)
                End Select
                With .Players(sT).Players(mPlayerNo)
                    If .InjNew_Inj = False Then
                        mAvailTot += 1
                    End If
                End With
            Next t


            Dim mMaxNo1 = mAvailTot - 1
            For t As Integer = 1 To mMaxNo
                mPlayerNo = 0
                Select Case iW
                    Case 1
                        mPlayerNo = .Teams(sT).KickNos(t)
                    Case 2
                        mPlayerNo = .Teams(sT).PuntNos(t)
                    Case 3
                        mPlayerNo = .Teams(sT).KRNos(t)
                    Case 4
                        mPlayerNo = .Teams(sT).PRNos(t)
                End Select
                With .Players(sT).Players(mPlayerNo)
                    If .InjNew_Inj = False Then
                        If .InjRat > 0 And sInj = True Then
                            mThisGa = GetGA(mPlayerNo, sT, mGameDate)
                            ' The expected total is computed here rather than by GetInjAdj. InjRat
                            ' first loses one for each considered game the player wasn't active
                            ' in, and is only then shrunk when fewer games are considered than
                            ' Games. Example: InjRat 6, mGameDate 16, 14 active, Games 16 gives 6
                            ' - 2 = 4. With 8 considered and 8 active it gives Round(48/16) = 3.
                            Dim mTotInj As Integer = .InjRat - (mGameDate - mThisGa)
                            If mTotInj > 0 Then
                                If mGameDate < .Games Then
                                    mTotInj = Math.Round((mTotInj * mGameDate) / .Games, 0)
                                    If mTotInj = 0 Then
                                        mTotInj = 1
                                    End If

                                End If
                            End If
                            ' mMaxNo1 starts at the available count minus one and drops with each
                            ' injury, so no roll happens once one healthy player is left.
                            If mMaxNo1 > 0 Then
                                Dim mLTotInj As Integer = mTotInj - .InjThisSeason
                                Dim mSLen As Integer = .Games
                                If mSLen = 0 Then
                                    mSLen = glSeasonOpt.GamesPT
                                    If mSLen < 14 Then
                                        mSLen = 14
                                    End If

                                End If

                                If mLTotInj > 0 Then
                                    ' The roll works as in the other routines: season length times
                                    ' fInjFactor, compared with the remaining count. Outside
                                    ' playoffs and tourneys, the same early-season rule can force
                                    ' no injury.
                                    Dim temp As Integer = fRand((mSLen * fInjFactor(mThisGa, mThisGame, mGameDate, .InjRat, sT)), 0)
                                    If glSeasonOpt.Playoff = False And glSeasonOpt.Tourney = False Then
                                        If mTotInj < 5 And mThisGame / mGameDate < 0.5 And fRand(3, 0) > 1 And mThisGa = mGameDate Then
                                            temp = mLTotInj + 1
                                        End If
                                    End If


                                    If temp <= mLTotInj Then
                                        mInjNo = fRand(mLTotInj, 0)

                                        If fRand(2, 0) = 1 Then
                                            mInjNo = mLTotInj
                                        End If
                                        ' The length is capped at the weeks left before GOut and
                                        ' then clipped so the run ends at slot mGameDate.
                                        If .GOut > 0 Then
                                            If mInjNo > .GOut - glScheduleDB(glGA(glGlobal.RTSGame).id).Week Then
                                                mInjNo = .GOut - glScheduleDB(glGA(glGlobal.RTSGame).id).Week
                                            End If
                                        End If
                                        If mThisGame - 1 + mInjNo > mGameDate Then
                                            mInjNo = mGameDate - (mThisGame - 1)
                                        End If
                                        If mInjNo > 0 Then

                                            ' Cuts the run at the first slot fOKToInjure rejects;
                                            ' a rejection at mThisGame leaves 0.
                                            For t3 As Integer = mThisGame To mThisGame + mInjNo - 1
                                                If fOKToInjure(.UID, .Team, t3) = False Then
                                                    mInjNo = 1 + t3 - mThisGame - 1
                                                    Exit For
                                                End If
                                            Next t3
                                            If mInjNo > 0 Then
                                                ' These players always get the InjNew_Inj flag; this
                                                ' routine has no MustBeInjured option.
                                                .InjNew_Inj = True
                                                .InjNew_Out = mInjNo
                                                For t2 As Integer = mThisGame To mThisGame + mInjNo - 1
                                                    If t2 < 21 Then
                                                        .Injured(t2) = -1
                                                        SetInjTrack(.DefID, .OffID, .id, t2)
                                                    End If
                                                Next t2
                                                mMaxNo1 -= 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End With
            Next t
        End With
    End Sub

    ''' <summary>
    ''' Rolls injuries for side sT's QBNos players. The expected count comes from each player's
    ''' share of the side's scaled QB.ATTS rather than from InjRat, so a player with most of the
    ''' attempts gets a small count. The routine returns at once when exactly one player is listed.
    ''' A player already on a run of positive slots is carried through even when new injuries are
    ''' suppressed.
    ''' </summary>
    Sub SetInjuriesQB(ByVal sT As Integer, ByVal sInj As Boolean)
        With glGame(glGlobal.RTSGame)
            If .Teams(sT).QBNos.Count - 1 = 1 Then Exit Sub
            Dim mGameDate As Integer
            Dim mThisGame As Integer = fGetThisGameNumber(.Teams(sT).ID, glGA(glGlobal.RTSGame).id, mGameDate)
            If mGameDate > 20 Then mGameDate = 20
            If mThisGame > 20 Then mThisGame = 20
            Dim mAvailTot, mNoAtts As Integer
            ' mAtts and mHours are indexed by list position, from 1 to 8.
            Dim mAtts(8) As Integer
            Dim mHours(8) As Integer
            Dim mTotAtts As Integer
            Dim mThirdInj As Integer
            Dim mStarterOut, mBackupActive, mSkipNew As Boolean

            ' mAvailTot here counts players already out, meaning InjNew_Inj is set or
            ' MustBeInjured is positive; mStarterOut records that the first listed player is one
            ' of them. mNoAtts counts players with attempts. Each player's QB.ATTS is scaled by
            ' GamesPT into mAtts, and any player after the first with more than 24 scaled attempts
            ' sets mBackupActive.
            For t = 1 To .Teams(sT).QBNos.Count - 1
                With .Players(sT).Players(.Teams(sT).QBNos(t))
                    If .InjNew_Inj = True Or .MustBeInjured > 0 Then
                        mAvailTot += 1
                        If t = 1 Then
                            mStarterOut = True
                        End If
                    End If
                    If .QB.ATTS > 0 Then
                        mNoAtts += 1
                    End If
                    mAtts(t) = .QB.ATTS
                    mAtts(t) = mAtts(t) * glSeasonOpt.GamesPT
                    If mAtts(t) > 24 And t > 1 Then
                        mBackupActive = True
                    End If
                    mTotAtts += mAtts(t)
                End With
            Next t
            ' mSkipNew suppresses new injuries in any of these cases: only one player with
            ' attempts would remain available, nobody has attempts, no backup passed the 24 mark,
            ' or the players after the first total under 30 scaled attempts.
            If mNoAtts - mAvailTot = 1 Then
                mSkipNew = True
            End If
            If mTotAtts = 0 Then
                mSkipNew = True
            End If
            If mBackupActive = False Then
                mSkipNew = True
            End If
            If mTotAtts - mAtts(1) < 30 Then
                mSkipNew = True
            End If
            ' mMaxNo drops to 1 when any of these holds: players beyond the second total under 30
            ' scaled attempts; the third player's scaled attempts don't exceed twice GamesPT; the
            ' first player is already out and fRand(5, 0) is below 4; or the third player's
            ' TeamAtts exceeds 90% of his scaled attempts.
            Dim mMaxNo As Integer = 2
            If mTotAtts - mAtts(1) - mAtts(2) < 30 Then
                mMaxNo = 1
            End If
            If mAtts(3) > 0 Then
                Dim mSeasonAtts As Integer = .Players(sT).Players(.Teams(sT).QBNos(3)).SeasonAtts
                If glSeasonOpt.GamesPT * 2 < mAtts(3) Then
                Else
                    mMaxNo = 1

                End If
            End If
            If mStarterOut And fRand(5, 0) < 4 Then
                mMaxNo = 1
            End If
            If mAtts(3) > 0 Then
                Dim mTeamAtts As Integer = .Players(sT).Players(.Teams(sT).QBNos(3)).TeamAtts
                If mTeamAtts > mAtts(3) * 0.9 Then
                    mMaxNo = 1
                End If

            End If
            If mMaxNo = 2 Then
                Dim mSLen As Integer = glSeasonOpt.GamesPT
                If mSLen < 12 Then mSLen = 12
                Dim mActGames As Integer = mSLen
                With .Players(sT).Players(.Teams(sT).QBNos(3))
                    If .GIn > 0 And .GOut = 0 Then
                        mActGames = mSLen - .GIn + 1
                    End If
                    If .GIn = 0 And .GOut > 0 Then
                        mActGames = .GOut
                    End If
                    If .GOut > 0 Then
                        mActGames = .GOut - .GIn
                    End If
                End With
                mThirdInj = 0
            End If

            For t As Integer = 1 To .Teams(sT).QBNos.Count - 1
                With .Players(sT).Players(.Teams(sT).QBNos(t))
                    ' Only players with no InjNew_Inj flag, no MustBeInjured value and positive
                    ' QB.ATTS are considered.
                    If .InjNew_Inj = False Then
                        If .MustBeInjured = 0 Then

                            If .QB.ATTS > 0 Then
                                Dim mNoinj As Integer = 0
                                Dim mThisGa As Integer = GetGA(glGame(glGlobal.RTSGame).Teams(sT).QBNos(t), sT, mGameDate)
                                Dim mTotInj As Integer = .InjRat
                                Dim mOnIR As Boolean
                                ' When this game's slot is positive, mNoinj counts the consecutive
                                ' positive slots from here, the same way GetInjGames does, and
                                ' mOnIR is set. That run is then applied even when mSkipNew is
                                ' set.
                                If .Injured(mThisGame) > 0 Then
                                    For t3 As Integer = mThisGame To 20
                                        If .Injured(t3) > 0 Then
                                            mNoinj += 1
                                            mOnIR = True
                                        Else
                                            Exit For
                                        End If

                                    Next t3
                                End If
                                If mNoinj = 0 And mSkipNew Then
                                Else
                                    ' The season length is Games, or GamesPT when Games is 0, with
                                    ' a floor of 12. mActGames narrows it to the GIn..GOut window:
                                    ' from GIn to the end of the season, up to GOut, or GOut minus
                                    ' GIn. Example: 16 games with GIn 5 and GOut 0 gives 12.
                                    Dim mSLen As Integer = glSeasonOpt.GamesPT
                                    If .Games > 0 Then
                                        mSLen = .Games
                                    End If
                                    If mSLen < 12 Then mSLen = 12
                                    Dim mActGames As Integer = mSLen
                                    If .GIn > 0 And .GOut = 0 Then
                                        mActGames = mSLen - .GIn + 1
                                    End If
                                    If .GIn = 0 And .GOut > 0 Then
                                        mActGames = .GOut
                                    End If
                                    If .GIn > 0 And .GOut > 0 Then
                                        mActGames = .GOut - .GIn
                                    End If
                                    ' The expected count is the active games not covered by the
                                    ' player's share of attempts. Example: 16 active games with
                                    ' 300 of 400 scaled attempts gives 16 - Round(12) = 4.
                                    mHours(t) = mActGames - Math.Round((mAtts(t) / mTotAtts) * mActGames, 0)
                                    If mHours(t) > 0 Or mNoinj > 0 Then
                                        If sInj = True Then
                                            ' The remaining count is that expectation minus
                                            ' InjThisSeason, and it is 0 for a team with
                                            ' ManualInjuries.
                                            Dim mLTotInj As Integer = mHours(t) - .InjThisSeason
                                            If t = 2 Then
                                                mLTotInj -= mThirdInj
                                            End If
                                            If glTeamDB(.Team).ManualInjuries Then
                                                mLTotInj = 0
                                            End If
                                            If mLTotInj > 0 Or mNoinj > 0 Then
                                                Dim temp As Integer
                                                ' The roll spans the active games when they are
                                                ' fewer than the season length, and otherwise three
                                                ' quarters of the season length.
                                                If mActGames < mSLen Then
                                                    temp = fRand(mActGames, 0)
                                                Else
                                                    temp = fRand(mSLen * 0.75, 0)
                                                End If
                                                If temp <= mLTotInj Or mNoinj > 0 Then
                                                    ' The second listed player's remaining count is
                                                    ' capped at 2, and his final length is cut to a
                                                    ' single game further down.
                                                    If t = 2 Then
                                                        If mLTotInj > 2 Then
                                                            mLTotInj = 2
                                                        End If
                                                    End If

                                                    ' A fresh length is picked only when no run of
                                                    ' positive slots was carried. It is zeroed when this
                                                    ' game's slot is already -1 or when the team's
                                                    ' StartingQB(0) is 1.
                                                    If mNoinj = 0 Then
                                                        mNoinj = fRand(mLTotInj, 0)
                                                        If fRand(2, 0) = 1 Then
                                                            mNoinj = mLTotInj
                                                        End If
                                                        If .Injured(mThisGame) = -1 Then
                                                            mNoinj = 0
                                                        End If
                                                        If glTeamDB(.Team).StartingQB(0) = 1 Then
                                                            mNoinj = 0
                                                        End If

                                                    End If


                                                    ' Two schedule clips follow. The first lets the run
                                                    ' end at slot mGameDate; the later one ends it at
                                                    ' mGameDate - 1. Example: game 14 of 16 with a
                                                    ' length of 5 becomes 3 and then 2. The GOut cap
                                                    ' sits between the two clips.
                                                    If mThisGame - 1 + mNoinj > mGameDate Then
                                                        mNoinj = mGameDate - (mThisGame - 1)
                                                    End If
                                                    If .GOut > 0 Then
                                                        If mNoinj > .GOut - glScheduleDB(glGA(glGlobal.RTSGame).id).Week Then
                                                            mNoinj = .GOut - glScheduleDB(glGA(glGlobal.RTSGame).id).Week
                                                        End If
                                                    End If
                                                    If t = 2 Then
                                                        If mNoinj > 0 Then
                                                            mNoinj = 1
                                                        End If
                                                    End If
                                                    If mThisGame + mNoinj > mGameDate Then
                                                        mNoinj = mGameDate - mThisGame
                                                    End If
                                                    If mNoinj > 0 Then


                                                        ' Cuts the run at the first slot fOKToInjure
                                                        ' rejects, and then applies the GOut cap once more
                                                        ' to the shortened length.
                                                        For ig As Integer = mThisGame To mThisGame + mNoinj - 1
                                                            If fOKToInjure(.UID, .Team, ig) = False Then
                                                                mNoinj = 1 + ig - mThisGame - 1
                                                                Exit For
                                                            End If
                                                        Next ig

                                                        If mNoinj > 0 Then
                                                            If .GOut > 0 Then
                                                                If glScheduleDB(glGA(glGlobal.RTSGame).id).Week + mNoinj > .GOut Then
                                                                    mNoinj = .GOut - glScheduleDB(glGA(glGlobal.RTSGame).id).Week
                                                                End If
                                                            End If
                                                            ' The flags are set in both branches. The slots are
                                                            ' marked -1 and tracked only when the MustBeInjured
                                                            ' branch isn't taken, and that branch also requires
                                                            ' mOnIR to be False.
                                                            .InjNew_Inj = True
                                                            .InjNew_Out = mNoinj
                                                            If fRand(2, 0) > 3 And mOnIR = False Then
                                                                .MustBeInjured = fGetMustLength()
                                                            Else
                                                                For t3 As Integer = mThisGame To mThisGame + mNoinj - 1
                                                                    If t3 < 21 Then
                                                                        .Injured(t3) = -1
                                                                        SetInjTrack(.DefID, .OffID, .id, t3)
                                                                    End If
                                                                Next t3
                                                            End If
                                                            ' mAvailTot counts the new absence, and the loop
                                                            ' ends once only one player with attempts would
                                                            ' remain available.
                                                            mAvailTot += 1
                                                            If mNoAtts - mAvailTot = 1 Then
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        End If


                    End If
                End With
            Next t
        End With
    End Sub


    ''' <summary>
    ''' Decides whether team iT's glDefDB players give group iW enough availability. Each matching
    ''' player adds the team's game count minus his InjRat, and the sum must reach mMaxNo times that
    ''' game count. Example: group 2 needs 2 × 16 = 32; matching players with InjRat 0, 4 and 10
    ''' give 16 + 12 + 6 = 34, so True. A team with no glDefDB players leaves mMaxNo at 0 and
    ''' returns True.
    ''' </summary>
    Function fCovered(ByVal iW As Integer, ByVal iT As Integer) As Boolean
        Dim mAvail, mNoDef, mNoGames, mMaxNo As Integer
        ' The game count is the number of schedule entries naming iT in t(0) or t(1), floored at
        ' 14. This loop indexes glScheduleDB directly rather than through glScheduleNos.
        For t = 1 To glScheduleDB.Count - 1
            With glScheduleDB(t)
                If .t(0) = iT Then
                    mNoGames += 1
                End If
                If .t(1) = iT Then
                    mNoGames += 1
                End If
            End With
        Next
        If mNoGames < 14 Then mNoGames = 14



        For t As Integer = 1 To glDefDB.Count - 1
            With glDefDB(t)
                If .Team = iT Then
                    ' The groups are: 1 takes OffPos 8; 2 takes OffPos 9 to 11; 3 takes OffPos 12
                    ' to 14; groups 1 to 3 also take OffPos 7. Group 4 takes any positive OffPos.
                    ' Groups 5, 6 and 7 take DefPos 15 to 17, 18 to 20 and 21 to 27. The required
                    ' multiples are 1, 2, 2, 7 and 5.
                    Select Case iW
                        Case 1
                            If .Def.OffPos = 8 Then
                                mAvail += mNoGames - .InjRat
                            End If
                            If .Def.OffPos = 7 Then
                                mAvail += mNoGames - .InjRat
                            End If
                            mMaxNo = 1
                        Case 2
                            If .Def.OffPos > 8 And .Def.OffPos < 12 Then
                                mAvail += mNoGames - .InjRat
                            End If
                            If .Def.OffPos = 7 Then
                                mAvail += mNoGames - .InjRat
                            End If
                            mMaxNo = 2
                        Case 3
                            If .Def.OffPos > 11 And .Def.OffPos < 15 Then
                                mAvail += mNoGames - .InjRat
                            End If
                            If .Def.OffPos = 7 Then
                                mAvail += mNoGames - .InjRat
                            End If
                            mMaxNo = 2
                        Case 4
                            If .Def.OffPos > 0 Then
                                mAvail += mNoGames - .InjRat
                            End If
                            mMaxNo = 7
                        Case 5
                            If .Def.DefPos > 14 And .Def.DefPos < 18 Then
                                mAvail += mNoGames - .InjRat
                            End If
                            mMaxNo = 5
                        Case 6
                            If .Def.DefPos > 17 And .Def.DefPos < 21 Then
                                mAvail += mNoGames - .InjRat
                            End If
                            mMaxNo = 5
                        Case 7
                            If .Def.DefPos > 20 And .Def.DefPos < 28 Then
                                mAvail += mNoGames - .InjRat
                            End If
                            mMaxNo = 5
                    End Select
                End If
            End With
        Next
        fCovered = mAvail >= (mMaxNo * mNoGames)

    End Function

    ''' <summary>
    ''' Rolls injuries for side sT's DefNos players belonging to group iW, using the ranges listed
    ''' for fCovered, except that group 4 here means OffPos 7. The first pass counts players without
    ''' InjNew_Inj, without a 999 glDefDB mark for this game and without -1 here. For groups 1 to 4,
    ''' mMaxNoAvail counts any positive OffPos and mMaxNoUnAvail the group's range; for groups 5 to
    ''' 7, mMaxNoAvail counts the group's range. The two quotas mNoLb and mNoCB come from these
    ''' counts.
    ''' </summary>
    Sub SetInjuriesDef(ByVal iW As Integer, ByVal sT As Integer, ByVal sInj As Boolean)
        Dim mThisGame, mGameDate, mLTotInj, mSLen, mMaxNoAvail, mMaxNoUnAvail, mNoLb, mNoCB As Integer
        With glGame(glGlobal.RTSGame)
            Dim mPlayerNo As Integer
            mThisGame = fGetThisGameNumber(.Teams(sT).ID, glGA(glGlobal.RTSGame).id, mGameDate)
            For t = 1 To .Teams(sT).DefNos.Count - 1
                mPlayerNo = .Teams(sT).DefNos(t)
                With .Players(sT).Players(mPlayerNo)
                    If .Team <> glScheduleDB(glGA(glGlobal.RTSGame).id).t(sT) Then
                        .Team = .Team
                    End If
                    If .InjNew_Inj = False Then
                        If glDefDB(.DefID).Injured(mThisGame) <> 999 Then
                            If .Injured(mThisGame) <> -1 Then
                                Select Case iW
                                    Case 1
                                        If .Def.OffPos = 8 Then
                                            mMaxNoUnAvail += 1
                                        End If
                                        If .Def.OffPos > 0 Then mMaxNoAvail += 1
                                    Case 2
                                        If .Def.OffPos > 8 And .Def.OffPos < 12 Then
                                            mMaxNoUnAvail += 1
                                        End If
                                        If .Def.OffPos > 0 Then mMaxNoAvail += 1
                                    Case 3
                                        If .Def.OffPos > 11 And .Def.OffPos < 15 Then
                                            mMaxNoUnAvail += 1
                                        End If
                                        If .Def.OffPos > 0 Then mMaxNoAvail += 1
                                    Case 4
                                        If .Def.OffPos = 7 Then
                                            mMaxNoUnAvail += 1
                                        End If
                                        If .Def.OffPos > 0 Then mMaxNoAvail += 1
                                    Case 5
                                        If .Def.DefPos > 14 And .Def.DefPos < 18 Then
                                            mMaxNoAvail += 1
                                        End If
                                    Case 6
                                        If .Def.DefPos > 17 And .Def.DefPos < 21 Then
                                            mMaxNoAvail += 1
                                        End If
                                    Case 7
                                        If .Def.DefPos > 20 And .Def.DefPos < 28 Then
                                            mMaxNoAvail += 1
                                        End If
                                End Select
                            End If
                        End If
                    End If
                End With
            Next t

            ' Groups 1 to 4 keep 8 of the positive-OffPos players back in mNoLb. mNoCB keeps back
            ' 1 of the group for group 1 and 2 for groups 2 and 3, and for group 4 it equals
            ' mNoLb. Groups 5 to 7 keep 5 back in both quotas. Example: group 2 with 12
            ' positive-OffPos players, 3 of them in range, gives quotas of 4 and 1.
            Select Case iW
                Case 1
                    mNoLb = mMaxNoAvail - 8
                    mNoCB = mMaxNoUnAvail - 1
                Case 2, 3
                    mNoLb = mMaxNoAvail - 8
                    mNoCB = mMaxNoUnAvail - 2
                Case 4
                    mNoLb = mMaxNoAvail - 8
                    mNoCB = mMaxNoAvail - 8
                Case 5 To 7
                    mNoLb = mMaxNoAvail - 5
                    mNoCB = mMaxNoAvail - 5
            End Select
            ' For a team with Draft set, when fCovered reports the group short, the quotas are
            ' replaced by 7 or by the full counts.
            If glTeamDB(.Teams(sT).ID).Draft Then
                If glTeamDB(.Teams(sT).ID).Name = "Los Angeles" And iW = 2 Then iW = 2
                If fCovered(iW, glGame(glGlobal.RTSGame).Teams(sT).ID) = False Then
                    Select Case iW
                        Case 1
                            mNoLb = 7
                            mNoCB = mMaxNoUnAvail
                        Case 2, 3
                            mNoLb = 7
                            mNoCB = mMaxNoUnAvail
                        Case 4
                            mNoLb = 7
                            mNoCB = 7
                        Case 5 To 7
                            mNoLb = mMaxNoAvail
                            mNoCB = mMaxNoAvail
                    End Select
                End If
            End If
            If glGame(glGlobal.RTSGame).Teams(sT).ID = 7 And iW = 1 Then
                mNoLb = mNoLb
                mNoCB = mNoCB
            End If

            ' With both quotas at 0 or below, no player can roll, so the second pass is skipped.
            If mNoCB <= 0 And mNoLb <= 0 Then Exit Sub
            For t As Integer = 1 To .Teams(sT).DefNos.Count - 1
                Dim mTestAge As Boolean = False
                Dim mPlayerNo2 As Integer = .Teams(sT).DefNos(t)
                With .Players(sT).Players(mPlayerNo2)
                    Select Case iW
                        Case 1
                            If .Def.OffPos = 8 Then
                                mTestAge = True
                            End If
                        Case 2
                            If .Def.OffPos > 8 And .Def.OffPos < 12 Then
                                mTestAge = True
                            End If
                        Case 3
                            If .Def.OffPos > 11 And .Def.OffPos < 15 Then
                                mTestAge = True
                            End If
                        Case 4
                            If .Def.OffPos = 7 Then
                                mTestAge = True
                            End If
                        Case 5
                            If .Def.DefPos > 14 And .Def.DefPos < 18 Then
                                mTestAge = True
                            End If
                        Case 6
                            If .Def.DefPos > 17 And .Def.DefPos < 21 Then
                                mTestAge = True
                            End If
                        Case 7
                            If .Def.DefPos > 20 And .Def.DefPos < 28 Then
                                mTestAge = True
                            End If
                    End Select
                    If mTestAge Then
                        If .InjNew_Inj = False Then
                            If .InjRat > 0 Then
                                ' The MustBeInjured option starts from a fRand(2, 0) result below
                                ' 2. It is withdrawn for any negative slot or when NoInGameInj is
                                ' 0.
                                Dim mOKToMakeMustCarry As Boolean = False
                                If fRand(2, 0) < 2 Then mOKToMakeMustCarry = True
                                For t5 As Integer = 1 To 20
                                    If .Injured(t5) < 0 Then
                                        mOKToMakeMustCarry = False
                                        Exit For
                                    End If
                                Next
                                If glGame(glGlobal.RTSGame).NoInGameInj = 0 Then
                                    mOKToMakeMustCarry = False
                                End If

                                Dim mInjNo As Integer = 0
                                ' mThisGa and mTotInj come from GetGA and GetInjAdj over mGameDate
                                ' games, and players roll while either quota is still positive.
                                Dim mThisGa As Integer = GetGA(mPlayerNo2, sT, mGameDate)
                                Dim mTotInj As Integer = GetInjAdj(mPlayerNo2, sT, mGameDate)
                                If mNoLb > 0 Or mNoCB > 0 Then
                                    ' The remaining count is the scaled total minus InjThisSeason.
                                    ' The season length is Games, or GamesPT floored at 14 when
                                    ' Games is 0.
                                    mLTotInj = mTotInj - .InjThisSeason
                                    mSLen = .Games
                                    If mSLen = 0 Then
                                        mSLen = glSeasonOpt.GamesPT
                                        If mSLen < 14 Then
                                            mSLen = 14
                                        End If

                                    End If
                                    If mLTotInj > 0 Then
                                        ' The roll spans the season length times fInjFactor. Here
                                        ' the early-season rule that forces no injury uses
                                        ' fRand(3, 1), where the other routines use fRand(3, 0).
                                        Dim temp As Integer = fRand((mSLen * fInjFactor(mThisGa, mThisGame, mGameDate, .InjRat, sT)), 0)
                                        If glSeasonOpt.Playoff = False And glSeasonOpt.Tourney = False Then
                                            If mTotInj < 5 And mThisGame / mGameDate < 0.5 And fRand(3, 1) > 1 And mThisGa = mGameDate Then
                                                temp = mLTotInj + 1
                                            End If
                                        End If

                                        If temp <= mLTotInj Then
                                            ' The length is a random pick up to the remaining
                                            ' count, a coin flip can replace it with the full
                                            ' count, and it is then capped at the weeks left
                                            ' before GOut.
                                            mInjNo = fRand(mLTotInj, 0)

                                            If fRand(2, 0) = 1 Then
                                                mInjNo = mLTotInj
                                            End If
                                            If .GOut > 0 Then
                                                If mInjNo > .GOut - glScheduleDB(glGA(glGlobal.RTSGame).id).Week Then
                                                    mInjNo = .GOut - glScheduleDB(glGA(glGlobal.RTSGame).id).Week
                                                End If
                                            End If
                                            ' Groups 1 to 4 require KeyOff on the glDefDB record
                                            ' and groups 5 to 7 require KeyDef. Without it, the
                                            ' player gets NoDef and a length of 0, so no slots are
                                            ' marked.
                                            Select Case iW
                                                Case 1 To 4
                                                    If glDefDB(.DefID).Def.KeyOff = False Then
                                                        .NoDef = True
                                                        mInjNo = 0
                                                    End If
                                                Case Else
                                                    If glDefDB(.DefID).Def.KeyDef = False Then
                                                        .NoDef = True
                                                        mInjNo = 0
                                                    End If
                                            End Select
                                            ' The schedule clip ends the run at slot mGameDate,
                                            ' and fOKToInjure then cuts it at the first rejected
                                            ' slot.
                                            If mThisGame - 1 + mInjNo > mGameDate Then
                                                mInjNo = mGameDate - (mThisGame - 1)
                                            End If

                                            If mInjNo > 0 Then

                                                For t3 As Integer = mThisGame To mThisGame + mInjNo - 1
                                                    If fOKToInjure(.UID, .Team, t3) = False Then
                                                        mInjNo = 1 + t3 - mThisGame - 1
                                                        Exit For
                                                    End If
                                                Next t3
                                                If mInjNo > 0 Then
                                                    ' InjNew_Out takes the length. A MustBeInjured value
                                                    ' replaces the InjNew_Inj flag when the option
                                                    ' survived, and the slots are marked either way.
                                                    .InjNew_Out = mInjNo
                                                    If iW = 1 Then
                                                        iW = 1
                                                    End If
                                                    If mOKToMakeMustCarry Then
                                                        .MustBeInjured = fGetMustLength()
                                                    Else
                                                        .InjNew_Inj = True
                                                        If iW = 1 Then
                                                            iW = 1
                                                        End If
                                                    End If

                                                    For t2 As Integer = mThisGame To mThisGame + mInjNo - 1
                                                        If t2 < 21 Then
                                                            .Injured(t2) = -1
                                                            SetInjTrack(.DefID, .OffID, .id, t2)

                                                        End If
                                                    Next t2
                                                End If
                                                ' Both quotas drop whenever the roll fired, even if
                                                ' the clipped length came out 0, so such a player
                                                ' still uses up a place.
                                                mNoLb -= 1
                                                mNoCB -= 1
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                End With
            Next t

        End With
    End Sub

End Module
