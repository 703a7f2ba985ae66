''' <summary>
''' Validates a draft pool after its filter selections change by rebuilding its Players and Def
''' lists and its ten per-category counts in Nos, then reporting whether every position category has
''' at least one candidate. fCheckNumbers reads the season databases into the shared global player,
''' defence and team tables one season at a time and filters by team name. fCheckNumbersC runs
''' instead when the college option is on: it reads per-team files from the teams_c folders and
''' filters by the season and franchise encoded in each file name. Both use the module arrays mP and
''' mD to flag which entries of the current source are copied into the pool.
''' </summary>
Module Draft_Pool_CheckNumbers

    ''' <summary>
    ''' Selection flags for the current source's player entries, indexed like the loaded player
    ''' list; re-created by ReDim for each season or team file, so every flag starts False.
    ''' </summary>
    Private mP() As Boolean
    ''' <summary>
    ''' Selection flags for the current source's defence entries; set by a defence's own PV checks
    ''' and also by a selected player linked to it.
    ''' </summary>
    Private mD() As Boolean

    ''' <summary>
    ''' Returns True only when every category count is nonzero, with categories 3 and 4 allowed to
    ''' share the requirement; on failure the pool still holds whatever passed and a message is
    ''' shown. Pool.Seasons and Pool.Franchises are read from index 1, so index 0 is never treated
    ''' as a selection.
    ''' </summary>
    Public Function fCheckNumbers(ByRef Pool As c_DraftPool) As Boolean

        'Only used following update of filter selections.

        If glUserOpt.College Then Return fCheckNumbersC(Pool)

        Dim Pass As Boolean = False
        Dim Filter As String = ""
        ' Franchise entries are joined with no separator into one string, so the team test below
        ' is a substring search: a team passes when its "Name Nickname" text appears anywhere in
        ' the joined selections. An empty result means no team filter.
        For i As Integer = 1 To Pool.Franchises.Count - 1
            Filter &= Pool.Franchises(i)
        Next

        ' Both lists and all ten counts are reset so the result reflects only the current filters;
        ' counts then accumulate across every selected season.
        Pool.Def.Clear()
        Pool.Players.Clear()

        For i As Integer = 1 To 10
            Pool.Nos(i) = 0
        Next

        For i As Integer = 1 To Pool.Seasons.Count - 1

            ' Each season reloads the global player, defence and team tables, replacing those of
            ' the previous season, so the pool ends up holding entries taken from each season in
            ' turn.
            Dim Dir As String = glUserPath & fSeasonDir() & "\" & Pool.Seasons(i)
            LSBinary(glPlayersDB, Dir & "\player.s10", True)
            LSBinary(glDefDB, Dir & "\def.s10", True)
            LSBinary(glTeamDB, Dir & "\team.s10", True)

            'N.B. this does not work for players who transfers between teams. 

            ReDim mP(glPlayersDB.Count - 1)
            ReDim mD(glDefDB.Count - 1)

            ' Index 0 of each table is skipped, as with the selection collections.
            For j As Integer = 1 To glPlayersDB.Count - 1
                Dim Player As c_PlayersDB = glPlayersDB(j)
                Pass = True
                If Filter <> "" Then
                    ' With a team filter active, players with no team (Team below 1) are excluded
                    ' outright.
                    If Player.Team < 1 Then
                        Pass = False
                    Else
                        If InStr(Filter, glTeamDB(Player.Team).Name & " " & glTeamDB(Player.Team).Nickname) = 0 Then Pass = False
                    End If
                End If

                If Pass Then
                    ' Each of the eight offensive categories is tested independently, so one
                    ' player can raise several counts; the player is selected when any category
                    ' applies and its PV lies in the inclusive range Pool.PV(category, 1) to
                    ' Pool.PV(category, 2). For example, with limits 60 and 80 a quarterback with
                    ' PV 80 counts but one with 81 does not.
                    Pass = False
                    '2 Passes needed whilst this works. 
                    If Player.QB.IsQB Then
                        If Player.QB.PV >= Pool.PV(1, 1) And Player.QB.PV <= Pool.PV(1, 2) Then
                            Pass = True
                            Pool.Nos(1) += 1
                        End If
                    End If
                    If Player.RB.Pos > 0 Then
                        If Player.RB.PV >= Pool.PV(2, 1) And Player.RB.PV <= Pool.PV(2, 2) Then
                            Pass = True
                            Pool.Nos(2) += 1
                        End If
                    End If
                    ' Receivers are split by Rec.Pos: value 6 feeds category 3 and value 5 feeds
                    ' category 4.
                    If Player.Rec.Pos = 6 Then
                        If Player.Rec.PV >= Pool.PV(3, 1) And Player.Rec.PV <= Pool.PV(3, 2) Then
                            Pass = True
                            Pool.Nos(3) += 1
                        End If
                    End If
                    If Player.Rec.Pos = 5 Then
                        If Player.Rec.PV >= Pool.PV(4, 1) And Player.Rec.PV <= Pool.PV(4, 2) Then
                            Pass = True
                            Pool.Nos(4) += 1
                        End If
                    End If
                    ' Kicking, punting and the two return categories apply only when the matching
                    ' base attempt fields are above zero.
                    If Player.K.BaseFG_Att + Player.K.BaseKO_Att + Player.K.BaseXP_Att > 0 Then
                        If Player.K.PV >= Pool.PV(5, 1) And Player.K.PV <= Pool.PV(5, 2) Then
                            Pass = True
                            Pool.Nos(5) += 1
                        End If
                    End If
                    If Player.P.BaseP_Att > 0 Then
                        If Player.P.PV >= Pool.PV(6, 1) And Player.P.PV <= Pool.PV(6, 2) Then
                            Pass = True
                            Pool.Nos(6) += 1
                        End If
                    End If
                    If Player.KR.BaseKR_Att > 0 Then
                        If Player.KR.PV >= Pool.PV(7, 1) And Player.KR.PV <= Pool.PV(7, 2) Then
                            Pass = True
                            Pool.Nos(7) += 1
                        End If
                    End If
                    If Player.PR.BasePR_Att > 0 Then
                        If Player.PR.PV >= Pool.PV(8, 1) And Player.PR.PV <= Pool.PV(8, 2) Then
                            Pass = True
                            Pool.Nos(8) += 1
                        End If
                    End If
                    If Pass Then
                        mP(j) = True
                        ' A selected player also selects the defence entry its CrossDef index
                        ' points to, even if that defence fails its own PV tests, so the linked
                        ' entry is carried into the pool.
                        If Player.CrossDef > 0 Then mD(Player.CrossDef) = True
                    End If
                End If
                Player = Nothing
            Next

            For j As Integer = 1 To glDefDB.Count - 1
                Dim Def As c_PlayersDefDB = glDefDB(j)
                Pass = True
                If Filter <> "" Then
                    If Def.Team < 1 Then
                        Pass = False
                    Else
                        If InStr(Filter, glTeamDB(Def.Team).Name & " " & glTeamDB(Def.Team).Nickname) = 0 Then Pass = False
                    End If
                End If

                If Pass Then
                    Pass = False
                    ' Defence entries count toward category 9 through PVO when OffPos is set and
                    ' toward category 10 through PVD when DefPos is set; either one selects the
                    ' entry.
                    If Def.Def.OffPos > 0 Then
                        If Def.Def.PVO >= Pool.PV(9, 1) And Def.Def.PVO <= Pool.PV(9, 2) Then
                            Pass = True
                            Pool.Nos(9) += 1
                        End If
                    End If
                    If Def.Def.DefPos > 0 Then
                        If Def.Def.PVD >= Pool.PV(10, 1) And Def.Def.PVD <= Pool.PV(10, 2) Then
                            Pass = True
                            Pool.Nos(10) += 1
                        End If
                    End If
                    If Pass Then mD(j) = True
                End If
                Def = Nothing
            Next

            'Now to retrieve the players and defenses to the pool from the season - whether they might be used on cross.
            For j As Integer = 1 To glPlayersDB.Count - 1
                If mP(j) Then Pool.Players.Add(glPlayersDB(j))
            Next

            For j As Integer = 1 To glDefDB.Count - 1
                If mD(j) Then Pool.Def.Add(glDefDB(j))
            Next

        Next

        Pass = True
        ' Categories 3 and 4 are checked together: Nos(3) = 0 with Nos(4) = 2 still passes,
        ' whereas a zero in any other category fails at once and ends the loop.
        For i As Integer = 1 To 10
            Select Case i
                Case 1, 2, 5, 6, 7, 8, 9, 10
                    If Pool.Nos(i) = 0 Then
                        Pass = False
                        Exit For
                    End If
                Case 3, 4
                    If Pool.Nos(3) + Pool.Nos(4) = 0 Then
                        Pass = False
                        Exit For
                    End If
            End Select
        Next

        If Not Pass Then RooMessage("Player Count Not Sufficient", "A pool cannot be created unless there is at least one player in each position category." & vbCr & "You should also ensure that there are sufficient players for the draft you intend to run.", "Please either review the filters, or the PV limits to ensure that this rule is satisfied.", 2, True)

        Return Pass

    End Function

    ''' <summary>
    ''' College variant that scans team files instead of season databases and applies a stricter
    ''' final rule requiring all ten counts, including 3 and 4 separately, to be nonzero. A progress
    ''' message is shown first and closed before each return.
    ''' </summary>
    Public Function fCheckNumbersC(ByRef Pool As c_DraftPool)

        ShowDisplayMessage("Pool Player Validation", "Checking Player Numbers", "")

        'Only used following update of filter selections.
        Dim Pass As Boolean = False
        Dim Filter As String = ""
        For i As Integer = 1 To Pool.Franchises.Count - 1
            Filter &= Pool.Franchises(i)
        Next

        Pool.Def.Clear()
        Pool.Players.Clear()

        For i As Integer = 1 To 10
            Pool.Nos(i) = 0
        Next

        ' With both selection collections empty the check fails immediately, closing the progress
        ' message before the warning.
        If Pool.Franchises.Count = 0 And Pool.Seasons.Count = 0 Then
            CloseDisplayMessage()
            RooMessage("Player Count Not Sufficient", "A pool cannot be created unless there is at least one player in each position category." & vbCr & "You should also ensure that there are sufficient players for the draft you intend to run.", "Please either review the filters, or the PV limits to ensure that this rule is satisfied.", 2, True)

            Return False
        End If


        ' Team folders 1 to 34 under teams_c are visited, with TeamDir giving each folder name;
        ' only files with the T10 extension are read.
        For i As Integer = 1 To 34
            Dim TeamDirW As String = TeamDir(i)
            Dim Dir As String = glUserPath & "teams_c\" & TeamDirW
            Dim TeamDir_ As New IO.DirectoryInfo(Dir)

            Dim PlayerFiles As IO.FileInfo() = TeamDir_.GetFiles("*.T10")
            If PlayerFiles.Length > 0 Then

                For Each PFile As IO.FileInfo In PlayerFiles
                    ' The file name less its four-character extension is split on underscores: the
                    ' first part is matched against the selected seasons, and the second and third
                    ' parts, rejoined with an underscore, against the selected franchises. For
                    ' example 2001_Aa_Bb.T10 gives season 2001 and franchise Aa_Bb.
                    Dim bits As String() = Split(Left(PFile.Name, Len(PFile.Name) - 4), "_")
                    Pass = True
                    ' A count of 1 or less means nothing is selected beyond index 0, so every file
                    ' passes this test; the franchise test below works the same way.
                    If Pool.Seasons.Count > 1 Then
                        Pass = False
                        For j As Integer = 1 To Pool.Seasons.Count - 1
                            If bits(0) = Pool.Seasons(j) Then
                                Pass = True
                                Exit For
                            End If
                        Next
                    End If

                    If Pass Then
                        Pass = True
                        If Pool.Franchises.Count > 1 Then
                            Pass = False
                            For j As Integer = 1 To Pool.Franchises.Count - 1
                                If bits(1) & "_" & bits(2) = Pool.Franchises(j) Then
                                    Pass = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    'This team file can be drafted from.

                    If Pass Then
                        Dim Tm As New c_TeamFile
                        ' The whole team file is loaded into Tm, whose lists are read from index
                        ' 0, unlike the global tables, so these loops start at 0.
                        DeSerializeBinary(Tm, PFile.FullName)

                        ReDim mP(Tm.Players.Count - 1)
                        ReDim mD(Tm.Def.Count - 1)

                        For j As Integer = 0 To Tm.Players.Count - 1
                            Dim Player As c_PlayersDB = Tm.Players(j)
                            Pass = False

                            'As in original routine, do both QB and non-QB in case there is a combination.
                            If Player.QB.IsQB Then
                                If Player.QB.PV >= Pool.PV(1, 1) And Player.QB.PV <= Pool.PV(1, 2) Then
                                    Pass = True
                                    Pool.Nos(1) += 1
                                End If
                            End If
                            If Player.RB.Pos > 0 Then
                                If Player.RB.PV >= Pool.PV(2, 1) And Player.RB.PV <= Pool.PV(2, 2) Then
                                    Pass = True
                                    Pool.Nos(2) += 1
                                End If
                            End If
                            If Player.Rec.Pos = 6 Then
                                If Player.Rec.PV >= Pool.PV(3, 1) And Player.Rec.PV <= Pool.PV(3, 2) Then
                                    Pass = True
                                    Pool.Nos(3) += 1
                                End If
                            End If
                            If Player.Rec.Pos = 5 Then
                                If Player.Rec.PV >= Pool.PV(4, 1) And Player.Rec.PV <= Pool.PV(4, 2) Then
                                    Pass = True
                                    Pool.Nos(4) += 1
                                End If
                            End If
                            If Player.K.BaseFG_Att + Player.K.BaseKO_Att + Player.K.BaseXP_Att > 0 Then
                                If Player.K.PV >= Pool.PV(5, 1) And Player.K.PV <= Pool.PV(5, 2) Then
                                    Pass = True
                                    Pool.Nos(5) += 1
                                End If
                            End If
                            If Player.P.BaseP_Att > 0 Then
                                If Player.P.PV >= Pool.PV(6, 1) And Player.P.PV <= Pool.PV(6, 2) Then
                                    Pass = True
                                    Pool.Nos(6) += 1
                                End If
                            End If
                            If Player.KR.BaseKR_Att > 0 Then
                                If Player.KR.PV >= Pool.PV(7, 1) And Player.KR.PV <= Pool.PV(7, 2) Then
                                    Pass = True
                                    Pool.Nos(7) += 1
                                End If
                            End If
                            If Player.PR.BasePR_Att > 0 Then
                                If Player.PR.PV >= Pool.PV(8, 1) And Player.PR.PV <= Pool.PV(8, 2) Then
                                    Pass = True
                                    Pool.Nos(8) += 1
                                End If
                            End If

                            'For completeness, add matching defense player even if defense not itself eligible.

                            If Pass Then
                                mP(j) = True
                                ' The linked defence entry is found by equal cName and sName,
                                ' taking only the first match.
                                For k As Integer = 0 To Tm.Def.Count - 1
                                    If Tm.Def(k).cName = Player.cName And Tm.Def(k).sName = Player.sName Then
                                        mD(k) = True
                                        Exit For
                                    End If
                                Next
                            End If
                            Player = Nothing
                        Next

                        For j As Integer = 0 To Tm.Def.Count - 1
                            Dim Def As c_PlayersDefDB = Tm.Def(j)
                            Pass = False

                            If Def.Def.OffPos > 0 Then
                                If Def.Def.PVO >= Pool.PV(9, 1) And Def.Def.PVO <= Pool.PV(9, 2) Then
                                    Pass = True
                                    Pool.Nos(9) += 1
                                End If
                            End If
                            If Def.Def.DefPos > 0 Then
                                If Def.Def.PVD >= Pool.PV(10, 1) And Def.Def.PVD <= Pool.PV(10, 2) Then
                                    Pass = True
                                    Pool.Nos(10) += 1
                                End If
                            End If

                            'For completeness, add matching player even if player not itself eligible.

                            If Pass Then
                                mD(j) = True
                                ' Mirror of the player loop: a selected defence entry pulls in the
                                ' same-named player entry, so a person eligible on either side
                                ' enters the pool in both lists.
                                For k As Integer = 0 To Tm.Players.Count - 1
                                    If Tm.Players(k).cName = Def.cName And Tm.Players(k).sName = Def.sName Then
                                        mP(k) = True
                                        Exit For
                                    End If
                                Next
                            End If
                            Def = Nothing
                        Next
                        'Now to retrieve the players and defenses to the pool from the team file - whether they might be used on cross.  Erase defense skills from cross skills - N.B. players appear twice in team file, so defenses need to be matched by name.
                        For j As Integer = 0 To Tm.Players.Count - 1
                            ' Cross links are cleared on every entry of the loaded file, selected
                            ' or not, before the selected ones are added, so pooled entries carry
                            ' no CrossDef or CrossSkill value from the file.
                            Tm.Players(j).CrossDef = 0
                            If mP(j) Then Pool.Players.Add(Tm.Players(j))
                        Next

                        For j As Integer = 0 To Tm.Def.Count - 1
                            Tm.Def(j).CrossSkill = 0
                            If mD(j) Then Pool.Def.Add(Tm.Def(j))
                        Next
                    End If
                Next
            End If
        Next

        Pass = True
        ' Unlike fCheckNumbers, each of the ten categories must be nonzero on its own here.
        For i As Integer = 1 To 10
            If Pool.Nos(i) = 0 Then
                Pass = False
                Exit For
            End If
        Next

        ' The progress message is closed before the warning is raised.
        CloseDisplayMessage()
        If Not Pass Then RooMessage("Player Count Not Sufficient", "A pool cannot be created unless there is at least one player in each position category." & vbCr & "You should also ensure that there are sufficient players for the draft you intend to run.", "Please either review the filters, or the PV limits to ensure that this rule is satisfied.", 2, True)

        Return Pass

    End Function

End Module
