''' <summary>
''' Assigns each team's defensive key slots, derives the team ratings from them, then caps extreme
''' values across the league. GetKeyDefDraft first clears every slot through ClearDefensiveKey. It
''' then fills the lineman, linebacker and back slots for each team in range and, when sNew is set,
''' runs SetTeamRatings per team and AllStarLeague once. Finally it flags each defender as an
''' offensive or defensive key. It works either on the draft tables or on one side's roster in the
''' current game. AllStarLeague pulls team ratings back toward fixed limits and records each shift
''' in an AllS_ field.
''' </summary>
Module Draft_TeamRatings
    Public Sub KeyDraftNew()
    End Sub
    ''' <summary>
    ''' By default the team range is 1 to Count-1. It is team 1 only when sInGame is set, and
    ''' glGlobal.Team only when sSingle is set; sSingle wins over sInGame because it is checked
    ''' second. sT is passed on to the slot setters and picks the game roster used for the flags.
    ''' </summary>
    Public Sub GetKeyDefDraft(ByVal sNew As Boolean, _
                              Optional ByVal sInGame As Boolean = False, Optional ByVal sT As Integer = 0,
                              Optional ByVal sSingle As Boolean = False)
        ClearDefensiveKey(sInGame, sT, sSingle)
        Dim ftaSearch As Int32
        Dim sStart As Int32 = glTeamDB.Count - 1
        Dim sTeam As Int32 = 1
        If sInGame Then sStart = 1
        If sSingle Then
            sTeam = glGlobal.Team
            sStart = glGlobal.Team
        End If
        ' Each team gets 14 slot fills in this order: two OL, three DL, four LB and five DB.
        For ftaTeam As Int32 = sTeam To sStart
            SetDraftKeyOL(ftaTeam, sNew, 1, sInGame, sT)
            SetDraftKeyOL(ftaTeam, sNew, 2, sInGame, sT)
            SetDraftKeyDL(ftaTeam, sNew, 1, sInGame, sT)
            SetDraftKeyDL(ftaTeam, sNew, 2, sInGame, sT)
            SetDraftKeyDL(ftaTeam, sNew, 3, sInGame, sT)
            SetDraftKeyLB(ftaTeam, sNew, 1, sInGame, sT)
            SetDraftKeyLB(ftaTeam, sNew, 2, sInGame, sT)
            SetDraftKeyLB(ftaTeam, sNew, 3, sInGame, sT)
            SetDraftKeyLB(ftaTeam, sNew, 4, sInGame, sT)
            SetDraftKeyDB(ftaTeam, sNew, 1, sInGame, sT)
            SetDraftKeyDB(ftaTeam, sNew, 2, sInGame, sT)
            SetDraftKeyDB(ftaTeam, sNew, 3, sInGame, sT)
            SetDraftKeyDB(ftaTeam, sNew, 4, sInGame, sT)
            SetDraftKeyDB(ftaTeam, sNew, 5, sInGame, sT)
            ' This must follow the slot fills, because SetTeamRatings sums ratings by KeyPos.
            If sNew = True Then SetTeamRatings(ftaTeam)
        Next ftaTeam
        ' Runs only after every team in range has ratings, and never in single-team mode.
        If sNew = True And Not (glDraft.SingleTeam) Then AllStarLeague()
        ' Flags are only set here, never cleared, so ClearDefensiveKey must run first. KeyPos 1
        ' and 2 mark offensive keys and 3 through 7 defensive keys. A flag is set when its slots
        ' sum above zero.
        If sInGame Then
            For ftaSearch = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players(ftaSearch).Def
                    If (.KeyPos(1) + .KeyPos(2) > 0) Then .KeyOff = True
                    If (.KeyPos(3) + .KeyPos(4) + .KeyPos(5) + .KeyPos(6) + .KeyPos(7) > 0) Then .KeyDef = True
                End With
            Next ftaSearch
        Else
            For ftaSearch = 1 To glDefDB.Count - 1
                If Not (sSingle) Or glDefDB.Item(ftaSearch).Team = glGlobal.Team Then
                    With glDefDB.Item(ftaSearch).Def
                        If (.KeyPos(1) + .KeyPos(2) > 0) Then .KeyOff = True
                        If (.KeyPos(3) + .KeyPos(4) + .KeyPos(5) + .KeyPos(6) + .KeyPos(7) > 0) Then .KeyDef = True
                    End With
                End If
            Next ftaSearch
        End If
    End Sub
    ''' <summary>
    ''' Zeroes KeyPos 0 through 7 and both flags. With sInGame it works on side sT's game roster;
    ''' otherwise on glDefDB rows, limited to glGlobal.Team's rows when sSingle is set.
    ''' </summary>
    Public Sub ClearDefensiveKey(Optional ByVal sInGame As Boolean = False, Optional ByVal sT As Integer = 0,
                              Optional ByVal sSingle As Boolean = False)
        Dim ftaSearch As Int32
        Dim ftaCount As Int32
        If sInGame Then
            For ftaSearch = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players(ftaSearch).Def
                    For ftaCount = 0 To 7
                        .KeyPos(ftaCount) = 0
                    Next ftaCount
                    .KeyDef = False
                    .KeyOff = False
                End With
            Next ftaSearch
        Else
            For ftaSearch = 1 To glDefDB.Count - 1
                If Not (sSingle) Or glDefDB.Item(ftaSearch).Team = glGlobal.Team Then
                    For ftaCount = 0 To 7
                        glDefDB.Item(ftaSearch).Def.KeyPos(ftaCount) = 0
                    Next ftaCount
                    glDefDB.Item(ftaSearch).Def.KeyDef = False
                    glDefDB.Item(ftaSearch).Def.KeyOff = False
                End If
            Next ftaSearch
        End If
    End Sub
    Public Sub AllStarLeague()
        ' The averages divide by glTeamDB.Count - 1, so at least one team is assumed. Each block
        ' compares a league figure with a limit and, when the figure is beyond it, shifts team
        ' values and stores the shift scaled back to rating units.
        Dim ftatInt As Single = 0
        Dim ftatAdj As Single
        For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
            ftatInt += glTeamDB.Item(ftaTeam).Intercept
        Next ftaTeam
        ' Example: an average Intercept of 2.4 gives an adjustment of 0.4. Each team's Intercept
        ' drops by 0.4 and AllS_DefInt becomes about -4; the factor 10 undoes SetTeamRatings'
        ' divide-by-10.
        ftatInt = Math.Round(ftatInt / (glTeamDB.Count - 1), 1)
        If (ftatInt > 2) Then
            ftatAdj = ftatInt - 2
            For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
                glTeamDB.Item(ftaTeam).Intercept -= ftatAdj
                glTeamDB.Item(ftaTeam).AllS_DefInt = -ftatAdj * 10
            Next ftaTeam
        End If

        ftatInt = 0
        Dim ftatAdjN As Int64
        Dim ftatTot As Int64
        For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
            ftatTot += glTeamDB.Item(ftaTeam).Sack
            If (glTeamDB.Item(ftaTeam).Sack > 60) Then
                If glTeamDB.Item(ftaTeam).Sack - 60 > ftatInt Then
                    ftatInt = glTeamDB.Item(ftaTeam).Sack - 60
                End If
            End If
        Next ftaTeam
        ' The trigger is the largest excess over 60, but every team's Sack is lowered by the
        ' rounded league average. Example: Sack 70 and 50 total 120, average 60; 70 exceeds 60, so
        ' the teams end at 10 and -10 with AllS_DefSack -60.
        ftatAdjN = CLng(ftatTot / CLng(glTeamDB.Count - 1))
        If (ftatInt > 0) Then
            For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
                glTeamDB.Item(ftaTeam).Sack -= ftatAdjN
                glTeamDB.Item(ftaTeam).AllS_DefSack = -ftatAdjN
            Next ftaTeam
        End If
        ftatInt = 0
        For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
            ' Only players with QB.BaseATT above 2 on a numbered team count. The code keeps the
            ' league maximum of BaseHUR plus the team's OffPR. OffPR itself is untouched; above 95
            ' every team gets AllS_OffPR of minus the excess, so a peak of 100 gives -5.
            For ftaGet As Int32 = 1 To glPlayersDB.Count - 1
                With glPlayersDB.Item(ftaGet)
                    If .QB.BaseATT > 2 Then
                        If .Team = ftaTeam Then
                            If (.QB.BaseHUR + glTeamDB.item(ftaTeam).OffPR) > ftatInt Then
                                ftatInt = (.QB.BaseHUR + glTeamDB.item(ftaTeam).OffPR)
                            End If
                        End If
                    End If
                End With
            Next ftaGet
        Next ftaTeam

        If ftatInt > 95 Then
            For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
                glTeamDB.Item(ftaTeam).AllS_OffPR = -(ftatInt - 95)
            Next ftaTeam
        End If


        ftatInt = 0
        For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
            ftatInt += glTeamDB.Item(ftaTeam).RunDef
        Next ftaTeam
        ftatInt = Math.Round(ftatInt / (glTeamDB.Count - 1), 1)
        ' Example: an average RunDef of -6.2 adds 1.2 to each team and sets AllS_DefRun to about
        ' -6; the factor 5 undoes SetTeamRatings' divide-by-5.
        If (ftatInt < -5) Then
            ftatAdj = (-ftatInt) - 5
            For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
                glTeamDB.Item(ftaTeam).RunDef += ftatAdj
                glTeamDB.Item(ftaTeam).AllS_DefRun = -ftatAdj * 5
            Next ftaTeam
        End If

        ftatInt = 0
        For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
            ftatInt += glTeamDB.Item(ftaTeam).PC
        Next ftaTeam
        ftatInt = Math.Round(ftatInt / (glTeamDB.Count - 1), 1)
        ' The same pattern for PC, with limit -12 and factor 3: an average of -13 adds 1 and sets
        ' AllS_DefPC to -3.
        If (ftatInt < -12) Then
            ftatAdj = (-ftatInt) - 12
            For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
                glTeamDB.Item(ftaTeam).PC += ftatAdj
                glTeamDB.Item(ftaTeam).AllS_DefPC = -ftatAdj * 3
            Next ftaTeam
        End If

        ftatInt = 0
        For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
            ' Unlike the averaged blocks, this one uses the worst team. The largest amount by
            ' which any LPD lies below -5 is added to every team's LPD, so a worst LPD of -7 adds
            ' 2 and sets AllS_DefLPC to -6.
            If (-glTeamDB.Item(ftaTeam).LPD > 5) Then
                If (-glTeamDB.Item(ftaTeam).LPD - 5 > ftatInt) Then ftatInt = -glTeamDB.Item(ftaTeam).LPD - 5
            End If
        Next ftaTeam
        If (ftatInt > 0) Then
            For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
                glTeamDB.Item(ftaTeam).LPD += ftatInt
                glTeamDB.Item(ftaTeam).AllS_DefLPC = -(CInt(ftatInt * 3))
            Next ftaTeam
        End If
    End Sub
    ''' <summary>
    ''' Sums this team's defender ratings only for slots whose KeyPos equals 1: slot 1 RunOff, 2
    ''' PROff, 3 RunDef, 4 PCDef, 5 SackDef, 6 LPCDef and 7 IntDef. The slots must already be
    ''' assigned.
    ''' </summary>
    Public Sub SetTeamRatings(ByVal sT As Int32)
        glTeamDB.Item(sT).OffRun = 0
        glTeamDB.Item(sT).OffPR = 0
        glTeamDB.Item(sT).DefRun = 0
        glTeamDB.Item(sT).DefPC = 0
        glTeamDB.Item(sT).DefSack = 0
        glTeamDB.Item(sT).DefLPC = 0
        glTeamDB.Item(sT).DefInt = 0
        For ftaRec As Int32 = 1 To glDefDB.Count - 1
            With glDefDB.Item(ftaRec)
                If .Team = sT Then
                    If .Def.KeyPos(1) = 1 Then glTeamDB.Item(sT).OffRun += .Def.RunOff
                    If .Def.KeyPos(2) = 1 Then glTeamDB.Item(sT).OffPR += .Def.PROff
                    If .Def.KeyPos(3) = 1 Then glTeamDB.Item(sT).DefRun += .Def.RunDef
                    If .Def.KeyPos(4) = 1 Then glTeamDB.Item(sT).DefPC += .Def.PCDef
                    If .Def.KeyPos(5) = 1 Then glTeamDB.Item(sT).DefSack += .Def.SackDef
                    If .Def.KeyPos(6) = 1 Then glTeamDB.Item(sT).DefLPC += .Def.LPCDef
                    If .Def.KeyPos(7) = 1 Then glTeamDB.Item(sT).DefInt += .Def.IntDef
                End If
            End With
        Next ftaRec
        ' Stronger raw ratings lower RunDef, PC and LPD and raise Sack and Intercept. DefRun 70
        ' gives RunDef -2, DefPC 45 gives PC 5, DefSack 35 gives Sack 5 and DefInt 45 gives
        ' Intercept 0.5. Math.Round rounds halves to even.
        glTeamDB.Item(sT).RunDef = Math.Round((60 - glTeamDB.Item(sT).DefRun) / 5, 1)
        glTeamDB.Item(sT).PC = Math.Round((60 - glTeamDB.Item(sT).DefPC) / 3, 1)
        glTeamDB.Item(sT).LPD = Math.Round((30 - glTeamDB.Item(sT).DefLPC) / 3, 1)
        glTeamDB.Item(sT).MLPD = fGetMLPD(glTeamDB.Item(sT).LPD)
        glTeamDB.Item(sT).Yds = fGetYDS(glTeamDB.Item(sT).LPD)
        glTeamDB.Item(sT).Sack = Math.Round(glTeamDB.Item(sT).DefSack - 30, 1)
        glTeamDB.Item(sT).Intercept = Math.Round((glTeamDB.Item(sT).DefInt - 40) / 10, 1)
        glTeamDB.Item(sT).CGF = 0
        glTeamDB.Item(sT).DefFumb = 0
        glTeamDB.Item(sT).DefFumbL = 0
        ' Single-team mode fixes OffFumb at 40 instead of using the season option.
        If glDraft.SingleTeam Then
            glTeamDB.Item(sT).OffFumb = 40
        Else
            glTeamDB.Item(sT).OffFumb = glSeasonOpt.Fumb_Base
        End If
        glTeamDB.Item(sT).OffFumbL = 50
        glTeamDB.Item(sT).Pen = 0
        glTeamDB.Item(sT).DefRCAdj = 0
        glTeamDB.Item(sT).RCAdj = 0
        glTeamDB.Item(sT).YPP = 0
    End Sub


End Module
