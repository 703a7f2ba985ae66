' Ranks a team's players in ten categories and marks the leaders as key offensive or defensive
' players. GetKeyDef copies either the season list glDefDB or the in-game roster of side sT into
' the scratch list glDefDBNew. It then clears the flags of the team being ranked. For each
' category it filters players by position ranges, sorts them in descending order and sets KeyPos,
' KeyOff and KeyDef on the leaders. The results go back to the source by matching index, and item
' 0 of each list is a placeholder, so every loop starts at 1.
Imports System.Collections.ObjectModel

Module Database_KeyDef

    ''' <summary>
    ''' Scratch list used only by GetKeyDef, which fills it at the start and clears it at the end,
    ''' so it holds nothing between calls.
    ''' </summary>
    Private glDefDBNew As New Collection(Of c_PlayersDefDB)

    ''' <summary>
    ''' sInGame picks the source: False uses glDefDB and the user's team glGlobal.Team, while True
    ''' uses the roster of side sT in game glGlobal.RTSGame and the team ID of that game's
    ''' Teams(sT).
    ''' </summary>
    Public Sub GetKeyDef(Optional ByVal sInGame As Boolean = False, Optional ByVal sT As Integer = 0)
        Dim CurIndex As Integer
        Dim SortCur As Integer
        Dim SortCurNum As Integer
        Dim RankPos As Integer
        Dim RankCont As Boolean
        Dim RankRun As Boolean
        Dim SwitchField As Integer
        Dim RankPosTemp() As Integer
        Dim RankValTemp() As Integer
        Dim RankValCur As Integer
        ' RankSort holds exclusive bounds on OffPos and RankPlay exclusive bounds on DefPos, and a
        ' player qualifies when his value lies strictly inside either pair.
        Dim RankSort() As Integer = {0, 100}
        Dim RankPlay() As Integer = {0, 0}

        ' The empty entry added first keeps glDefDBNew indexes equal to the source indexes, which
        ' the write-back at the end relies on.
        glDefDBNew.Clear()
        glDefDBNew.Add(New c_PlayersDefDB)

        If sInGame = False Then
            For SortCur = 1 To glDefDB.Count - 1
                glDefDBNew.Add(glDefDB.Item(SortCur))
            Next
        Else
            ' Builds one entry per roster player at the same index, and a player with InjNew_Inj
            ' gets InjThisSeason = 1 so that the ranking passes skip him.
            For SortCur = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
                glDefDBNew.Add(New c_PlayersDefDB)
                With glGame(glGlobal.RTSGame).Players(sT).Players.Item(SortCur)
                    glDefDBNew.Item(glDefDBNew.Count - 1).Team = .Team
                    glDefDBNew.Item(glDefDBNew.Count - 1).sName = .sName
                    glDefDBNew.Item(glDefDBNew.Count - 1).Def.PVD = .Def.PVD
                    glDefDBNew.Item(glDefDBNew.Count - 1).Def.PVO = .Def.PVO
                    If .InjNew_Inj = True Then
                        glDefDBNew.Item(glDefDBNew.Count - 1).InjThisSeason = 1
                    Else
                        glDefDBNew.Item(glDefDBNew.Count - 1).InjThisSeason = 0
                    End If
                    glDefDBNew.Item(glDefDBNew.Count - 1).Def = .Def
                    glDefDBNew.Item(SortCur).Def.KeyDef = False
                    glDefDBNew.Item(SortCur).Def.KeyOff = False
                End With
            Next
        End If

        ' Resets KeyOff, KeyDef and KeyPos 0-7 only for players of the team being ranked, so other
        ' teams' earlier flags stay as they were.
        For SortCur = 1 To glDefDBNew.Count - 1
            Dim TeamCur As Boolean = False
            If sInGame = True Then
                TeamCur = (glDefDBNew(SortCur).Team = glGame(glGlobal.RTSGame).Teams(sT).ID)
            Else
                If glDefDBNew(SortCur).Team = glGlobal.Team Then TeamCur = True
            End If
            If TeamCur Then
                With glDefDBNew(SortCur)
                    .Def.KeyOff = False
                    .Def.KeyDef = False
                    .Def.KeyPos(0) = 0
                    .Def.KeyPos(1) = 0
                    .Def.KeyPos(2) = 0
                    .Def.KeyPos(3) = 0
                    .Def.KeyPos(4) = 0
                    .Def.KeyPos(5) = 0
                    .Def.KeyPos(6) = 0
                    .Def.KeyPos(7) = 0
                End With
            End If
        Next

        ' Ten passes: 1 RunOff, 2 PROff, 3-4 RunDef, 5-6 PCDef, 7 MPCDef, 8 LPCDef, 9 SackDef, 10
        ' IntDef. Each pass rebuilds the candidate arrays from scratch, and slot 0 of each array
        ' stays unused.
        For CurIndex = 1 To 10
            ReDim RankPosTemp(0)
            ReDim RankValTemp(0)
            RankPos = 0
            For SortCur = 1 To glDefDBNew.Count - 1 'Sort ISOs
                With glDefDBNew(SortCur)

                    If sInGame = False Then If glUserOpt.College = True And glTeamDB(.Team).Name = "Connecticut" And glTeamDB(.Team).Year = 2018 Then .Def.RunDef = -2

                    ' In a game only healthy players of side sT's team reach the position test,
                    ' while outside a game every entry reaches it and the team check happens
                    ' there.
                    Dim TeamCur As Boolean = True
                    If sInGame = True Then
                        TeamCur = (glDefDBNew(SortCur).Team = glGame(glGlobal.RTSGame).Teams(sT).ID)
                        If .InjThisSeason = 1 Then TeamCur = False
                    End If

                    If TeamCur = True Then
                        Select Case CurIndex
                            ' In passes 1-2, OffPos 1 to 99 qualifies, and the 100..100 DefPos
                            ' range can never match. In passes 3-10 the OffPos range can never
                            ' match, so only DefPos counts; for example, pass 3 accepts DefPos 15
                            ' to 17.
                            Case 1, 2 : RankSort(0) = 0 : RankSort(1) = 100 : RankPlay(0) = 100 : RankPlay(1) = 100 '2 Rbs, 1 Fb
                            Case 3 : RankSort(0) = 100 : RankSort(1) = 100 : RankPlay(0) = 14 : RankPlay(1) = 18 '2 Rbs, 1 Fb, 1 Te
                            Case 4, 5 : RankSort(0) = 100 : RankSort(1) = 100 : RankPlay(0) = 17 : RankPlay(1) = 21 '2 Rbs, 1 Fb, 2 Te
                            Case 6 To 8 : RankSort(0) = 100 : RankSort(1) = 100 : RankPlay(0) = 20 : RankPlay(1) = 28 '1 Rb, 1 Fb, 3 Te
                            Case 9, 10 : RankSort(0) = 100 : RankSort(1) = 100 : RankPlay(0) = 14 : RankPlay(1) = 28 '0 Rbs, 1 Fb, 4 Te
                        End Select
                        Dim KeyTeam As Boolean = False
                        If sInGame = True Then If glDefDBNew(SortCur).Team = glGame(glGlobal.RTSGame).Teams(sT).ID Then KeyTeam = True
                        ' Outside a game the player must be on glGlobal.Team, and in a game
                        ' KeyTeam admits the team of side sT.
                        If ((.Def.DefPos > RankPlay(0) And .Def.DefPos < RankPlay(1)) Or _
                            (.Def.OffPos > RankSort(0) And .Def.OffPos < RankSort(1))) _
                             And (.Team = glGlobal.Team Or KeyTeam) Then
                            RankPos = RankPos + 1
                            ' The arrays grow one slot per candidate, so RankPos is always the
                            ' last filled index, RankPosTemp holds the glDefDBNew index and
                            ' RankValTemp holds the category value.
                            ReDim Preserve RankPosTemp(RankPos), RankValTemp(RankPos)
                            RankPosTemp(RankPos) = SortCur
                            Select Case CurIndex
                                Case 1 : RankValTemp(RankPos) = .Def.RunOff
                                Case 2 : RankValTemp(RankPos) = .Def.PROff
                                Case 3, 4 : RankValTemp(RankPos) = .Def.RunDef
                                Case 5, 6 : RankValTemp(RankPos) = .Def.PCDef
                                Case 7 : RankValTemp(RankPos) = .Def.MPCDef
                                Case 8 : RankValTemp(RankPos) = .Def.LPCDef
                                Case 9 : RankValTemp(RankPos) = .Def.SackDef
                                Case 10 : RankValTemp(RankPos) = .Def.IntDef
                            End Select
                        End If
                    End If

                End With
            Next

            ' Bubble sort in descending order of value, repeated until a full sweep makes no swap.
            ' Ties go first to a player already flagged, by KeyOff in passes 1-2 or by KeyDef
            ' otherwise, possibly from an earlier pass, and then to the higher PVO or PVD. With
            ' one candidate or none the sweep is empty and the loop ends at once.
            Do
                RankCont = True
                For SortCur = 1 To RankPos - 1
                    RankRun = False
                    If RankValTemp(SortCur) < RankValTemp(SortCur + 1) Then RankRun = True
                    If RankValTemp(SortCur) = RankValTemp(SortCur + 1) Then
                        Select Case CurIndex
                            Case 1, 2
                                If glDefDBNew(RankPosTemp(SortCur)).Def.KeyOff = False And glDefDBNew(RankPosTemp(SortCur + 1)).Def.KeyOff = True Then RankRun = True
                                If glDefDBNew(RankPosTemp(SortCur)).Def.KeyOff = glDefDBNew(RankPosTemp(SortCur + 1)).Def.KeyOff Then
                                    If glDefDBNew(RankPosTemp(SortCur)).Def.PVO < glDefDBNew(RankPosTemp(SortCur + 1)).Def.PVO Then RankRun = True
                                End If
                            Case Else
                                If glDefDBNew(RankPosTemp(SortCur)).Def.KeyDef = False And glDefDBNew(RankPosTemp(SortCur + 1)).Def.KeyDef = True Then RankRun = True
                                If glDefDBNew(RankPosTemp(SortCur)).Def.KeyDef = glDefDBNew(RankPosTemp(SortCur + 1)).Def.KeyDef Then
                                    If glDefDBNew(RankPosTemp(SortCur)).Def.PVD < glDefDBNew(RankPosTemp(SortCur + 1)).Def.PVD Then RankRun = True
                                End If
                        End Select

                    End If
                    If RankRun = True Then
                        RankValCur = RankValTemp(SortCur)
                        RankValTemp(SortCur) = RankValTemp(SortCur + 1)
                        RankValTemp(SortCur + 1) = RankValCur
                        RankValCur = RankPosTemp(SortCur)
                        RankPosTemp(SortCur) = RankPosTemp(SortCur + 1)
                        RankPosTemp(SortCur + 1) = RankValCur
                        RankCont = False
                    End If
                Next
            Loop Until RankCont = True

            ' Number of leaders to mark: 7 when RankSort(0) was last set to 0, as in passes 1-2,
            ' and 5 for passes 3-8. Passes 9 and 10 take every candidate, and the count never
            ' exceeds RankPos; for example, pass 4 with 3 candidates marks all 3.
            SwitchField = 7
            If RankSort(0) = 100 Then SwitchField = 5
            If CurIndex > 8 Then SwitchField = RankPos
            If SwitchField > RankPos Then SwitchField = RankPos
            For SortCurNum = 1 To SwitchField
                Select Case CurIndex
                    Case 1 : glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyPos(1) = 1
                    Case 2 : glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyPos(2) = 1
                    Case 3 : glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyPos(3) = 1
                    Case 4 : glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyPos(3) = 1
                    Case 5 : glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyPos(4) = 1
                    Case 6 : glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyPos(4) = 1
                    Case 7 : glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyPos(5) = 1
                    Case 8 : glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyPos(6) = 1
                    ' Passes 9 and 10 walk every candidate but set KeyPos only for those with
                    ' SackDef or IntDef above zero.
                    Case 9 : If glDefDBNew(RankPosTemp(SortCurNum)).Def.SackDef > 0 Then glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyPos(5) = 1
                    Case 10 : If glDefDBNew(RankPosTemp(SortCurNum)).Def.IntDef > 0 Then glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyPos(7) = 1
                End Select

                ' The Key flag is set for leaders of passes 1-7, and for passes 9 and 10 only when
                ' SackNum or IntNum is above zero. Pass 8 sets KeyPos(6) but no Key flag, and
                ' KeyOff is used for passes 1-2 while KeyDef is used for the rest.
                If (CurIndex < 8) Or (CurIndex = 9 And glDefDBNew(RankPosTemp(SortCurNum)).Def.SackNum > 0) _
                   Or (CurIndex = 10 And glDefDBNew(RankPosTemp(SortCurNum)).Def.IntNum > 0) Then
                    If CurIndex < 3 Then
                        glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyOff = True
                    Else
                        glDefDBNew(RankPosTemp(SortCurNum)).Def.KeyDef = True
                    End If
                End If

            Next
        Next

        ' Season mode replaces glDefDB items at the same index. Game mode copies the Def fields
        ' one by one into the roster player at the same index, leaving KeyPos(0) and the fields
        ' outside Def unchanged.
        If sInGame = False Then
            For SortCur = 1 To glDefDB.Count - 1
                glDefDB.Item(SortCur) = glDefDBNew.Item(SortCur)
            Next
        Else
            For SortCur = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players.Item(SortCur)
                    .Def.AIRating = glDefDBNew.Item(SortCur).Def.AIRating
                    .Def.DefPos = glDefDBNew.Item(SortCur).Def.DefPos
                    .Def.DVD = glDefDBNew.Item(SortCur).Def.DVD
                    .Def.DVO = glDefDBNew.Item(SortCur).Def.DVO
                    .Def.Fumble = glDefDBNew.Item(SortCur).Def.Fumble
                    .Def.IntDef = glDefDBNew.Item(SortCur).Def.IntDef
                    .Def.IntNum = glDefDBNew.Item(SortCur).Def.IntNum
                    .Def.IntRat = glDefDBNew.Item(SortCur).Def.IntRat
                    .Def.KeyOff = glDefDBNew.Item(SortCur).Def.KeyOff
                    .Def.KeyDef = glDefDBNew.Item(SortCur).Def.KeyDef
                    .Def.KeyPos(1) = glDefDBNew.Item(SortCur).Def.KeyPos(1)
                    .Def.KeyPos(2) = glDefDBNew.Item(SortCur).Def.KeyPos(2)
                    .Def.KeyPos(3) = glDefDBNew.Item(SortCur).Def.KeyPos(3)
                    .Def.KeyPos(4) = glDefDBNew.Item(SortCur).Def.KeyPos(4)
                    .Def.KeyPos(5) = glDefDBNew.Item(SortCur).Def.KeyPos(5)
                    .Def.KeyPos(6) = glDefDBNew.Item(SortCur).Def.KeyPos(6)
                    .Def.KeyPos(7) = glDefDBNew.Item(SortCur).Def.KeyPos(7)
                    .Def.LPCDef = glDefDBNew.Item(SortCur).Def.LPCDef
                    .Def.MPCDef = glDefDBNew.Item(SortCur).Def.MPCDef
                    .Def.OffPos = glDefDBNew.Item(SortCur).Def.OffPos
                    .Def.PCDef = glDefDBNew.Item(SortCur).Def.PCDef
                    .Def.Penalty = glDefDBNew.Item(SortCur).Def.Penalty
                    .Def.PROff = glDefDBNew.Item(SortCur).Def.PROff
                    .Def.PVD = glDefDBNew.Item(SortCur).Def.PVD
                    .Def.PVO = glDefDBNew.Item(SortCur).Def.PVO
                    .Def.RunDef = glDefDBNew.Item(SortCur).Def.RunDef
                    .Def.RunOff = glDefDBNew.Item(SortCur).Def.RunOff
                    .Def.SackDef = glDefDBNew.Item(SortCur).Def.SackDef
                    .Def.SackNum = glDefDBNew.Item(SortCur).Def.SackNum
                    .Def.Star = glDefDBNew.Item(SortCur).Def.Star
                    .Def.Starter = glDefDBNew.Item(SortCur).Def.Starter
                End With
            Next
        End If

        ' Emptied so that no entries remain between calls.
        glDefDBNew.Clear()

    End Sub

End Module
