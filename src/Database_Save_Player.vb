''' <summary>
''' Saves an edited player who may exist as an offensive record in glPlayersDB, a defensive record
''' in glDefDB, or both, identified by list index. fSavePlayer first fills in missing draft year and
''' games. It then checks the records' names against the name held in glGlobal.PCNameC/PCNameS,
''' warns through RooMessage about same-season clashes, and drops any record left without a
''' position. Next it links or creates the shared glUIDDB entry, stores base ratings through SaveQB,
''' SaveRB and SaveDef, and merges RealStatsT from every record with that UID into RealStatsS.
''' SetOffPos and SetDefPos fill zero ratings from current-team lows or per-event averages.
''' </summary>
Module Database_Save_Player
    Public Function fSavePlayer(ByVal OldOffID As Integer, ByVal OffID As Integer, ByVal OldDefID As Integer, ByVal DefID As Integer) As Boolean
        Dim iSearchYear As Integer = 0
        Dim sOldCName As String = ""
        Dim sOldSName As String = ""
        ' A brand-new player (both old IDs 0) with no position in either record is discarded. The
        ' last entry of each list is taken to be the new one and removed, and True is returned
        ' without touching UIDs or stats.
        If OldOffID = 0 And OldDefID = 0 And fDoWeHaveAPlayer(OffID, DefID) = False Then
            glPlayersDB.RemoveAt(glPlayersDB.Count - 1)
            glDefDB.RemoveAt(glDefDB.Count - 1)
            Return True
        End If
        Dim fNameChange As Boolean = False

        If OffID > 0 Then
            If DefID > 0 Then
                ' A defensive record with no offensive or defensive position cannot carry a cross
                ' link, so the offensive record's CrossDef is cleared.
                If fDoWeHaveAPlayerDef(DefID) = False Then
                    glPlayersDB(OffID).CrossDef = 0
                End If
            End If
            ' A record name that differs from the name in glGlobal.PCNameC/PCNameS marks a name
            ' change. sOldCName/sOldSName receive the record's current name; when both records
            ' exist, the defensive one runs later and overwrites these values.
            If glPlayersDB(OffID).cName <> glGlobal.PCNameC Or glPlayersDB(OffID).sName <> glGlobal.PCNameS Then
                'We changed the name
                fNameChange = True
                sOldCName = glPlayersDB(OffID).cName
                sOldSName = glPlayersDB(OffID).sName
            End If
            ' Default the draft year to the current team's year. Games defaults to
            ' wins+losses+ties. If that total is still 0, Games is taken from StatsO(37..39), and
            ' the team's win/loss/tie are overwritten from the same values. For example, StatsO
            ' 10, 6, 0 gives Games 16.
            If glPlayersDB(OffID).DraftYear = 0 Then glPlayersDB(OffID).DraftYear = glTeamDB(glGlobal.Team).Year
            If glPlayersDB(OffID).Games = 0 Then glPlayersDB(OffID).Games = glTeamDB(glGlobal.Team).win + glTeamDB(glGlobal.Team).Loss + glTeamDB(glGlobal.Team).Tie
            If glPlayersDB(OffID).Games = 0 Then
                glPlayersDB(OffID).Games = CInt(glTeamDB(glGlobal.Team).StatsO(37) + glTeamDB(glGlobal.Team).StatsO(38) + glTeamDB(glGlobal.Team).StatsO(39))
                glTeamDB(glGlobal.Team).win = CInt(glTeamDB(glGlobal.Team).StatsO(37))
                glTeamDB(glGlobal.Team).Loss = CInt(glTeamDB(glGlobal.Team).StatsO(38))
                glTeamDB(glGlobal.Team).Tie = CInt(glTeamDB(glGlobal.Team).StatsO(39))
            End If
            ' The season used for name matching; when both records exist, the defensive DraftYear
            ' assigned below replaces this one.
            iSearchYear = glPlayersDB(OffID).DraftYear
        End If
        If DefID > 0 Then
            If OffID > 0 Then
                If fDoWeHaveAPlayerOff(OffID) = False Then
                    glDefDB(DefID).CrossSkill = 0
                End If
            End If
            If glDefDB(DefID).cName <> glGlobal.PCNameC Or glDefDB(DefID).sName <> glGlobal.PCNameS Then
                'We changed the name
                fNameChange = True
                sOldCName = glDefDB(DefID).cName
                sOldSName = glDefDB(DefID).sName
            End If
            If glDefDB(DefID).DraftYear = 0 Then glDefDB(DefID).DraftYear = glTeamDB(glGlobal.Team).Year
            iSearchYear = glDefDB(DefID).DraftYear
            If glDefDB(DefID).Games = 0 Then glDefDB(DefID).Games = glTeamDB(glGlobal.Team).win + glTeamDB(glGlobal.Team).Loss + glTeamDB(glGlobal.Team).Tie
            If glDefDB(DefID).Games = 0 Then
                glDefDB(DefID).Games = CInt(glTeamDB(glGlobal.Team).StatsO(37) + glTeamDB(glGlobal.Team).StatsO(38) + glTeamDB(glGlobal.Team).StatsO(39))
                glTeamDB(glGlobal.Team).win = CInt(glTeamDB(glGlobal.Team).StatsO(37))
                glTeamDB(glGlobal.Team).Loss = CInt(glTeamDB(glGlobal.Team).StatsO(38))
                glTeamDB(glGlobal.Team).Tie = CInt(glTeamDB(glGlobal.Team).StatsO(39))
            End If
        End If
        ' Index 0 of these arrays is never filled. Matches are stored from index 1 upward, and
        ' each array grows by one through ReDim Preserve. lTemp counts records matching
        ' sOldCName/sOldSName and lMatchO counts records matching the glGlobal name, both
        ' restricted to iSearchYear.
        Dim iSearchUID(0) As Integer
        Dim iMatchUID(0) As Integer
        Dim iSearchOffID(0) As Integer
        Dim iSearchDefID(0) As Integer

        Dim lTemp As Integer = 0
        Dim lMatchO As Integer = 0
        If fNameChange = True Then
            'Lets check to see if this name exists anywhere else
            For a = 1 To glPlayersDB.Count - 1
                If a = OffID Then GoTo NextAO400
                With glPlayersDB(a)
                    If .cName = sOldCName And .sName = sOldSName Then
                        If .DraftYear = iSearchYear Then
                            lTemp += 1
                            ReDim Preserve iSearchUID(lTemp)
                            iSearchUID(lTemp) = glPlayersDB(a).UID
                            ReDim Preserve iSearchOffID(lTemp)
                            iSearchOffID(lTemp) = glPlayersDB(a).Team
                        End If
                    End If
                    If .cName = glGlobal.PCNameC And .sName = glGlobal.PCNameS Then
                        If .DraftYear = iSearchYear Then
                            lMatchO += 1
                            ReDim Preserve iMatchUID(lMatchO)
                            iMatchUID(lMatchO) = glPlayersDB(a).UID
                            ReDim Preserve iSearchDefID(lMatchO)
                            iSearchDefID(lMatchO) = glPlayersDB(a).Team
                        End If
                    End If
                End With
NextAO400:
            Next
            For a = 1 To glDefDB.Count - 1
                If a = DefID Then GoTo NextAD400
                With glDefDB(a)
                    ' Only defensive records whose CrossSkill is 0 are counted here.
                    If .CrossSkill = 0 Then
                        If .cName = sOldCName And .sName = sOldSName Then
                            If .DraftYear = iSearchYear Then
                                lTemp += 1
                                ReDim Preserve iSearchUID(lTemp)
                                iSearchUID(lTemp) = glDefDB(a).UID
                                ReDim Preserve iSearchOffID(lTemp)
                                iSearchOffID(lTemp) = glDefDB(a).Team
                            End If
                        End If
                        If .cName = glGlobal.PCNameC And .sName = glGlobal.PCNameS Then
                            If .DraftYear = iSearchYear Then
                                lMatchO += 1
                                ReDim Preserve iMatchUID(lMatchO)
                                iMatchUID(lMatchO) = glDefDB(a).UID
                                ReDim Preserve iSearchDefID(lMatchO)
                                iSearchDefID(lMatchO) = glDefDB(a).Team
                            End If
                        End If
                    End If
                End With
NextAD400:
            Next

            ' The record's name clashes with other records of the same season. Choosing cancel
            ' (MessageReturn 2) returns False, keeping the DraftYear/Games defaults already
            ' written. Otherwise the record adopts the UID of the first clash found.
            If lTemp > 0 Then
                Dim sMessage As String = "You have changed the player's name to a name which already exists in the season"
                For i = 1 To lTemp
                    sMessage += ControlChars.Cr & glUIDDB(iSearchUID(i)).cName & " " & glUIDDB(iSearchUID(i)).sName & ", " & glTeamDB(iSearchOffID(i)).AKA
                Next
                RooMessage("Player Name Conflict", sMessage, "If it is the same player, click OK, but ensure you have entered IN and OUT ratings for all players.  If not then click cancel and edit the name.", 1, True)
                If glGlobal.MessageReturn = 2 Then Return False
                If OffID > 0 Then glPlayersDB(OffID).UID = iSearchUID(1)
                If DefID > 0 Then glDefDB(DefID).UID = iSearchUID(1)
            End If
            ' Other records still carry the glGlobal name. OK (1) renames every same-season record
            ' with that name and the shared UID entry. Cancel (2) clears the offensive UID so that
            ' a fresh UID entry is created further down.
            If lMatchO > 0 Then
                Dim sMessage As String = "You have changed the player's name from a name which already exists in the season"
                For i = 1 To lMatchO
                    sMessage += ControlChars.Cr & glUIDDB(iMatchUID(i)).cName & " " & glUIDDB(iMatchUID(i)).sName & ", " & glTeamDB(iSearchDefID(i)).AKA
                Next
                RooMessage("Player Name Conflict", sMessage, "If you want to rename all the players, click OK.  If not then click cancel to create a new player.", 1, True)
                Select Case glGlobal.MessageReturn
                    Case 1
                        'We are renaming all players
                        For a = 1 To glPlayersDB.Count - 1
                            With glPlayersDB(a)
                                If .cName = glGlobal.PCNameC And .sName = glGlobal.PCNameS Then
                                    If .DraftYear = iSearchYear Then
                                        .cName = sOldCName
                                        .sName = sOldSName
                                    End If
                                End If
                            End With
                        Next
                        For a = 1 To glDefDB.Count - 1
                            With glDefDB(a)
                                If .cName = glGlobal.PCNameC And .sName = glGlobal.PCNameS Then
                                    If .DraftYear = iSearchYear Then
                                        .cName = sOldCName
                                        .sName = sOldSName
                                    End If
                                End If
                            End With
                        Next
                        If OffID > 0 Then
                            If glPlayersDB(OffID).UID > 0 Then
                                glUIDDB(glPlayersDB(OffID).UID).cName = sOldCName
                                glUIDDB(glPlayersDB(OffID).UID).sName = sOldSName
                                DisplayUID()
                            End If
                        End If
                        If DefID > 0 Then
                            If glDefDB(DefID).UID > 0 Then
                                glUIDDB(glDefDB(DefID).UID).cName = sOldCName
                                glUIDDB(glDefDB(DefID).UID).sName = sOldSName
                                DisplayUID()
                            End If
                        End If

                    Case 2
                        glPlayersDB(OffID).UID = 0
                End Select
            End If
        End If

        ' A record with no position left is removed. RemoveAt shifts later entries of that list
        ' down by one. The partner's cross link is cleared and the ID is zeroed so the remaining
        ' steps skip that record.
        If OffID > 0 AndAlso fDoWeHaveAPlayerOff(OffID) = False Then
            glPlayersDB.RemoveAt(OffID)
            If DefID > 0 Then
                glDefDB(DefID).CrossSkill = 0
            End If
            OffID = 0
        End If

        If DefID > 0 AndAlso fDoWeHaveAPlayerDef(DefID) = False Then
            glDefDB.RemoveAt(DefID)
            If OffID > 0 Then
                glPlayersDB(OffID).CrossDef = 0
            End If
            DefID = 0
        End If

        ' The offensive record's UID is preferred. The defensive UID is used only when the
        ' offensive one is 0 or absent, and the UID entry's name is refreshed from the record.
        ' DisplayUID is skipped under QuickEdit.
        Dim lSameUID As Integer = 0
        If OffID > 0 Then
            lSameUID = glPlayersDB(OffID).UID
            If lSameUID > 0 Then
                glUIDDB(lSameUID).cName = glPlayersDB(OffID).cName
                glUIDDB(lSameUID).sName = glPlayersDB(OffID).sName
                If glUserOpt.QuickEdit = False Then
                    DisplayUID()
                End If
            End If
        End If
        If lSameUID = 0 Then
            If DefID > 0 Then lSameUID = glDefDB(DefID).UID
            If lSameUID > 0 Then
                glUIDDB(lSameUID).cName = glDefDB(DefID).cName
                glUIDDB(lSameUID).sName = glDefDB(DefID).sName
                If glUserOpt.QuickEdit = False Then
                    DisplayUID()
                End If
            End If
        End If
        ' With no UID yet, a new entry is appended and its index (Count-1) becomes the UID of both
        ' records. Year is set to the draft year.
        If lSameUID = 0 Then
            'Create the new Mini File
            glUIDDB.Add(New c_UIDDB)
            With glUIDDB(glUIDDB.Count - 1)
                If OffID > 0 Then
                    .cName = glPlayersDB(OffID).cName
                    .sName = glPlayersDB(OffID).sName
                    .DraftYear = glPlayersDB(OffID).DraftYear
                    .Team = glPlayersDB(OffID).Team
                    .Year = glPlayersDB(OffID).DraftYear
                    lSameUID = glUIDDB.Count - 1
                    glPlayersDB(OffID).UID = glUIDDB.Count - 1
                    If DefID > 0 Then glDefDB(DefID).UID = glUIDDB.Count - 1
                Else
                    .cName = glDefDB(DefID).cName
                    .sName = glDefDB(DefID).sName
                    .DraftYear = glDefDB(DefID).DraftYear
                    .Team = glDefDB(DefID).Team
                    .Year = glDefDB(DefID).DraftYear
                    lSameUID = glUIDDB.Count - 1
                    glDefDB(DefID).UID = glUIDDB.Count - 1
                End If
            End With
            If glUserOpt.QuickEdit = False Then
                DisplayUID()
            End If
        End If
        'Save BaseRat
        If OffID > 0 Then
            SaveQB(OffID)
            SaveRB(OffID)
        End If
        If DefID > 0 Then
            SaveDef(DefID)
        End If
        'Adjust the Cross-Skill
        If glUserOpt.QuickEdit = False Then
            For i = 1 To glDefDB.Count - 1
                glDefDB(i).CrossSkill = CrossSkill(i, False)
            Next
        End If
        '======================================================================================
        'We have done all of the initial work
        'We have added the player to the UID database if we need to, but no rating add.
        'Now we are going to update all of the REAL stats of the players once we have 
        '   added the REALstats (if needed)

        Dim saOffT(70) As Single
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .UID = lSameUID Then
                    For z = 0 To 70
                        Select Case z
                            Case 16, 21, 26, 31, 41, 50
                                If .RealStatsT(z) > saOffT(z) Then
                                    saOffT(z) = .RealStatsT(z)
                                End If
                            Case Else
                                saOffT(z) += .RealStatsT(z)
                        End Select
                    Next
                End If
            End With
        Next
        ' Defensive records join the totals only when their CrossSkill is 0.
        For i = 1 To glDefDB.Count - 1
            With glDefDB(i)
                If .UID = lSameUID And .CrossSkill = 0 Then
                    For z = 0 To 70
                        Select Case z
                            Case 16, 21, 26, 31, 41, 50
                                If .RealStatsT(z) > saOffT(z) Then
                                    saOffT(z) = .RealStatsT(z)
                                End If
                            Case Else
                                saOffT(z) += .RealStatsT(z)
                        End Select
                    Next
                End If
            End With
        Next
        ' The merged totals are written into RealStatsS of every offensive record sharing the UID,
        ' followed by a per-player total recalculation.
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .UID = lSameUID Then
                    For z = 0 To 70
                        .RealStatsS(z) = saOffT(z)
                    Next
                    SetPlayerRealStatsTotals(i)
                End If
            End With
        Next
        ' Every defensive record with this UID receives the same totals, whatever its CrossSkill;
        ' no totals routine is called for defensive records.
        For i = 1 To glDefDB.Count - 1
            With glDefDB(i)
                If .UID = lSameUID Then
                    For z = 0 To 70
                        .RealStatsS(z) = saOffT(z)
                    Next
                End If
            End With
        Next
        ' The temporary team file is written only when SingleTeamDoing exceeds 1. SetPV runs on
        ' every successful save.
        If glGlobal.SingleTeamDoing > 1 Then
            SaveTempTeamFile()
        End If
        SetPV(False)
        Return True
    End Function

    ''' <summary>
    ''' SetOffPos and SetDefPos run first because they may zero KeyPos entries that the sums below
    ''' read. KeyPos 1-2 are offensive and 3-7 defensive. For example, all zeros except KeyPos(4)=1
    ''' gives lComb 0, so KeyOff becomes False while KeyDef is kept.
    ''' </summary>
    Public Sub SaveDef(ByVal DefID As Integer)
        Dim lComb As Integer
        Dim lDef As Integer
        Dim z As Integer
        lDef = 0
        SetOffPos(DefID)
        SetDefPos(DefID)
        For z = 1 To 2
            lComb += (glDefDB(DefID).Def.KeyPos(z))
        Next
        For z = 3 To 7
            lDef += (glDefDB(DefID).Def.KeyPos(z))
        Next
        If lComb = 0 Then glDefDB(DefID).Def.KeyOff = False
        If lDef = 0 Then glDefDB(DefID).Def.KeyDef = False
        If (lComb + lDef) = 0 Then glDefDB(DefID).Def.KeyPos(0) = 0
    End Sub

    ''' <summary>
    ''' With an offensive position, zero RunOff and PROff are filled with the current team's lowest
    ''' positive value. Without one, both ratings and KeyPos 1-2 are cleared.
    ''' </summary>
    Public Sub SetOffPos(ByVal DefID As Integer)
        If glDefDB(DefID).Def.OffPos > 0 Then
            'Lets check RunOff and PROff
            If glDefDB(DefID).Def.RunOff = 0 Then
                glDefDB(DefID).Def.RunOff = fGetLowRunOff()
            End If

            If glDefDB(DefID).Def.PROff = 0 Then
                glDefDB(DefID).Def.PROff = fGetLowPROff()
            End If
        Else
            glDefDB(DefID).Def.RunOff = 0
            glDefDB(DefID).Def.PROff = 0
            glDefDB(DefID).Def.KeyPos(1) = 0
            glDefDB(DefID).Def.KeyPos(2) = 0
        End If
    End Sub
    ''' <summary>
    ''' Positions 15-17 fill RunDef and force PCDef to 0. Position 18 fills both RunDef and PCDef.
    ''' Any other positive position clears RunDef and fills PCDef and LPCDef. SackDef and IntDef are
    ''' derived from SackNum and IntNum at the team's average rate, or set to 0 when the count is 0.
    ''' </summary>
    Public Sub SetDefPos(ByVal DefID As Integer)
        With glDefDB(DefID).Def
            If .DefPos > 0 Then
                Select Case .DefPos
                    Case 15 To 17
                        If .RunDef = 0 Then
                            .RunDef = fGetLowRunDef()
                        End If
                        .PCDef = 0
                        If .SackNum = 0 Then
                            .SackDef = 0
                        Else
                            .SackDef = fGetSackDef(.SackNum)
                        End If
                        If .IntNum = 0 Then
                            .IntDef = 0
                        Else
                            .IntDef = fGetIntDef(.IntNum)
                        End If
                    Case 18
                        If .RunDef = 0 Then
                            .RunDef = fGetLowRunDef()
                        End If
                        If .PCDef = 0 Then
                            .PCDef = fGetLowPCDef()
                        End If
                        If .SackNum = 0 Then
                            .SackDef = 0
                        Else
                            .SackDef = fGetSackDef(.SackNum)
                        End If
                        If .IntNum = 0 Then
                            .IntDef = 0
                        Else
                            .IntDef = fGetIntDef(.IntNum)
                        End If
                    Case Else
                        .RunDef = 0
                        If .PCDef = 0 Then
                            .PCDef = fGetLowPCDef()
                        End If
                        If .LPCDef = 0 Then
                            .LPCDef = fGetLowLPCDef()
                        End If
                        If .SackNum = 0 Then
                            .SackDef = 0
                        Else
                            .SackDef = fGetSackDef(.SackNum)
                        End If
                        If .IntNum = 0 Then
                            .IntDef = 0
                        Else
                            .IntDef = fGetIntDef(.IntNum)
                        End If
                End Select

            Else
                .IntNum = 0
                .SackNum = 0
                .IntDef = 0
                .SackDef = 0
                .IntRat = 0
                .LPCDef = 0
                .MPCDef = 0
                .PCDef = 0
                .RunDef = 0
                .KeyPos(3) = 0
                .KeyPos(4) = 0
                .KeyPos(5) = 0
                .KeyPos(6) = 0
                .KeyPos(7) = 0
            End If
        End With
    End Sub

    ''' <summary>
    ''' Each fGetLow function returns the smallest positive value of one rating among defensive
    ''' records of glGlobal.Team. Zeros are ignored, so the edited record's unset rating never
    ''' counts. When no record qualifies, the starting value 1000 is returned.
    ''' </summary>
    Public Function fGetLowLPCDef() As Integer
        Dim iLow As Integer = 1000
        For i = 1 To glDefDB.Count - 1
            If glDefDB(i).Team = glGlobal.Team Then
                If glDefDB(i).Def.LPCDef > 0 And glDefDB(i).Def.LPCDef < iLow Then
                    iLow = glDefDB(i).Def.LPCDef
                End If
            End If
        Next
        Return iLow
    End Function
    Public Function fGetLowRunOff() As Integer
        Dim iLow As Integer = 1000
        For i = 1 To glDefDB.Count - 1
            If glDefDB(i).Team = glGlobal.Team Then
                If glDefDB(i).Def.RunOff > 0 And glDefDB(i).Def.RunOff < iLow Then
                    iLow = glDefDB(i).Def.RunOff
                End If
            End If
        Next
        Return iLow
    End Function
    Public Function fGetLowPROff() As Integer
        Dim iLow As Integer = 1000
        For i = 1 To glDefDB.Count - 1
            If glDefDB(i).Team = glGlobal.Team Then
                If glDefDB(i).Def.PROff > 0 And glDefDB(i).Def.PROff < iLow Then
                    iLow = glDefDB(i).Def.PROff
                End If
            End If
        Next
        Return iLow
    End Function
    Public Function fGetLowRunDef() As Integer
        Dim iLow As Integer = 1000
        For i = 1 To glDefDB.Count - 1
            If glDefDB(i).Team = glGlobal.Team Then
                If glDefDB(i).Def.RunDef > 0 And glDefDB(i).Def.RunDef < iLow Then
                    iLow = glDefDB(i).Def.RunDef
                End If
            End If
        Next
        Return iLow
    End Function
    Public Function fGetLowPCDef() As Integer
        Dim iLow As Integer = 1000
        For i = 1 To glDefDB.Count - 1
            If glDefDB(i).Team = glGlobal.Team Then
                If glDefDB(i).Def.PCDef > 0 And glDefDB(i).Def.PCDef < iLow Then
                    iLow = glDefDB(i).Def.PCDef
                End If
            End If
        Next
        Return iLow
    End Function
    ''' <summary>
    ''' Scales the team's SackDef-per-SackNum rate by sSack. For example, team totals of 20 sacks
    ''' and 50 SackDef give 2.5 per sack; sSack 3 gives 7.5, which CInt rounds to 8 (ties go to
    ''' even). A team total of 0 sacks returns 0. The edited record's own current values are
    ''' included in the totals.
    ''' </summary>
    Public Function fGetSackDef(ByVal sSack As Integer) As Integer
        Dim lReturn As Integer = 0
        Dim lSackNum As Integer
        Dim lSackDef As Integer
        For i = 1 To glDefDB.Count - 1
            If glDefDB(i).Team = glGlobal.Team Then
                lSackNum += glDefDB(i).Def.SackNum
                lSackDef += glDefDB(i).Def.SackDef
            End If
        Next
        If lSackNum > 0 Then
            lReturn = CInt(sSack * (lSackDef / lSackNum))
        End If
        Return lReturn
    End Function
    ''' <summary>
    ''' Uses the same scaling as fGetSackDef with IntNum and IntDef, returning 0 when the team has
    ''' no interceptions.
    ''' </summary>
    Public Function fGetIntDef(ByVal sInt As Integer) As Integer
        Dim lReturn As Integer = 0
        Dim lIntNum As Integer
        Dim lIntDef As Integer
        For i = 1 To glDefDB.Count - 1
            If glDefDB(i).Team = glGlobal.Team Then
                lIntNum += glDefDB(i).Def.IntNum
                lIntDef += glDefDB(i).Def.IntDef
            End If
        Next
        If lIntNum > 0 Then
            lReturn = CInt(sInt * (lIntDef / lIntNum))
        End If
        Return lReturn
    End Function
    ''' <summary>
    ''' Runs only outside team creation and the draft. BaseHUR removes the team's OffPR plus
    ''' AllS_OffPR from HUR, and RB.BaseRat removes OffRun/6.5 from Rat. For example, OffRun 13
    ''' subtracts 2.
    ''' </summary>
    Public Sub SaveQB(ByVal OffID As Integer)
        If glGlobal.TeamCreation = False And glSeasonOpt.Draft = False Then
            glPlayersDB(OffID).QB.BaseHUR = glPlayersDB(OffID).QB.HUR - (glTeamDB(glGlobal.Team).OffPR + glTeamDB(glGlobal.Team).AllS_OffPR)
            glPlayersDB(OffID).RB.BaseRat = glPlayersDB(OffID).RB.Rat - (glTeamDB(glGlobal.Team).OffRun / 6.5)
        End If
    End Sub
    Public Sub SaveRB(ByVal OffID As Integer)
        If glGlobal.TeamCreation = False And glSeasonOpt.Draft = False Then
            glPlayersDB(OffID).RB.BaseRat = glPlayersDB(OffID).RB.Rat - (glTeamDB(glGlobal.Team).OffRun / 6.5)
            glPlayersDB(OffID).RB.BaseRatI = glPlayersDB(OffID).RB.RatI - (glTeamDB(glGlobal.Team).OffRun / 6.5)
            glPlayersDB(OffID).RB.BaseRatO = glPlayersDB(OffID).RB.RatO - (glTeamDB(glGlobal.Team).OffRun / 6.5)
        End If
    End Sub
    ''' <summary>
    ''' True when the offensive record has a QB flag, a run or receiving position, or any positive
    ''' kicking, punting or return count. It is also true when the defensive record has an offensive
    ''' or defensive position. Both indexes must be valid list positions.
    ''' </summary>
    Function fDoWeHaveAPlayer(ByVal Off As Integer, ByVal Def As Integer) As Boolean
        With glPlayersDB(Off)
            If .QB.IsQB = True Then Return True
            If .RB.Pos > 0 Then Return True
            If .Rec.Pos > 0 Then Return True
            If .K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0 Then Return True
            If .P.BaseP_Att > 0 Then Return True
            If .KR.BaseKR_Att > 0 Then Return True
            If .PR.BasePR_Att + .PR.fc > 0 Then Return True
        End With
        If glDefDB(Def).Def.OffPos > 0 Or glDefDB(Def).Def.DefPos > 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' The offensive half of fDoWeHaveAPlayer alone.
    ''' </summary>
    Function fDoWeHaveAPlayerOff(ByVal Off As Integer) As Boolean
        With glPlayersDB(Off)
            If .QB.IsQB = True Then Return True
            If .RB.Pos > 0 Then Return True
            If .Rec.Pos > 0 Then Return True
            If .K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0 Then Return True
            If .P.BaseP_Att > 0 Then Return True
            If .KR.BaseKR_Att > 0 Then Return True
            If .PR.BasePR_Att + .PR.fc > 0 Then Return True
        End With
        Return False
    End Function
    ''' <summary>
    ''' The defensive half of fDoWeHaveAPlayer: true when OffPos or DefPos is positive.
    ''' </summary>
    Function fDoWeHaveAPlayerDef(ByVal Def As Integer) As Boolean
        If glDefDB(Def).Def.OffPos > 0 Or glDefDB(Def).Def.DefPos > 0 Then Return True
        Return False
    End Function

End Module
