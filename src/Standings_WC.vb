' Ranks each conference's wild-card candidates held in glWC and writes a line of explanation into
' glWCM for each tie it settles or team it drops. SortWC orders the candidates by Pct and division
' place, then repeatedly gathers the teams sharing the best unsettled Pct into consecutive slots,
' records those slots in mToSort and hands the group to SortWCTeams. SortWCTeams runs the tiebreak
' functions in the order listed in glTBWC; each one reorders the group, then either marks its top
' team Sorted or drops tail teams by lowering the count it receives by reference. A group that no
' step settles is ordered by coin toss as it stands. Message text is built by AddWCText, which
' opens a new glWCM entry, followed by AddWCOver, SetWCOverTeams or SetElimWC, which fill it.
Option Explicit On

Imports System.Xaml.XamlObjectWriter
Imports System.Windows.Forms
Imports System.Xml.Schema
Imports System.Xaml
Imports System
Imports System.Windows.Controls
Imports System.Windows
Imports System.Security.Cryptography
Imports ColorPickerControls.ColorPalette

Module Standings_WC

    ''' <summary>
    ''' Index of the newest glWCM message entry. AddWCText raises it, and every other text routine
    ''' here writes to glWCM(1, mTextNO), so a message must be opened before it is filled. This
    ''' module only ever increases it.
    ''' </summary>
    Public mTextNO As Integer
    ''' <summary>
    ''' glWC slot numbers of the teams in the tie being broken, held in positions 1 to the group
    ''' size. SortWC fills them with consecutive slots, so the tiebreak steps reorder the group by
    ''' calling SortTB on adjacent glWC(mToSort(x)) entries. There is room for twenty teams, which
    ''' is why SortWC stops taking teams at 20.
    ''' </summary>
    Public mToSort(20) As Integer

    ''' <summary>
    ''' Orders the wild-card teams of one conference, glWC(1..nTeams), breaking ties with SortWCTeams.
    ''' </summary>
    Public Sub SortWC(ByVal nTeams As Integer, ByVal sConf As Integer)
        Dim i As Integer, j As Integer, k As Integer, mNOT As Integer, tPct As Single, bDone As Boolean, bTake As Boolean

        ' Orders glWC(1..nTeams) by Pct, then by place in the division, as SortChamp does for
        ' the winners.
        Do
            ' Passes repeat until one makes no SortTB call. Example: Pct .600 at pos 2 ahead of
            ' Pct .600 at pos 1 triggers a call, as does .500 ahead of .600.
            bDone = True
            For i = 1 To nTeams - 1
                If glWC(i).Pct < glWC(i + 1).Pct Or (glWC(i).Pct = glWC(i + 1).Pct And glWC(i).pos > glWC(i + 1).pos) Then
                    SortTB(glWC(i), glWC(i + 1))
                    bDone = False
                End If
            Next i
        Loop Until bDone
        ' With zero or one team there is no tie to break, and no team is marked Sorted here.
        If nTeams < 2 Then Exit Sub

        ' Each pass takes the unsorted teams sharing the best remaining Pct, at most one from each
        ' division (its best-placed unsorted team, so a division keeps its order), moves them up to
        ' the first unsorted slots and breaks their tie.
        Do
            ' mNOT counts the teams taken into this pass's group. tPct is -1 until the first
            ' unsorted team is seen; it then holds that team's Pct, and j holds its slot, which
            ' becomes the group's first slot.
            mNOT = 0
            tPct = -1
            For i = 1 To nTeams
                mToSort(i) = 0
                If Not glWC(i).Sorted Then
                    If tPct = -1 Then tPct = glWC(i).Pct : j = i
                    ' A team joins only with exactly the leading Pct, and only while fewer than 20
                    ' have been taken.
                    bTake = glWC(i).Pct = tPct And mNOT < 20
                    For k = 1 To nTeams
                        ' An unsorted team of the same division with a lower pos keeps this one
                        ' out. So two teams of one division share a group only when they have the
                        ' same pos, and the lower-placed one waits until the better-placed one is
                        ' settled.
                        If Not glWC(k).Sorted And glWC(k).Div = glWC(i).Div And glWC(k).pos < glWC(i).pos Then bTake = False
                    Next k
                    If bTake Then
                        mNOT += 1
                        ' Target slot for the taken team, since the group fills slots j, j+1 and
                        ' so on. Example: with j = 3, the second team taken gets mToSort(2) = 4.
                        mToSort(mNOT) = j + mNOT - 1
                        ' Moves the team from slot i up to its target one step at a time, using
                        ' SortTB on adjacent pairs. When i already equals the target the loop does
                        ' not run. Example: a team at slot 5 with target 4 gives one call on slots
                        ' 4 and 5, which pushes the skipped team down to 5.
                        For k = i - 1 To mToSort(mNOT) Step -1
                            SortTB(glWC(k), glWC(k + 1))
                        Next k
                    End If
                End If
            Next i
            ' A lone leader needs no tiebreak and is settled at once. A group of two or more goes
            ' to SortWCTeams, which may settle only its top team, so the outer loop comes back for
            ' the rest.
            If mNOT = 1 Then
                glWC(mToSort(1)).Sorted = True
            ElseIf mNOT > 1 Then
                SortWCTeams(mNOT, sConf)
            End If

            ' Stops once every slot but the last is Sorted; the team in the last slot stays where
            ' it is.
            bDone = True
            For i = 1 To nTeams - 1
                If Not glWC(i).Sorted Then
                    bDone = False
                    Exit For
                End If
            Next i
        Loop Until bDone
    End Sub

    ''' <summary>
    ''' Breaks a tie among the sNOT teams at mToSort(1..sNOT). It tries the tiebreak steps whose
    ''' codes appear in glTBWC, in array order, and stops at the first step that settles the top
    ''' team. sConf is handed to each step.
    ''' </summary>
    Public Sub SortWCTeams(ByVal sNOT As Integer, ByVal sConf As Integer)

        Dim sNOTo As Integer, x As Integer
        Dim ReSort As Boolean, Sorted As Boolean

        ' Keeps the group size at entry, because the steps receive sNOT by reference and cut it
        ' when they drop teams.
        sNOTo = sNOT

        If sConf = 2 Then
            sConf = 2
        End If

        Do
            ReSort = False
            For x = 1 To 20
                ' Zero entries are skipped, and codes outside 1 to 10 run nothing. In both cases
                ' Sorted keeps whatever value the previous step left.
                If glTBWC(x) > 0 Then
                    ' Each step returns True only when it has settled the group's top team.
                    Select Case glTBWC(x)
                        Case 1
                            Sorted = fWCHTH(sNOT, sConf)
                        Case 2
                            Sorted = fWCConfRecord(sNOT, sConf)
                        Case 3
                            Sorted = fWCCommonRecord(sNOT, sConf)
                        Case 4
                            Sorted = fWCSOV(sNOT, sConf)
                        Case 5
                            Sorted = fWCSOS(sNOT, sConf)
                        Case 6
                            Sorted = fWCPSC(sNOT, sConf)
                        Case 7
                            Sorted = fWCPS(sNOT, sConf)
                        Case 8
                            Sorted = fWCNPConf(sNOT, sConf)
                        Case 9
                            Sorted = fWCNetPtsAll(sNOT, sConf)
                        Case 10
                            Sorted = fWCNetTD(sNOT, sConf)
                        Case Else
                    End Select
                End If
                ' When dropping teams has cut a larger group down to two and the current step did
                ' not settle it, the list is run again from its first code for the pair. Setting
                ' sNOTo to 2 lets this restart happen only once. Example: with four teams,
                ' conference record leaves two, and those two go back through the steps from the
                ' first code.
                If (sNOT = 2 And sNOTo > 2) And Not Sorted Then
                    ReSort = True
                    sNOTo = 2
                End If
                If Sorted Or ReSort Then Exit For
            Next

        Loop While ReSort

        ' No step settled the leader. The group is taken in its current order: each team but the
        ' last is marked Sorted and gets its own message naming every team below it. Example with
        ' A, B and C: 'A over B and C', then 'B over C', each ending with the coin-toss reason.
        If Not Sorted Then
            For x = 1 To sNOT - 1
                glWC(mToSort(x)).Sorted = True
                AddWCText(mToSort(x))
                AddWCOver(glWC(mToSort(x)).id)
                SetWCOverTeams(x + 1, sNOT, " based on the toss of a coin ")
            Next
        End If

    End Sub

    ''' <summary>
    ''' Appends one team's label and the text sW to the current message. sStart is a glWC slot, not
    ''' an mToSort position, so callers pass mToSort(x). AddWCText must have opened the entry first.
    ''' </summary>
    Public Sub SetElimWC(ByVal sStart As Integer, ByVal sW As String)

        Dim sT As String

        sT = Trim(glTeamDB(glWC(sStart).id).aka)

        ' Unless the Year1 option is set, a non-Draft team gets an apostrophe and a year from
        ' fGetYearRight in front of its aka name. AddWCOver and SetWCOverTeams repeat the same
        ' label rule.
        If Not glSeasonOpt.Year1 And Not glTeamDB(glWC(sStart).id).Draft Then
            sT = "'" & fGetYearRight(glTeamDB(glWC(sStart).id).Year, 2, -1) & " " & sT
        End If

        ' Adds to row 1 of the current entry, after whatever the entry already holds.
        glWCM(1, mTextNO) = glWCM(1, mTextNO) & sT & sW

    End Sub

    ''' <summary>
    ''' Head-to-head step. It counts only archived games between two members of the group and
    ''' settles the leader only if that team swept every other member. Otherwise it may drop one
    ''' swept team from the tail. It returns True only when the leader is settled.
    ''' </summary>
    Public Function fWCHTH(ByRef sNOT As Integer, ByVal sConf As Integer) As Boolean

        Dim x As Integer, y As Integer, ReSort As Boolean
        Dim z As Integer, a As Integer, s As c_ScheduleDB
        Dim Archived As Boolean, SweepW As Boolean, SweepL As Boolean
        Dim HTH(sNOT, sNOT) As Integer
        Dim HTHSweep As Boolean = False

        a = 1

        ' W, L and t are reused here for games within the group only. fWCCommonRecord resets them
        ' again for its own count.
        For x = 1 To sNOT
            glWC(mToSort(x)).HTHPct = 0
            glWC(mToSort(x)).W = 0
            glWC(mToSort(x)).L = 0
            glWC(mToSort(x)).t = 0
        Next

        ' Games are looked up through glScheduleNos(z).
        For z = 1 To glScheduleDB.Count - 1
            Archived = False
            s = glScheduleDB(glScheduleNos(z))
            If s.Archived Then
                For x = 1 To sNOT
                    If s.t(0) = glWC(mToSort(x)).id Then
                        For y = 1 To sNOT
                            If y = x Then Continue For
                            If s.t(1) = glWC(mToSort(y)).id Then
                                ' The team matched as x is on side 0, and the larger SBQ(0, n)
                                ' value wins. HTH(x, y) holds x's net result against y, +1 per win
                                ' and -1 per loss, and HTH(y, x) mirrors it. A draw adds to t and
                                ' leaves HTH unchanged.
                                If s.SBQ(0, 0) > s.SBQ(0, 1) Then
                                    glWC(mToSort(x)).W = glWC(mToSort(x)).W + 1
                                    HTH(x, y) = HTH(x, y) + 1
                                    glWC(mToSort(y)).L = glWC(mToSort(y)).L + 1
                                    HTH(y, x) = HTH(y, x) - 1
                                ElseIf s.SBQ(0, 0) < s.SBQ(0, 1) Then
                                    glWC(mToSort(x)).L = glWC(mToSort(x)).L + 1
                                    HTH(x, y) = HTH(x, y) - 1
                                    glWC(mToSort(y)).W = glWC(mToSort(y)).W + 1
                                    HTH(y, x) = HTH(y, x) + 1
                                Else
                                    glWC(mToSort(x)).t = glWC(mToSort(x)).t + 1
                                    glWC(mToSort(y)).t = glWC(mToSort(y)).t + 1
                                End If
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
            s = Nothing
        Next

        ' A sweep needs a net of exactly +1 against every other member. Example: beating B once
        ' and C once gives 1 and 1, which is a sweep; beating B twice gives 2, which is not. A
        ' team at exactly -1 against every other member gets HTHPct -1, and all other teams stay
        ' at 0.
        For x = 1 To sNOT
            SweepW = True
            For y = 1 To sNOT
                If y = x Then Continue For
                If HTH(x, y) <> 1 Then
                    SweepW = False
                    Exit For
                End If
            Next
            If SweepW Then glWC(mToSort(x)).HTHPct = 1
            SweepL = True
            For y = 1 To sNOT
                If y = x Then Continue For
                If HTH(x, y) <> -1 Then
                    SweepL = False
                    Exit For
                End If
            Next
            If SweepL Then glWC(mToSort(x)).HTHPct = -1
        Next

        ' Sorts the group by HTHPct, highest first, so a sweeper comes first and a swept team
        ' comes last.
        Do
            ReSort = True
            For x = 1 To sNOT - 1
                If glWC(mToSort(x)).HTHPct < glWC(mToSort(x + 1)).HTHPct Then
                    SortTB(glWC(mToSort(x)), glWC(mToSort(x + 1)))
                    ReSort = False
                End If
            Next
        Loop Until ReSort

        x = 1
        ' A sweeper is settled and named over every other member of the group.
        If glWC(mToSort(x)).HTHPct = 1 Then
            glWC(mToSort(x)).Sorted = True
            AddWCText(mToSort(x))
            AddWCOver(glWC(mToSort(x)).id)
            SetWCOverTeams(2, sNOT, " based on HTH sweep")
            HTHSweep = True
        ElseIf sNOT > 2 Then
            ' Only the last slot is checked, so this drops at most one team. It runs only with
            ' three or more members, so at least two remain.
            If glWC(mToSort(sNOT)).HTHPct = -1 Then
                AddWCText(mToSort(sNOT))
                SetElimWC(mToSort(sNOT), " eliminated due to head-to-head sweep.")
                sNOT = sNOT - 1
            End If
        Else

        End If

        ' Dropping a team still returns False, so SortWCTeams moves on to its next code with the
        ' smaller group.
        Return HTHSweep

    End Function

    ''' <summary>
    ''' Common-games step. It finds the opponents that every member has played, scores each member's
    ''' archived games against them, and compares win percentages. It acts only when each member has
    ''' more than three such games.
    ''' </summary>
    Public Function fWCCommonRecord(ByRef sNOT As Integer, ByVal sConf As Integer) As Boolean

        Dim x As Integer, y As Integer, ReSort As Boolean
        Dim z As Integer, a As Integer, s As c_ScheduleDB
        Dim counter As Integer = 1, Opp(glTeamDB.Count - 1, sNOT) As Boolean
        Dim Archived As Boolean, BothTeamsFilled As Boolean
        Dim CommonGames As Boolean = False, AllTied As Boolean

        ' CommonNP gathers each member's net points in these games. It is computed here, but this
        ' step ranks by HTHPct.
        For x = 1 To sNOT
            glWC(mToSort(x)).W = 0
            glWC(mToSort(x)).t = 0
            glWC(mToSort(x)).L = 0
            glWC(mToSort(x)).CommonNP = 0
        Next

        ' Opp(team id, x) becomes True when that team met member x in an archived game. This scan
        ' indexes glScheduleDB directly by z.
        For z = 1 To glScheduleDB.Count - 1
            Archived = False
            If glScheduleDB(z).Archived Then
                For x = 1 To sNOT
                    y = mToSort(x)
                    If glScheduleDB(z).t(0) = glWC(y).id Then
                        Opp(glScheduleDB(z).t(1), x) = True
                    End If
                    If glScheduleDB(z).t(1) = glWC(y).id Then
                        Opp(glScheduleDB(z).t(0), x) = True
                    End If
                Next
            End If
        Next

        ' Column 0 marks common opponents, meaning the ids that every member of the group has met.
        For x = 1 To glTeamDB.Count - 1
            BothTeamsFilled = True
            For y = 1 To sNOT
                If Not Opp(x, y) Then
                    BothTeamsFilled = False
                    Exit For
                End If
            Next
            Opp(x, 0) = BothTeamsFilled
        Next

        ' The two blocks mirror each other. The first handles a common opponent on side 0 with a
        ' member on side 1, the second the reverse. Win, loss or tie is judged from the member's
        ' score.
        For z = 1 To glScheduleDB.Count - 1
            If glScheduleDB(z).Archived Then
                If Opp(glScheduleDB(z).t(0), 0) Then
                    s = glScheduleDB(z)
                    For x = 1 To sNOT
                        y = mToSort(x)
                        If s.t(1) = glWC(y).id Then

                            If s.SBQ(0, 1) > s.SBQ(0, 0) Then
                                glWC(y).W = glWC(y).W + 1
                            ElseIf s.SBQ(0, 1) < s.SBQ(0, 0) Then
                                glWC(y).L = glWC(y).L + 1
                            Else
                                glWC(y).t = glWC(y).t + 1
                            End If
                            glWC(y).CommonNP = glWC(y).CommonNP + s.SBQ(0, 1) - s.SBQ(0, 0)
                        End If
                    Next
                    s = Nothing
                End If
                If Opp(glScheduleDB(z).t(1), 0) Then
                    s = glScheduleDB(z)
                    For x = 1 To sNOT
                        y = mToSort(x)
                        If s.t(0) = glWC(y).id Then
                            If s.SBQ(0, 0) > s.SBQ(0, 1) Then
                                glWC(y).W = glWC(y).W + 1
                            ElseIf s.SBQ(0, 0) < s.SBQ(0, 1) Then
                                glWC(y).L = glWC(y).L + 1
                            Else
                                glWC(y).t = glWC(y).t + 1
                            End If
                            glWC(y).CommonNP = glWC(y).CommonNP + s.SBQ(0, 0) - s.SBQ(0, 1)
                        End If
                    Next
                    s = Nothing
                End If
            End If
        Next

        For x = 1 To sNOT
            y = mToSort(x)
            If glWC(y).W + glWC(y).L + glWC(y).t > 3 Then
                ' With four or more common games, HTHPct is reused as the win percentage, with a
                ' tie counting half. Example: 2-1-1 gives (2 + 0.5) / 4 = 0.625.
                glWC(y).HTHPct = (glWC(y).W + glWC(y).t / 2) / (glWC(y).W + glWC(y).L + glWC(y).t)
            Else
                ' If any member has three or fewer common games, AllTied is set and the step does
                ' nothing: no reorder, no drop, and it returns False.
                glWC(y).HTHPct = 0
                AllTied = True
            End If
        Next

        If AllTied Then

        Else
            Do
                ReSort = True
                For x = 1 To sNOT - 1
                    If glWC(mToSort(x)).HTHPct < glWC(mToSort(x + 1)).HTHPct Then
                        SortTB(glWC(mToSort(x)), glWC(mToSort(x + 1)))
                        ReSort = False
                    End If
                Next
            Loop Until ReSort

            x = counter
            ' counter is fixed at 1, so this compares the two best members. A strict lead settles
            ' the leader.
            If glWC(mToSort(x)).HTHPct > glWC(mToSort(x + 1)).HTHPct Then
                glWC(mToSort(x)).Sorted = True
                AddWCText(mToSort(x))
                AddWCOver(glWC(mToSort(x)).id)
                SetWCOverTeams(counter + 1, counter - 1 + sNOT, " based on common games record")
                ' After the reason, lists each member's common record with the leader's first,
                ' 'to' before the second and 'and' before the rest, e.g. 3-1 to 2-2 and 2-2. A tie
                ' count appears only when above zero.
                For y = counter To counter - 1 + sNOT
                    If y = counter + 1 Then
                        glWCM(1, mTextNO) = glWCM(1, mTextNO) & " to "
                    End If
                    If y > counter + 1 Then
                        glWCM(1, mTextNO) = glWCM(1, mTextNO) & " and "
                    End If
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " " & Format(glWC(mToSort(y)).W) & "-" & Format(glWC(mToSort(y)).L)
                    If glWC(mToSort(y)).t > 0 Then
                        glWCM(1, mTextNO) = glWCM(1, mTextNO) & "-" & Format(glWC(mToSort(y)).t)
                    End If
                Next
                CommonGames = True
            ElseIf sNOT > 2 Then
                ' Walks up from the tail and drops every member whose percentage differs from the
                ' leader's. Because the first two are level, these members form the tail of the
                ' sorted group, so cutting sNOT by their count removes them and leaves at least
                ' two.
                For x = counter - 1 + sNOT To counter + 1 Step -1
                    If glWC(mToSort(x)).HTHPct <> glWC(mToSort(1)).HTHPct Then
                        AddWCText(mToSort(x))
                        SetElimWC(mToSort(x), " eliminated at common games record stage.")
                        a = a + 1
                    End If
                Next
                sNOT = sNOT - a
            Else

            End If
        End If

        Return CommonGames

    End Function

    ''' <summary>
    ''' Strength-of-victory step, using the SOVPct already on each entry. Every later step follows
    ''' the same pattern: sort the group best first, settle the leader on a strict lead and list
    ''' each member's value, or, with three or more teams, drop those not level with the leader. It
    ''' returns True only when the leader is settled.
    ''' </summary>
    Public Function fWCSOV(ByRef sNOT As Integer, ByVal sConf As Integer) As Boolean

        Dim x As Integer, y As Integer, ReSort As Boolean, SOV As Boolean = False
        Dim Counter As Integer = 1, a As Integer

        Do
            ReSort = True
            ' Counter is fixed at 1, so this covers positions 1 to sNOT - 1 of mToSort.
            For x = Counter To Counter - 1 + sNOT - 1
                If glWC(mToSort(x)).SOVPct < glWC(mToSort(x + 1)).SOVPct Then
                    SortTB(glWC(mToSort(x)), glWC(mToSort(x + 1)))
                    ReSort = False
                End If
            Next

        Loop Until ReSort

        x = Counter
        If glWC(mToSort(x)).SOVPct > glWC(mToSort(x + 1)).SOVPct Then
            glWC(mToSort(x)).Sorted = True
            AddWCText(mToSort(x))
            AddWCOver(glWC(mToSort(x)).id)
            SetWCOverTeams(Counter + 1, Counter - 1 + sNOT, " based on strength of victory")
            For y = Counter To Counter - 1 + sNOT
                If y = Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " to "
                End If
                If y > Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " and "
                End If
                ' The '#.000' format prints three decimals and no leading zero, e.g. 0.5 as .500.
                glWCM(1, mTextNO) = glWCM(1, mTextNO) & " " & Format(glWC(mToSort(y)).SOVPct, "#.000")
            Next
            SOV = True
        ElseIf sNOT > 2 Then
            For x = Counter - 1 + sNOT To Counter + 1 Step -1
                If glWC(mToSort(x)).SOVPct <> glWC(mToSort(1)).SOVPct Then
                    AddWCText(mToSort(x))
                    SetElimWC(mToSort(x), " eliminated at strength of victory stage.")
                    a = a + 1
                End If
            Next
            ' a starts at 0 in this step, so sNOT falls by exactly the number dropped.
            sNOT = sNOT - a
        Else

        End If

        Return SOV

    End Function

    ''' <summary>
    ''' Strength-of-schedule step: the same pattern as fWCSOV, applied to SOSPct, highest first.
    ''' </summary>
    Public Function fWCSOS(ByRef sNOT As Integer, ByVal sConf As Integer) As Boolean

        Dim x As Integer, y As Integer, ReSort As Boolean
        Dim Counter As Integer = 1, a As Integer, SOS As Boolean = False

        Do
            ReSort = True
            For x = Counter To Counter - 1 + sNOT - 1
                If glWC(mToSort(x)).SOSPct < glWC(mToSort(x + 1)).SOSPct Then
                    SortTB(glWC(mToSort(x)), glWC(mToSort(x + 1)))
                    ReSort = False
                End If
            Next
        Loop Until ReSort

        x = Counter
        If glWC(mToSort(x)).SOSPct > glWC(mToSort(x + 1)).SOSPct Then
            glWC(mToSort(x)).Sorted = True
            AddWCText(mToSort(x))
            AddWCOver(glWC(mToSort(x)).id)
            SetWCOverTeams(Counter + 1, Counter - 1 + sNOT, " based on strength of schedule")
            For y = Counter To Counter - 1 + sNOT
                If y = Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " to "
                End If
                If y > Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " and "
                End If
                glWCM(1, mTextNO) = glWCM(1, mTextNO) & " " & Format(glWC(mToSort(y)).SOSPct, "#.000")
            Next
            SOS = True
        ElseIf sNOT > 2 Then
            For x = Counter - 1 + sNOT To Counter + 1 Step -1
                If glWC(mToSort(x)).SOSPct <> glWC(mToSort(1)).SOSPct Then
                    AddWCText(mToSort(x))
                    SetElimWC(mToSort(x), " eliminated at strength of schedule stage.")
                    a = a + 1
                End If
            Next
            sNOT = sNOT - a
        Else

        End If

        Return SOS

    End Function

    ''' <summary>
    ''' Ranks by PSC + PAC with the smaller sum first, the reverse of the other steps. Example: 3 +
    ''' 5 = 8 beats 4 + 6 = 10.
    ''' </summary>
    Public Function fWCPSC(ByRef sNOT As Integer, ByVal sConf As Integer) As Boolean

        Dim x As Integer, y As Integer, ReSort As Boolean
        Dim Counter As Integer = 1, a As Integer, PSC As Boolean = False

        Do
            ReSort = True
            For x = Counter To Counter - 1 + sNOT - 1
                If glWC(mToSort(x)).PSC + glWC(mToSort(x)).PAC > glWC(mToSort(x + 1)).PSC + glWC(mToSort(x + 1)).PAC Then
                    SortTB(glWC(mToSort(x)), glWC(mToSort(x + 1)))
                    ReSort = False
                End If
            Next
        Loop Until ReSort

        x = Counter
        ' Settles the leader only on a strictly smaller sum.
        If glWC(mToSort(x)).PSC + glWC(mToSort(x)).PAC < glWC(mToSort(x + 1)).PSC + glWC(mToSort(x + 1)).PAC Then
            glWC(mToSort(x)).Sorted = True
            AddWCText(mToSort(x))
            AddWCOver(glWC(mToSort(x)).id)
            SetWCOverTeams(Counter + 1, Counter - 1 + sNOT, " based on combined conference ranking for pts scored and conceded")
            For y = Counter To Counter - 1 + sNOT
                If y = Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " to "
                End If
                If y > Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " and "
                End If
                glWCM(1, mTextNO) = glWCM(1, mTextNO) & " " & Format(glWC(mToSort(y)).PSC + glWC(mToSort(y)).PAC)
            Next
            PSC = True
        ElseIf sNOT > 2 Then
            For x = Counter - 1 + sNOT To Counter + 1 Step -1
                ' After the ascending sort, the members whose sums differ from the leader's have
                ' larger sums and sit at the tail.
                If glWC(mToSort(x)).PSC + glWC(mToSort(x)).PAC <> glWC(mToSort(1)).PSC + glWC(mToSort(1)).PAC Then
                    AddWCText(mToSort(x))
                    SetElimWC(mToSort(x), " eliminated at conference points ranking stage.")
                    a = a + 1
                End If
            Next
            sNOT = sNOT - a
        Else

        End If
        Return PSC

    End Function

    ''' <summary>
    ''' Same as fWCPSC but on PS + PA: the smaller sum comes first, and the leader is settled only
    ''' on a strictly smaller sum.
    ''' </summary>
    Public Function fWCPS(ByRef sNOT As Integer, ByVal sConf As Integer) As Boolean

        Dim x As Integer, y As Integer, ReSort As Boolean, PS As Boolean = False
        Dim Counter As Integer = 1, a As Integer

        Do
            ReSort = True
            For x = Counter To Counter - 1 + sNOT - 1
                If glWC(mToSort(x)).PS + glWC(mToSort(x)).PA > glWC(mToSort(x + 1)).PS + glWC(mToSort(x + 1)).PA Then
                    SortTB(glWC(mToSort(x)), glWC(mToSort(x + 1)))
                    ReSort = False
                End If
            Next
        Loop Until ReSort

        x = Counter
        If glWC(mToSort(x)).PS + glWC(mToSort(x)).PA < glWC(mToSort(x + 1)).PS + glWC(mToSort(x + 1)).PA Then
            glWC(mToSort(x)).Sorted = True
            AddWCText(mToSort(x))
            AddWCOver(glWC(mToSort(x)).id)
            SetWCOverTeams(Counter + 1, Counter - 1 + sNOT, " based on combined ranking for pts scored and conceded")
            For y = Counter To Counter - 1 + sNOT
                If y = Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " to "
                End If
                If y > Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " and "
                End If
                glWCM(1, mTextNO) = glWCM(1, mTextNO) & " " & Format(glWC(mToSort(y)).PS + glWC(mToSort(y)).PA)
            Next
            PS = True
        ElseIf sNOT > 2 Then
            For x = Counter - 1 + sNOT To Counter + 1 Step -1
                If glWC(mToSort(1)).PS + glWC(mToSort(1)).PA <> glWC(mToSort(x)).PS + glWC(mToSort(x)).PA Then
                    AddWCText(mToSort(x))
                    SetElimWC(mToSort(x), " eliminated at points ranking stage.")
                    a = a + 1
                End If
            Next
            sNOT = sNOT - a
        Else

        End If

        Return PS

    End Function

    ''' <summary>
    ''' Same pattern applied to NPConf, highest first, with the values printed in Format's default
    ''' form.
    ''' </summary>
    Public Function fWCNPConf(ByRef sNOT As Integer, ByVal sConf As Integer) As Boolean

        Dim x As Integer, y As Integer, ReSort As Boolean, NPConf As Boolean = False
        Dim Counter As Integer = 1, a As Integer

        Do
            ReSort = True
            For x = Counter To Counter - 1 + sNOT - 1
                If glWC(mToSort(x)).NPConf < glWC(mToSort(x + 1)).NPConf Then
                    SortTB(glWC(mToSort(x)), glWC(mToSort(x + 1)))
                    ReSort = False
                End If
            Next
        Loop Until ReSort

        x = Counter
        If glWC(mToSort(x)).NPConf > glWC(mToSort(x + 1)).NPConf Then
            glWC(mToSort(x)).Sorted = True
            AddWCText(mToSort(x))
            AddWCOver(glWC(mToSort(x)).id)
            SetWCOverTeams(Counter + 1, Counter - 1 + sNOT, " based on net conference points")
            For y = Counter To Counter - 1 + sNOT
                If y = Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " to "
                End If
                If y > Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " and "
                End If
                glWCM(1, mTextNO) = glWCM(1, mTextNO) & " " & Format(glWC(mToSort(y)).NPConf)
            Next
            NPConf = True
        ElseIf sNOT > 2 Then
            For x = Counter - 1 + sNOT To Counter + 1 Step -1
                If glWC(mToSort(x)).NPConf <> glWC(mToSort(1)).NPConf Then
                    AddWCText(mToSort(x))
                    SetElimWC(mToSort(x), " eliminated at net conference points stage.")
                    a = a + 1
                End If
            Next
            sNOT = sNOT - a
        Else

        End If

        Return NPConf

    End Function

    ''' <summary>
    ''' Same pattern applied to NPTot, highest first. This is code 9 in glTBWC.
    ''' </summary>
    Public Function fWCNetPtsAll(ByRef sNOT As Integer, ByVal sConf As Integer) As Boolean

        Dim x As Integer, y As Integer, ReSort As Boolean
        Dim Counter As Integer = 1, a As Integer, NetPts As Boolean = False

        Do
            ReSort = True
            For x = Counter To Counter - 1 + sNOT - 1
                If glWC(mToSort(x)).NPTot < glWC(mToSort(x + 1)).NPTot Then
                    SortTB(glWC(mToSort(x)), glWC(mToSort(x + 1)))
                    ReSort = False
                End If
            Next
        Loop Until ReSort

        x = Counter
        If glWC(mToSort(x)).NPTot > glWC(mToSort(x + 1)).NPTot Then
            glWC(mToSort(x)).Sorted = True
            AddWCText(mToSort(x))
            AddWCOver(glWC(mToSort(x)).id)
            SetWCOverTeams(Counter + 1, Counter - 1 + sNOT, " based on total net points")
            For y = Counter To Counter - 1 + sNOT
                If y = Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " to "
                End If
                If y > Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " and "
                End If
                glWCM(1, mTextNO) = glWCM(1, mTextNO) & " " & Format(glWC(mToSort(y)).NPTot)
            Next
            NetPts = True
        ElseIf sNOT > 2 Then
            For x = Counter - 1 + sNOT To Counter + 1 Step -1
                If glWC(mToSort(x)).NPTot <> glWC(mToSort(1)).NPTot Then
                    AddWCText(mToSort(x))
                    SetElimWC(mToSort(x), " eliminated at net total points stage.")
                    a = a + 1
                End If
            Next
            sNOT = sNOT - a
        Else

        End If

        Return NetPts

    End Function

    ''' <summary>
    ''' Same pattern applied to NTDs, highest first. This is code 10 in glTBWC.
    ''' </summary>
    Public Function fWCNetTD(ByRef sNOT As Integer, ByVal sConf As Integer) As Boolean

        Dim x As Integer, y As Integer, ReSort As Boolean, NetTDs As Boolean = False
        Dim Counter As Integer = 1, a As Integer


        Do
            ReSort = True
            For x = Counter To Counter - 1 + sNOT - 1
                If glWC(mToSort(x)).NTDs < glWC(mToSort(x + 1)).NTDs Then
                    SortTB(glWC(mToSort(x)), glWC(mToSort(x + 1)))
                    ReSort = False
                End If
            Next

        Loop Until ReSort

        x = Counter
        If glWC(mToSort(x)).NTDs > glWC(mToSort(x + 1)).NTDs Then
            glWC(mToSort(x)).Sorted = True
            AddWCText(mToSort(x))
            AddWCOver(glWC(mToSort(x)).id)
            SetWCOverTeams(Counter + 1, Counter - 1 + sNOT, " based on total net touchdowns")
            For y = Counter To Counter - 1 + sNOT
                If y = Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " to "
                End If
                If y > Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " and "
                End If
                glWCM(1, mTextNO) = glWCM(1, mTextNO) & " " & Format(glWC(mToSort(y)).NTDs)
            Next
            NetTDs = True
        ElseIf sNOT > 2 Then
            For x = Counter - 1 + sNOT To Counter + 1 Step -1
                If glWC(mToSort(x)).NTDs <> glWC(mToSort(1)).NTDs Then
                    AddWCText(mToSort(x))
                    SetElimWC(mToSort(x), " eliminated at total net touchdowns stage.")
                    a = a + 1
                End If
            Next
            sNOT = sNOT - a
        Else

        End If

        Return NetTDs

    End Function

    ''' <summary>
    ''' Opens a new message entry. Row 0 gets the conference of glWC(sT), where sT is a glWC slot,
    ''' and row 1 is filled by the routines called next.
    ''' </summary>
    Public Sub AddWCText(ByVal sT As Integer)

        mTextNO = mTextNO + 1
        ' ReDim Preserve can only grow the last dimension, so entries are indexed by the second
        ' subscript.
        ReDim Preserve glWCM(1, mTextNO)
        glWCM(0, mTextNO) = Format(glWC(sT).Conf)

    End Sub

    ''' <summary>
    ''' Starts row 1 of the current entry with the leader's label followed by ' over ', replacing
    ''' anything already there. Unlike AddWCText, it takes a glTeamDB id, so callers pass
    ''' glWC(...).id.
    ''' </summary>
    Public Sub AddWCOver(ByVal sT As Integer)

        Dim sTS As String

        sTS = Trim(glTeamDB(sT).aka)

        If Not glSeasonOpt.Year1 And Not glTeamDB(sT).Draft Then
            sTS = "'" & fGetYearRight(glTeamDB(sT).Year, 2, -1) & " " & sTS
        End If
        glWCM(1, mTextNO) = sTS & " over "

    End Sub

    ''' <summary>
    ''' Appends the labels of the members at mToSort positions sStart to sStop, joined by ' and ',
    ''' then the reason sW. Example: positions 2 to 3 holding B and C add 'B and C' plus sW. When
    ''' sStart is past sStop, only sW is added.
    ''' </summary>
    Public Sub SetWCOverTeams(ByVal sStart As Integer, ByVal sStop As Integer, ByVal sW As String)

        Dim x As Integer, sT As String

        For x = sStart To sStop
            sT = Trim(glTeamDB(glWC(mToSort(x)).id).aka)
            If Not glSeasonOpt.Year1 And Not glTeamDB(glWC(mToSort(x)).id).Draft Then
                sT = "'" & fGetYearRight(glTeamDB(glWC(mToSort(x)).id).Year, 2, -1) & " " & sT
            End If
            If x = sStart Then
                glWCM(1, mTextNO) = glWCM(1, mTextNO) & sT
            Else
                glWCM(1, mTextNO) = glWCM(1, mTextNO) & " and " & sT
            End If
        Next
        glWCM(1, mTextNO) = glWCM(1, mTextNO) & sW
    End Sub

    ''' <summary>
    ''' Conference-record step: the same pattern applied to ConfPct, highest first.
    ''' </summary>
    Public Function fWCConfRecord(ByRef sNOT As Integer, ByVal sConf As Integer) As Boolean

        Dim x As Integer, y As Integer, ReSort As Boolean, ConfRecord As Boolean = False
        Dim Counter As Integer = 1, a As Integer

        Do
            ReSort = True
            For x = Counter To Counter - 1 + sNOT - 1
                If glWC(mToSort(x)).ConfPct < glWC(mToSort(x + 1)).ConfPct Then
                    SortTB(glWC(mToSort(x)), glWC(mToSort(x + 1)))
                    ReSort = False
                End If
            Next
        Loop Until ReSort

        x = Counter
        If glWC(mToSort(x)).ConfPct > glWC(mToSort(x + 1)).ConfPct Then
            glWC(mToSort(x)).Sorted = True
            AddWCText(mToSort(x))
            AddWCOver(glWC(mToSort(x)).id)
            SetWCOverTeams(Counter + 1, Counter - 1 + sNOT, " based on conference record")
            For y = Counter To Counter - 1 + sNOT
                If y = Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " to "
                End If
                If y > Counter + 1 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & " and "
                End If
                ' Prints each member's record from glStandingsDB as CW(1)-cl(1), adding CT(1) only
                ' when it is above zero, e.g. 9-2 or 9-2-1.
                glWCM(1, mTextNO) = glWCM(1, mTextNO) & " " & Format(glStandingsDB(glWC(mToSort(y)).id).CW(1)) & "-" & Format(glStandingsDB(glWC(mToSort(y)).id).cl(1))
                If glStandingsDB(glWC(mToSort(y)).id).CT(1) > 0 Then
                    glWCM(1, mTextNO) = glWCM(1, mTextNO) & "-" & Format(glStandingsDB(glWC(mToSort(y)).id).CT(1))
                End If
            Next
            ConfRecord = True
        ElseIf sNOT > 2 Then
            For x = Counter - 1 + sNOT To Counter + 1 Step -1
                If glWC(mToSort(x)).ConfPct <> glWC(mToSort(1)).ConfPct Then
                    AddWCText(mToSort(x))
                    SetElimWC(mToSort(x), " eliminated at conference record stage.")
                    a = a + 1
                End If
            Next
            sNOT = sNOT - a
        Else

        End If


        Return ConfRecord

    End Function

End Module
