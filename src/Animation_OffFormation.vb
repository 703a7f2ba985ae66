' Sets up the pre-snap picture on the field canvas by placing and labelling player markers. It
' covers the offense and defense for scrimmage plays, and the kickoff, punt and field-goal setups.
' Each marker is a Border in glAnimP, indexed by slot 1-11 and side (Poss is the offense, 1 - Poss
' the other team). Its child TextBlock shows the label, and glAnimPos keeps a copy that later code
' reads back. ShowOffFormation is the offense entry point and routes kicks to their own routines,
' which also draw the opposing side; ShowDefFormation draws the defense for ordinary plays from
' the offense's picked receivers. Every placement goes through SetAnimLT, which sets
' Canvas.Left/Top from a pixel x and a row number and makes the marker visible; x comes from a
' 120-yard field with the line of scrimmage about (10 + YardLine) yards in, mirrored when
' Left(Poss) is False.
Imports System.Windows
Imports System.Windows.Controls

Module Animation_OffFormation

    Public Sub ClearDefFormation()

        Dim iGame As c_Game = glGame(glGlobal.RTSGame)
        ' Under AutoPlay nothing is hidden, matching the formation routines, which draw nothing in
        ' that mode.
        If iGame.AutoPlay = True Then Exit Sub

        For iW = 1 To 11
            ' Only the side without possession is hidden; ClearOffFormation does the same for the
            ' side in possession.
            glAnimP(iW, 1 - glGame(glGlobal.RTSGame).Poss).Visibility = Visibility.Collapsed
        Next

        iGame = Nothing

    End Sub
    Public Sub ClearOffFormation()

        Dim iGame As c_Game = glGame(glGlobal.RTSGame)
        If iGame.AutoPlay = True Then Exit Sub

        For iW = 1 To 11
            glAnimP(iW, glGame(glGlobal.RTSGame).Poss).Visibility = Visibility.Collapsed
        Next

        iGame = Nothing

    End Sub
    Public Sub ShowKickOffFormation()

        SetOverlay()
        Dim iGame As c_Game = glGame(glGlobal.RTSGame)


        ' Labels and text on both sides are cleared first, because only the kicker and returner
        ' slots get new labels and every other marker must show blank.
        For iW = 1 To 11
            glAnimPos(iW, 0) = ""
            glAnimPos(iW, 1) = ""
            Dim txt1 As TextBlock = glAnimP(iW, 0).Child
            txt1.Text = ""
            Dim txt2 As TextBlock = glAnimP(iW, 1).Child
            txt2.Text = ""
        Next

        SetAnimPos(6, glGame(glGlobal.RTSGame).Poss, "K")
        SetAnimPos(1, 1 - glGame(glGlobal.RTSGame).Poss, "KR")
        ' A second KR label is set only when KORec(2) is positive; otherwise slot 2 stays blank
        ' and is placed below as a shorter returner.
        If iGame.Play.KORec(2) > 0 Then SetAnimPos(2, 1 - glGame(glGlobal.RTSGame).Poss, "KR")

        Dim w As Single = glAnimP(1, 1).Width
        Dim ix As Integer = 0
        Dim p As Single = 0.08333 + iGame.YardLine / 120
        ' x of the line is about (10 + YardLine)/120 of the canvas width, mirrored when Left(Poss)
        ' is False. When Left is True, ix = 1 and w is negative, so p + w*ix sits one width to the
        ' left of the line. Example: 1200 px canvas, YardLine 35, 20 px markers, Left True: p =
        ' 0.375 * 1200 = 450, and the kicker goes at 430.
        If iGame.Left(iGame.Poss) = False Then p = 1 - p Else ix = 1 : w = -glAnimP(1, 1).Width
        p *= glSeasonW.cnv_field.ActualWidth

        For iW = 1 To 11
            ' The kicker (slot 6) stands on the line, and the other ten are shifted a further half
            ' width. Each goes in row iW + 1, so the eleven fill rows 2 to 12.
            If iW = 6 Then
                SetAnimLT(iW, iGame.Poss, p + w * ix, iW + 1)
            Else
                SetAnimLT(iW, iGame.Poss, p + w * ix + w / 2, iW + 1, True)
            End If

        Next

        ' The receiving side reuses the line x with ib as the downfield sign (+1 when Left is
        ' True, -1 otherwise). w is a one-width offset only when Left is False, so receivers
        ' always sit on the far side of the line from the kickers.
        w = 0
        p = 0.08333 + iGame.YardLine / 120
        Dim ib As Integer = 1
        Dim ip As Single = glAnimP(1, 1).Width
        If iGame.Left(iGame.Poss) = False Then p = 1 - p : ib = -1 : w = -glAnimP(1, 1).Width
        p *= glSeasonW.cnv_field.ActualWidth

        Dim tpo As Single
        tpo = 65 * glSeasonW.cnv_field.ActualWidth / 120 ' 120 field yards
        ' Caps the deep spot at 105 - YardLine yards downfield, at most 115 yards from the kicking
        ' side's edge of the 120-yard canvas. Example: YardLine 35 keeps 65 yards; YardLine 45
        ' gives 45 + 65 = 110 > 105, so tpo becomes 60 yards.
        If iGame.YardLine + 65 > 105 Then tpo = (105 - iGame.YardLine) * glSeasonW.cnv_field.ActualWidth / 120

        ' With two returners, both stand at the deep spot in rows 5 and 9. With one, slot 1 is
        ' deep in row 7 and slot 2 is twenty yards shorter.
        If iGame.Play.KORec(2) > 0 Then
            SetAnimLT(1, 1 - iGame.Poss, p + tpo * ib + w, 5)
            SetAnimLT(2, 1 - iGame.Poss, p + tpo * ib + w, 9)
        Else
            SetAnimLT(1, 1 - iGame.Poss, p + tpo * ib + w, 7)
            SetAnimLT(2, 1 - iGame.Poss, p + (tpo - glSeasonW.cnv_field.ActualWidth / 120 * 20) * ib + w, 7)
        End If


        Dim tt As Single
        ' From here tpo is the deep distance less 20 yards, so slots 3 and 4 take the band short
        ' of the deep returners.
        tpo = tpo - glSeasonW.cnv_field.ActualWidth / 120 * 20
        SetAnimLT(3, 1 - iGame.Poss, p + tpo * ib + w, 4)
        SetAnimLT(4, 1 - iGame.Poss, p + tpo * ib + w, 10)

        ' Slots 5-11 use fixed bands 20 and 10 yards from the kick spot, not tied to tpo, so they
        ' do not move when the deep spot is capped.
        tt = 20 * glSeasonW.cnv_field.ActualWidth / 120
        SetAnimLT(5, 1 - iGame.Poss, p + tt * ib + w, 3)
        SetAnimLT(6, 1 - iGame.Poss, p + tt * ib + w, 11)

        tt = 10 * glSeasonW.cnv_field.ActualWidth / 120
        SetAnimLT(7, 1 - iGame.Poss, p + tt * ib + w, 3)
        SetAnimLT(8, 1 - iGame.Poss, p + tt * ib + w, 5)
        SetAnimLT(9, 1 - iGame.Poss, p + tt * ib + w, 7)
        SetAnimLT(10, 1 - iGame.Poss, p + tt * ib + w, 9)
        SetAnimLT(11, 1 - iGame.Poss, p + tt * ib + w, 11)

        iGame = Nothing

    End Sub
    ''' <summary>
    ''' Kickoff layout used when the season rule KO2024 is on. Only the kicker depends on YardLine;
    ''' the other kicking players and the whole receiving team stand at fixed yard marks chosen by
    ''' Left(Poss).
    ''' </summary>
    Public Sub ShowKickOffFormation2024()
        SetOverlay()
        Dim iGame As c_Game = glGame(glGlobal.RTSGame)

        For iW = 1 To 11
            glAnimPos(iW, 0) = ""
            glAnimPos(iW, 1) = ""
            Dim txt1 As TextBlock = glAnimP(iW, 0).Child
            txt1.Text = ""
            Dim txt2 As TextBlock = glAnimP(iW, 1).Child
            txt2.Text = ""
        Next

        SetAnimPos(6, glGame(glGlobal.RTSGame).Poss, "K")
        SetAnimPos(1, 1 - glGame(glGlobal.RTSGame).Poss, "KR")
        SetAnimPos(2, 1 - glGame(glGlobal.RTSGame).Poss, "KR")

        Dim w As Single = glAnimP(1, 1).Width
        Dim ix As Integer = 0
        Dim p As Single = 0.08333 + iGame.YardLine / 120
        If iGame.Left(iGame.Poss) = False Then p = 1 - p Else ix = 1 : w = -glAnimP(1, 1).Width
        p *= glSeasonW.cnv_field.ActualWidth

        'Kicker 
        For iW = 6 To 6 'kickteam
            SetAnimLT(iW, iGame.Poss, p + w * ix, iW + 1)
        Next
        'Set Front Line first
        Dim q As Single = 70 * glSeasonW.cnv_field.ActualWidth / 120
        ' The kicking front line is at the 70-yard mark of the canvas, or 50 when Left(Poss) is
        ' False. w is then half a marker width, so q - w centres each marker on the mark. Example:
        ' 1200 px canvas, 20 px markers, Left True: q = 700, and each left edge is at 690.
        If iGame.Left(iGame.Poss) = False Then q = 50 * glSeasonW.cnv_field.ActualWidth / 120
        w = glAnimP(1, 1).Width / 2
        For iW = 1 To 11
            ' The ten non-kickers share one column, each in row iW + 1, which covers rows 2-12
            ' except row 7.
            If iW <> 6 Then SetAnimLT(iW, iGame.Poss, q - w, iW + 1, True)
        Next

        'Set Receiving formation
        q = 10 * glSeasonW.cnv_field.ActualWidth / 120
        ' Receiving marks mirror the other way: 10, 40 and 45 yards when Left(Poss) is False, and
        ' 110, 80 and 75 when True. Either way they lie beyond the kickers' front line as seen
        ' from the kicker.
        If iGame.Left(iGame.Poss) = True Then q = 110 * glSeasonW.cnv_field.ActualWidth / 120
        SetAnimLT(1, 1 - iGame.Poss, q - w, 5)
        SetAnimLT(2, 1 - iGame.Poss, q - w, 9)

        'Gunners
        q = 40 * glSeasonW.cnv_field.ActualWidth / 120
        If iGame.Left(iGame.Poss) = True Then q = 80 * glSeasonW.cnv_field.ActualWidth / 120
        SetAnimLT(3, 1 - iGame.Poss, q - w, 4)
        SetAnimLT(4, 1 - iGame.Poss, q - w, 10)

        'Lead Blockers
        q = 45 * glSeasonW.cnv_field.ActualWidth / 120
        If iGame.Left(iGame.Poss) = True Then q = 75 * glSeasonW.cnv_field.ActualWidth / 120
        ' Seven receiving players (slots 5-11) share the 45/75 mark, spread over rows 3 to 11.
        SetAnimLT(5, 1 - iGame.Poss, q - w, 6)
        SetAnimLT(6, 1 - iGame.Poss, q - w, 8)
        SetAnimLT(7, 1 - iGame.Poss, q - w, 3)
        SetAnimLT(8, 1 - iGame.Poss, q - w, 5)
        SetAnimLT(9, 1 - iGame.Poss, q - w, 7)
        SetAnimLT(10, 1 - iGame.Poss, q - w, 9)
        SetAnimLT(11, 1 - iGame.Poss, q - w, 11)

        iGame = Nothing

    End Sub
    Public Sub ShowOffFormation()

        ' SetOverlay runs before the option and AutoPlay checks, so it happens even when no
        ' formation is drawn.
        SetOverlay()
        If glUserOpt.Animation = False Then Exit Sub
        Dim iGame As c_Game = glGame(glGlobal.RTSGame)
        If iGame.AutoPlay = True Then Exit Sub

        ' Play type 6 is drawn as a kickoff, using the 2024 layout when glSeasonRules.KO2024 is
        ' set.
        If iGame.Play.ThisPlay = 6 Then
            If glSeasonRules.KO2024 = True Then
                ShowKickOffFormation2024()
            Else
                ShowKickOffFormation()
            End If
            Exit Sub
        End If
        ' Types 5, 13 and 17 get the punt layout, and 7, 15 and 8 the field-goal layout; each of
        ' those routines also draws the other team.
        If iGame.Play.ThisPlay = 5 Or iGame.Play.ThisPlay = 13 Or iGame.Play.ThisPlay = 17 Then ShowPuntFormationOFF() : Exit Sub
        If iGame.Play.ThisPlay = 7 Or iGame.Play.ThisPlay = 15 Or iGame.Play.ThisPlay = 8 Then ShowFGFormation() : Exit Sub

        ' Type 18 leaves here with no formation drawn; the other types listed were already handled
        ' above.
        If iGame.Play.ThisPlay = 6 Then Exit Sub
        If iGame.Play.ThisPlay = 7 Then Exit Sub
        If iGame.Play.ThisPlay = 15 Then Exit Sub
        If iGame.Play.ThisPlay = 18 Then Exit Sub
        If iGame.Play.ThisPlay = 13 Then Exit Sub
        If iGame.Play.ThisPlay = 17 Then Exit Sub
        If iGame.Play.ThisPlay = 5 Then Exit Sub
        If iGame.Play.ThisPlay = 8 Then Exit Sub

        ' Only the labels are cleared here. SetAnimPos rewrites the text of each slot it labels,
        ' and unlabelled slots are hidden in the placement loop.
        For iW = 1 To 11
            glAnimPos(iW, iGame.Poss) = ""
        Next

        ' Slots 1-5 are the line and slot 6 is the quarterback. Skill players take the following
        ' slots in the order backs, tight ends, wide receivers, then the TE3 extra.
        SetAnimPos(1, iGame.Poss, "C")
        SetAnimPos(2, iGame.Poss, "G")
        SetAnimPos(3, iGame.Poss, "G")
        SetAnimPos(4, iGame.Poss, "T")
        SetAnimPos(5, iGame.Poss, "T")
        SetAnimPos(6, iGame.Poss, "QB")

        Dim iStart As Integer = 6
        Dim oStart As Integer = 7
        ' With WildCat the numbering starts one earlier. The first back then overwrites the QB
        ' label in slot 6, and the placement loop starts at slot 6.
        If iGame.WildCat = True Then iStart = 5 : oStart = 6

        ' t is 1 plus the number of backs and later decides how many receivers stay on the line;
        ' iWR, iTE and iRB count each group.
        Dim t As Integer = 1
        Dim iWR As Integer = 0
        Dim iTE As Integer = 0
        Dim iRB As Integer = 0

        ' col collects each back's two-letter code in player order, for example "HBFB", and
        ' selects the two-back set below.
        Dim col As String = ""

        'Get formation

        For iPl = 1 To iGame.Players(iGame.Poss).Players.Count - 1
            ' Players are scanned from index 1, so index 0 is never read. Backs are taken first so
            ' they get the lowest free slots.
            With iGame.Players(iGame.Poss).Players(iPl)
                If .PickedRB = True Then
                    iStart += 1
                    t += 1
                    iRB += 1
                    Dim pos As Integer = .RB.Pos
                    ' RB.Pos 1-4 picks BB, FB, RB or HB from the code string, two letters each,
                    ' and Pos 0 is treated as 1. Example: Pos 3 reads characters 5-6, "RB".
                    If .RB.Pos = 0 Then pos = 1
                    SetAnimPos(iStart, glGame(glGlobal.RTSGame).Poss, Mid$("BBFBRBHB", 1 + (pos - 1) * 2, 2))
                    col += Mid$("BBFBRBHB", 1 + (pos - 1) * 2, 2)
                End If
            End With
        Next

        For iPl = 1 To iGame.Players(iGame.Poss).Players.Count - 1
            With iGame.Players(iGame.Poss).Players(iPl)
                ' Receivers with Rec.Pos 5 are tight ends; a team with the Y50 flag shows them as
                ' "E".
                If .PickedRec = True And .Rec.Pos = 5 Then
                    iStart += 1
                    iTE += 1
                    If glTeamDB(glGA(glGlobal.RTSGame).TeamID(glGame(glGlobal.RTSGame).Poss)).Y50 = True Then SetAnimPos(iStart, glGame(glGlobal.RTSGame).Poss, "E") Else SetAnimPos(iStart, glGame(glGlobal.RTSGame).Poss, "TE")
                End If
            End With
        Next

        For iPl = 1 To iGame.Players(iGame.Poss).Players.Count - 1
            With iGame.Players(iGame.Poss).Players(iPl)
                ' Rec.Pos 6 are wide receivers, shown as "FL" for a Y50 team.
                If .PickedRec = True And .Rec.Pos = 6 Then
                    iStart += 1
                    iWR += 1
                    If glTeamDB(glGA(glGlobal.RTSGame).TeamID(glGame(glGlobal.RTSGame).Poss)).Y50 = True Then SetAnimPos(iStart, glGame(glGlobal.RTSGame).Poss, "FL") Else SetAnimPos(iStart, glGame(glGlobal.RTSGame).Poss, "WR")
                End If
            End With
        Next

        If iGame.TE3(iGame.Poss) = True Then
            ' TE3 adds one more tight-end slot that is not tied to a picked player. Any slot
            ' numbered past 11 is ignored by SetAnimPos.
            iStart += 1
            iTE += 1
            If glTeamDB(glGA(glGlobal.RTSGame).TeamID(glGame(glGlobal.RTSGame).Poss)).Y50 = True Then SetAnimPos(iStart, glGame(glGlobal.RTSGame).Poss, "E") Else SetAnimPos(iStart, glGame(glGlobal.RTSGame).Poss, "TE")
        End If

        Dim w As Single = glAnimP(1, 1).Width
        Dim ix As Integer = 0
        Dim p As Single = 0.08333 + iGame.YardLine / 120
        ' Same x as the kickoff: backfield offsets w*k lead away from the line into the offense's
        ' side in either orientation.
        If iGame.Left(iGame.Poss) = False Then p = 1 - p Else ix = 1 : w = -glAnimP(1, 1).Width
        p *= glSeasonW.cnv_field.ActualWidth

        'Position Oline
        SetAnimLT(1, iGame.Poss, p + w * ix, 7, False)
        ' The line spans rows 5 to 9, with slot 1 in the middle row 7, slots 2 and 3 in rows 6 and
        ' 8, and slots 4 and 5 in rows 9 and 5.
        SetAnimLT(2, iGame.Poss, p + w * ix, 6, False)
        SetAnimLT(3, iGame.Poss, p + w * ix, 8, False)
        SetAnimLT(4, iGame.Poss, p + w * ix, 9, False)
        SetAnimLT(5, iGame.Poss, p + w * ix, 5, False)

        'Position Backfield
        Dim iRBSet As Integer = 0
        Dim iTESet As Integer = 0
        Dim iFBSet As Integer = 0
        Dim iWRSet As Integer = 0

        ' The quarterback stands one width behind slot 1 in row 7.
        SetAnimLT(6, iGame.Poss, p + w * ix + (w * 1), 7, False)
        Dim bWing As Boolean = False

        'WING T SET
        If glTeamDB(glGA(glGlobal.RTSGame).TeamID(glGame(glGlobal.RTSGame).Poss)).SingleWing = True And iTE = 2 And iRB = 3 Then
            SetAnimLT(9, iGame.Poss, p + w * ix + (w * 1), 6, False)
            SetAnimLT(8, iGame.Poss, p + w * ix + (w * 1), 3, False)
            SetAnimLT(7, iGame.Poss, p + w * ix + (w * 1.5), 7, False)
            SetAnimLT(6, iGame.Poss, p + w * ix + (w * 2), 9, False)
            SetAnimLT(10, iGame.Poss, p + w * ix, 4, False)
            SetAnimLT(11, iGame.Poss, p + w * ix, 10, False)

            SetAnimPos(1, iGame.Poss, "G")
            SetAnimPos(2, iGame.Poss, "T")
            SetAnimPos(3, iGame.Poss, "C")
            SetAnimPos(4, iGame.Poss, "G")
            SetAnimPos(5, iGame.Poss, "T")

        Else
            ' Each remaining slot is placed by its label, so the labelling passes above decide
            ' where players go.
            For iW = oStart To 11
                Select Case glAnimPos(iW, iGame.Poss)
                    Case "RB", "HB", "BB", "FB" 'Offset RBS
                        iRBSet += 1
                        ' iRB is the total number of backs and iRBSet how many have been placed so
                        ' far; a lone back stands two widths deep in row 7.
                        Select Case iRB
                            Case 1 'One
                                SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 2), 7, False)
                            Case 2
                                ' Two backs: HB with FB splits to rows 6 and 8. RB paired with BB
                                ' or FB stacks in row 7 with the RB three widths deep. Any other
                                ' pair containing BB puts the BB deepest. At YardLine under 5, the
                                ' stacked cases fall through to the side-by-side set.
                                If col = "HBFB" Or col = "FBHB" Then ''SEND HB  and FB to the corners
                                    Select Case glAnimPos(iW, iGame.Poss)
                                        Case "HB" : SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 2), 6, False)
                                        Case "FB" : SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 2), 8, False)
                                    End Select
                                ElseIf (col = "RBBB" Or col = "BBRB") And iGame.YardLine >= 5 Then ''SPREAD RB and BB out
                                    Select Case glAnimPos(iW, iGame.Poss)
                                        Case "RB" : SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 3), 7, False)
                                        Case "BB" : SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 2), 7, False)
                                    End Select
                                ElseIf (col = "RBFB" Or col = "FBRB") And iGame.YardLine >= 5 Then ''SPREAD RB and FB out
                                    Select Case glAnimPos(iW, iGame.Poss)
                                        Case "RB" : SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 3), 7, False)
                                        Case "FB" : SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 2), 7, False)
                                    End Select
                                ElseIf InStr(col, "BB", vbBinaryCompare) > 0 And iGame.YardLine >= 5 Then ''SPREAD BB and those to the inside 
                                    Select Case glAnimPos(iW, iGame.Poss)
                                        Case "BB" : SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 3), 7, False)
                                        Case Else : SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 2), 7, False)
                                    End Select
                                Else 'STACK
                                    ' Side-by-side fallback: both backs two widths deep, the first
                                    ' in row 6 and the second in row 8, from 6 + (iRBSet - 1) * 2.
                                    SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 2), 6 + (iRBSet - 1) * 2, False)
                                End If
                            Case 3 'THREE
                                ' Three backs: the first FB met takes row 7 two widths deep, and
                                ' the others fill rows 6, 8, then 7 in turn. With four or more
                                ' backs no case matches, and those markers are not moved.
                                If bWing = False And glAnimPos(iW, iGame.Poss) = "FB" Then
                                    SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 2), 7, False)
                                    bWing = True
                                Else

                                    iFBSet += 1
                                    Select Case iFBSet
                                        Case 1 : SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 2), 6, False)
                                        Case 2 : SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 2), 8, False)
                                        Case 3 : SetAnimLT(iW, iGame.Poss, p + w * ix + (w * 2), 7, False)
                                    End Select
                                End If

                        End Select
                    Case "WR", "FL" 'WR
                        ' ts = 3 - iRB is how many receivers go off the line; the last ts of them
                        ' are set one width back (fs = w). Example: one back (t = 2, ts = 2) and
                        ' three WRs: the first stays on the line and the second and third drop
                        ' back. Rows come from the code string: 2, 12, 3, 11, 4 for the first to
                        ' fifth.
                        Dim ts As Integer = 4 - t
                        iWRSet += 1
                        Dim fs As Single = 0
                        If ts > 0 Then If iWRSet > iWR - ts Then fs = w ''INSERT WR in WR Spot
                        SetAnimLT(iW, iGame.Poss, p + w * ix + fs, Val(Mid$("0212031104", 1 + (iWRSet - 1) * 2, 2)), False)
                    Case "TE", "E"
                        iTESet += 1
                        Dim gs As Integer = 0
                        ' Tight ends take rows 10, 4 and 10. The third is pushed one width back
                        ' (gs, rounded to whole pixels) so it stands behind the first.
                        If iTESet = 3 Then gs = CInt(w)
                        SetAnimLT(iW, iGame.Poss, p + w * ix + gs, Val(Mid$("100410", 1 + (iTESet - 1) * 2, 2)), False)

                    Case Else
                        ' Slots with no label or any other label, such as those beyond the picked
                        ' players, are hidden.
                        glAnimP(iW, iGame.Poss).Visibility = Visibility.Collapsed

                End Select
            Next
        End If

        iGame = Nothing

    End Sub
    ''' <summary>
    ''' Field-goal layout for the offense: H and K labels, a seven-man line with two wings one width
    ''' back, and the holder and kicker set deep. It ends by drawing the defense through
    ''' ShowFGFormationDef.
    ''' </summary>
    Public Sub ShowFGFormation()

        Dim iGame As c_Game = glGame(glGlobal.RTSGame)

        ' Labels and text of the whole offense are cleared so only H and K show.
        For iW = 1 To 11
            glAnimPos(iW, iGame.Poss) = ""
            Dim txt As TextBlock = glAnimP(iW, iGame.Poss).Child
            txt.Text = ""
        Next

        SetAnimPos(1, glGame(glGlobal.RTSGame).Poss, "H")
        SetAnimPos(2, glGame(glGlobal.RTSGame).Poss, "K")


        Dim w As Single = glAnimP(1, 1).Width
        Dim ix As Integer = 0
        Dim iz As Integer = 1
        Dim p As Single = 0.08333 + iGame.YardLine / 120
        ' iz is the backfield sign, +1 when Left is False and -1 otherwise, matching the sign of
        ' w.
        If iGame.Left(iGame.Poss) = False Then p = 1 - p Else ix = 1 : w = -glAnimP(1, 1).Width : iz = -1
        p *= glSeasonW.cnv_field.ActualWidth

        SetAnimLT(11, iGame.Poss, p + w * ix, 7)

        SetAnimLT(3, iGame.Poss, p + w * ix, 6)
        SetAnimLT(4, iGame.Poss, p + w * ix, 5)
        SetAnimLT(5, iGame.Poss, p + w * ix, 4)
        SetAnimLT(6, iGame.Poss, p + w * ix, 8)
        SetAnimLT(7, iGame.Poss, p + w * ix, 9)
        SetAnimLT(8, iGame.Poss, p + w * ix, 10)

        SetAnimLT(9, iGame.Poss, p + w * ix + w, 4)
        SetAnimLT(10, iGame.Poss, p + w * ix + w, 10)

        Dim tpo As Single
        Dim nt As Integer = 7
        ' Holder depth is seven yards in pixels less half a marker width. Example: 1200 px canvas
        ' and 20 px markers give 70 - 10 = 60 px.
        tpo = nt * glSeasonW.cnv_field.ActualWidth / 120 - glAnimP(1, 1).Width / 2

        ''KICKER & HOLDER
        If iGame.Left(iGame.Poss) = False Then
            SetAnimLT(1, iGame.Poss, p + w * ix + (tpo * iz), 6.5)
            SetAnimLT(2, iGame.Poss, p + w * ix + (tpo * iz) + w, 7.5)
        Else
            SetAnimLT(1, iGame.Poss, p + w * ix + (tpo * iz), 7.5)
            SetAnimLT(2, iGame.Poss, p + w * ix + (tpo * iz) + w, 6.5)
        End If

        iGame = Nothing

        ' ShowFGFormationDef fetches the game again itself, so releasing iGame first does not
        ' affect it.
        ShowFGFormationDef()

    End Sub
    ''' <summary>
    ''' Draws the defense against a field goal: seven on the line, two at two widths in rows 10 and
    ''' 4, and two at one width in rows 3.5 and 10.5.
    ''' </summary>
    Public Sub ShowFGFormationDef()

        Dim iGame As c_Game = glGame(glGlobal.RTSGame)

        ' Only text is cleared and no label is set, so every defender shows blank.
        For iW = 1 To 11
            glAnimPos(iW, 1 - iGame.Poss) = ""
            Dim txt As TextBlock = glAnimP(iW, 1 - iGame.Poss).Child
            txt.Text = ""
        Next


        Dim w As Single = 0
        Dim p As Single = 0.08333 + iGame.YardLine / 120
        Dim ix As Integer = 1
        Dim o As Single = glAnimP(1, 1).Width
        ' The defense sits across the line from the offense. w is 0 and ix is +1 when Left(Poss)
        ' is True; w is minus one width and ix is -1 when False. Depth o*k*ix therefore points
        ' away from the offense.
        If iGame.Left(iGame.Poss) = False Then p = 1 - p : ix = -1 : w = -glAnimP(1, 1).Width
        p *= glSeasonW.cnv_field.ActualWidth

        SetAnimLT(2, 1 - iGame.Poss, p + w, 5)
        SetAnimLT(3, 1 - iGame.Poss, p + w, 6)
        SetAnimLT(4, 1 - iGame.Poss, p + w, 7)
        SetAnimLT(5, 1 - iGame.Poss, p + w, 8)
        SetAnimLT(6, 1 - iGame.Poss, p + w, 9)
        SetAnimLT(7, 1 - iGame.Poss, p + w, 4)
        SetAnimLT(8, 1 - iGame.Poss, p + w, 10)

        SetAnimLT(9, 1 - iGame.Poss, p + w + (o * 2) * ix, 10)
        SetAnimLT(10, 1 - iGame.Poss, p + w + (o * 2) * ix, 4)

        SetAnimLT(11, 1 - iGame.Poss, p + w + (o * ix), 3.5)
        SetAnimLT(1, 1 - iGame.Poss, p + w + (o * ix), 10.5)

        iGame = Nothing

    End Sub
    ''' <summary>
    ''' Punt layout for the kicking team: only slot 1 is labelled (P). Nine players stand near the
    ''' line, two of them wide in rows 2 and 12, and two are set back by yardage. The return team is
    ''' then drawn through ShowPuntFormationDef.
    ''' </summary>
    Public Sub ShowPuntFormationOFF()

        Dim iGame As c_Game = glGame(glGlobal.RTSGame)

        For iW = 1 To 11
            glAnimPos(iW, iGame.Poss) = ""
            Dim txt As TextBlock = glAnimP(iW, iGame.Poss).Child
            txt.Text = ""
        Next

        SetAnimPos(1, glGame(glGlobal.RTSGame).Poss, "P")


        Dim w As Single = glAnimP(1, 1).Width
        Dim ix As Integer = 0
        Dim iz As Integer = 1
        Dim p As Single = 0.08333 + iGame.YardLine / 120
        If iGame.Left(iGame.Poss) = False Then p = 1 - p Else ix = 1 : w = -glAnimP(1, 1).Width : iz = -1
        p *= glSeasonW.cnv_field.ActualWidth

        SetAnimLT(2, iGame.Poss, p + w * ix, 7)
        SetAnimLT(3, iGame.Poss, p + w * ix, 6)
        SetAnimLT(4, iGame.Poss, p + w * ix, 5)
        ' Slots 5 and 8 stand one width off the line in rows 4 and 10.
        SetAnimLT(5, iGame.Poss, p + w * ix + w, 4)
        SetAnimLT(6, iGame.Poss, p + w * ix, 8)
        SetAnimLT(7, iGame.Poss, p + w * ix, 9)
        SetAnimLT(8, iGame.Poss, p + w * ix + w, 10)
        SetAnimLT(9, iGame.Poss, p + w * ix, 2)
        SetAnimLT(10, iGame.Poss, p + w * ix, 12)

        ''TEAM PUNT BACK
        Dim nt As Integer = 8
        ' Slot 11 stands 8 yards back, cut to 5 - YardLine when YardLine - 8 < -5. Example:
        ' YardLine 2 gives 2 - 8 = -6, so nt = 3.
        If iGame.YardLine - nt < -5 Then nt = 5 - iGame.YardLine
        Dim tpo As Single = nt * glSeasonW.cnv_field.ActualWidth / 120
        SetAnimLT(11, iGame.Poss, p + w * ix + (tpo * iz), 8)
        'RECEIVER
        nt = 15
        ' Slot 1 (labelled P) stands 15 yards back, cut to 9 - YardLine when YardLine - 15 < -9.
        ' Example: YardLine 5 gives -10, so nt = 4; at YardLine 6 the depth stays 15.
        If iGame.YardLine - nt < -9 Then nt = 9 - iGame.YardLine
        tpo = nt * glSeasonW.cnv_field.ActualWidth / 120
        SetAnimLT(1, iGame.Poss, p + w * ix + (tpo * iz), 7)

        iGame = Nothing

        ShowPuntFormationDef()

    End Sub
    ''' <summary>
    ''' Return team against a punt: slot 1 is labelled PR, five stand on the line in rows 5-9, and
    ''' two are wide in rows 2 and 12. Three stand one or two widths off, and the returner is deep.
    ''' </summary>
    Public Sub ShowPuntFormationDef()

        Dim iGame As c_Game = glGame(glGlobal.RTSGame)

        For iW = 1 To 11
            glAnimPos(iW, 1 - iGame.Poss) = ""
            Dim txt As TextBlock = glAnimP(iW, 1 - iGame.Poss).Child
            txt.Text = ""
        Next

        SetAnimPos(1, 1 - iGame.Poss, "PR")


        Dim w As Single = 0
        Dim p As Single = 0.08333 + iGame.YardLine / 120
        Dim ix As Integer = 1
        Dim o As Single = glAnimP(1, 1).Width
        If iGame.Left(iGame.Poss) = False Then p = 1 - p : ix = -1 : w = -glAnimP(1, 1).Width
        p *= glSeasonW.cnv_field.ActualWidth

        SetAnimLT(2, 1 - iGame.Poss, p + w, 5)
        SetAnimLT(3, 1 - iGame.Poss, p + w, 6)
        SetAnimLT(4, 1 - iGame.Poss, p + w, 7)
        SetAnimLT(5, 1 - iGame.Poss, p + w, 8)
        SetAnimLT(6, 1 - iGame.Poss, p + w, 9)
        SetAnimLT(7, 1 - iGame.Poss, p + w, 2)
        SetAnimLT(8, 1 - iGame.Poss, p + w, 12)


        SetAnimLT(9, 1 - iGame.Poss, p + w + (o * 2) * ix, 6)
        SetAnimLT(10, 1 - iGame.Poss, p + w + (o * ix), 8.5)
        SetAnimLT(11, 1 - iGame.Poss, p + w + (o * ix), 5.5)


        Dim tpo As Single
        'KICKER
        Dim nt As Integer = 40
        ' The returner is 40 yards deep, or 95 - YardLine past midfield, which fixes him 105 yards
        ' from the offense's edge of the canvas. Example: YardLine 60 gives 35 yards, YardLine 70
        ' gives 25.
        If iGame.YardLine > 50 Then nt = 95 - iGame.YardLine
        tpo = nt * glSeasonW.cnv_field.ActualWidth / 120
        SetAnimLT(1, 1 - iGame.Poss, p + w + (tpo * ix), 7)

        iGame = Nothing

    End Sub
    ''' <summary>
    ''' Builds the defense for a scrimmage play. It moves players between the defending team's line,
    ''' linebacker and back groups until the back count fits the offense, then labels the slots.
    ''' Line, backers, safeties and corners are then placed according to the defensive call
    ''' DDefense.
    ''' </summary>
    Public Sub ShowDefFormation()

        If glUserOpt.Animation = False Then Exit Sub

        Dim WRCount As Integer = 0
        Dim TECount As Integer = 0

        Dim LBS(3) As Integer

        ''Get Defensive Side Formation
        Dim DLSpot(5) As Single
        ' DLSpot holds depths in marker widths, indexed by the lf values used below: 0, 1.5, 3,
        ' 4.5, 6, and 0.5 at index 5.
        DLSpot(0) = 0
        DLSpot(1) = 1.5
        DLSpot(2) = 3
        DLSpot(3) = 4.5
        DLSpot(4) = 6
        DLSpot(5) = 0.5

        Dim iGame As c_Game = glGame(glGlobal.RTSGame)
        ' At YardLine 95 or more, the depths 1.5, 3, 4.5 and 6 become 1, 2, 2 and 2 widths.
        If iGame.YardLine >= 95 Then DLSpot(2) = 2 : DLSpot(1) = 1 : DLSpot(3) = 2 : DLSpot(4) = 2

        If iGame.AutoPlay = True Then Exit Sub

        ' Kickoff, punt and field-goal types, plus 18, leave without drawing; for kicks the
        ' defense is drawn by the offense routines.
        If iGame.Play.ThisPlay = 6 Then Exit Sub
        If iGame.Play.ThisPlay = 5 Or iGame.Play.ThisPlay = 13 Or iGame.Play.ThisPlay = 17 Then Exit Sub
        If iGame.Play.ThisPlay = 7 Or iGame.Play.ThisPlay = 8 Then Exit Sub
        If iGame.Play.ThisPlay = 6 Then Exit Sub
        If iGame.Play.ThisPlay = 7 Then Exit Sub
        If iGame.Play.ThisPlay = 15 Then Exit Sub
        If iGame.Play.ThisPlay = 18 Then Exit Sub
        If iGame.Play.ThisPlay = 13 Then Exit Sub
        If iGame.Play.ThisPlay = 17 Then Exit Sub
        If iGame.Play.ThisPlay = 5 Then Exit Sub
        If iGame.Play.ThisPlay = 8 Then Exit Sub

        ' Counts the offense's picked receivers, Rec.Pos 6 as wide receivers and any other
        ' position as tight ends. WRCount later decides how many corners line up over receivers.
        For t = 1 To iGame.Players(iGame.Poss).Players.Count - 1
            With iGame.Players(iGame.Poss).Players(t)
                If .PickedRec = True Then
                    If .Rec.Pos = 6 Then WRCount += 1 Else TECount += 1
                End If
            End With
        Next

        ''CLEAR SIDE
        For iW = 1 To 11
            glAnimPos(iW, 1 - iGame.Poss) = ""
        Next

        ' LBS(1), LBS(2) and LBS(3) start as the defending team's line, linebacker and back
        ' counts; index 0 is unused.
        LBS(1) = iGame.Teams(1 - iGame.Poss).DLFormation
        LBS(2) = iGame.Teams(1 - iGame.Poss).LBFormation
        LBS(3) = iGame.Teams(1 - iGame.Poss).DBFormation

        'Get Offensive Formation

        Dim tc As Integer = iGame.Formation(iGame.Poss, 2) + iGame.Formation(iGame.Poss, 3) + 1
        ' tc is the number of backs wanted: Formation(Poss, 2) + Formation(Poss, 3) + 1, plus one
        ' when D2DB is set. pnt is the shortfall (positive) or surplus (negative) against the
        ' team's back count.
        If iGame.Defense.D2DB = True Then tc += 1
        Dim pnt As Integer = tc - LBS(3)
        ' A shortfall is met by turning linebackers into backs, keeping at least one linebacker,
        ' then by taking the rest from the line. Each step moves one player, so the total stays
        ' the same. Example: counts 4-3-4 and tc = 6 give pnt = 2 and end at 4-1-6.
        If pnt > 0 And LBS(2) > 1 Then
            Do
                LBS(2) -= 1 : LBS(3) += 1 : pnt -= 1
            Loop Until pnt = 0 Or LBS(2) = 1
        End If

        If pnt > 0 Then
            Do
                LBS(1) -= 1 : LBS(3) += 1 : pnt -= 1
            Loop Until pnt = 0
        End If

        ' A surplus goes back to the line until it has five, then to the linebackers. Example:
        ' 4-3-4 and tc = 3 give 5-3-3.
        If pnt < 0 Then
            Do
                LBS(1) += 1 : LBS(3) -= 1 : pnt += 1
            Loop Until pnt = 0 Or LBS(1) = 5

        End If
        If pnt < 0 Then
            Do
                LBS(2) += 1 : LBS(3) -= 1 : pnt += 1
            Loop Until pnt = 0
        End If
        'Set Def Line
        SetAnimPos(1, 1 - iGame.Poss, "DE")
        ' Labels are set in slot order: two ends, LBS(1) - 2 tackles, LBS(2) linebackers, then two
        ' safeties, and any slot still blank becomes a corner. Example: 4-3-4 gives DE, DE, DT,
        ' DT, three LB, S, S, CB, CB.
        SetAnimPos(2, 1 - iGame.Poss, "DE")
        For iW = 1 To LBS(1) - 2
            SetAnimPos(2 + iW, 1 - iGame.Poss, "DT")
        Next

        For iW = LBS(1) + 1 To LBS(1) + LBS(2)
            SetAnimPos(iW, 1 - iGame.Poss, "LB")
        Next

        For iW = LBS(1) + LBS(2) + 1 To LBS(1) + LBS(2) + 2
            SetAnimPos(iW, 1 - iGame.Poss, "S")
        Next

        For iW = 1 To 11
            If glAnimPos(iW, 1 - iGame.Poss) = "" Then SetAnimPos(iW, 1 - iGame.Poss, "CB")
        Next
        ''Lets Place it......
        ''''''''''''''''''''''
        Dim w As Single = 0
        Dim p As Single = 0.08333 + iGame.YardLine / 120
        Dim ix As Integer = 1
        Dim o As Single = glAnimP(1, 1).Width
        ' Same mirroring as the other defense routines: w and ix put the defense on the far side
        ' of the line, and o*k*ix points away from the offense.
        If iGame.Left(iGame.Poss) = False Then p = 1 - p : ix = -1 : w = -glAnimP(1, 1).Width

        p *= glSeasonW.cnv_field.ActualWidth

        ' Line players by count: in each case the ends are in rows 5 and 9 with the inside players
        ' between them; other counts place no one here.
        Select Case LBS(1)
            Case 2 : SetAnimLT(1, 1 - iGame.Poss, p + w, 5) : SetAnimLT(2, 1 - iGame.Poss, p + w, 9)
            Case 3 : SetAnimLT(1, 1 - iGame.Poss, p + w, 5) : SetAnimLT(2, 1 - iGame.Poss, p + w, 9) : SetAnimLT(3, 1 - iGame.Poss, p + w, 7)
            Case 4 : SetAnimLT(1, 1 - iGame.Poss, p + w, 5) : SetAnimLT(2, 1 - iGame.Poss, p + w, 9) : SetAnimLT(3, 1 - iGame.Poss, p + w, 6.5) : SetAnimLT(4, 1 - iGame.Poss, p + w, 7.5)
            Case 5 : SetAnimLT(1, 1 - iGame.Poss, p + w, 5) : SetAnimLT(2, 1 - iGame.Poss, p + w, 9) : SetAnimLT(3, 1 - iGame.Poss, p + w, 6) : SetAnimLT(4, 1 - iGame.Poss, p + w, 7) : SetAnimLT(5, 1 - iGame.Poss, p + w, 8)
        End Select


        Dim ta, tb As Single : ta = 0

        ' Flags read from the call: ta pulls the first backer half a width toward the line for
        ' calls 8 and 10. hh (calls 9 and 10) changes the rows behind a four-man line. iBack
        ' (calls 2, 13, 14) shifts the backers toward row 9. tb pulls the backers half a width up
        ' for call 12.
        If iGame.Defense.DDefense = 8 Or iGame.Defense.DDefense = 10 Then ta = -0.5
        Dim hh As Boolean = False

        If iGame.Defense.DDefense = 9 Or iGame.Defense.DDefense = 10 Then hh = True

        Dim iBack As Boolean = False : tb = 0
        Select Case iGame.Defense.DDefense  'Sam Def backer should go back in these
            Case 2, 13, 14 : iBack = True
            Case 12 : tb = -0.5
        End Select

        'Set LBS
        If iGame.Defense.DDefense = 1 Then
            ' Call 1 puts the first two backers on the line, in rows 6 and 8 behind a line of 1 or
            ' 3, or rows 4 and 10 behind a line of 2 or 4. A third or fourth backer stands 1.5
            ' widths off.
            Select Case LBS(1)
                Case 1, 3
                    Select Case LBS(2)
                        Case 1 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w, 6)
                        Case 2 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w, 6) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w, 8)
                        Case 3 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w, 6) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w, 8) : SetAnimLT(LBS(1) + 3, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 7)
                        Case 4 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w, 6) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w, 8) : SetAnimLT(LBS(1) + 3, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 6) : SetAnimLT(LBS(1) + 4, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 8)
                    End Select
                Case 2, 4
                    Select Case LBS(2)
                        Case 1 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w, 4)
                        Case 2 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w, 4) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w, 10)
                        Case 3 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w, 4) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w, 10) : SetAnimLT(LBS(1) + 3, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 7)
                        Case 4 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w, 4) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w, 10) : SetAnimLT(LBS(1) + 3, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 6) : SetAnimLT(LBS(1) + 4, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 8)
                    End Select
            End Select
        Else
            If iBack = True Then
                Select Case LBS(2)
                    Case 1 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1)) * ix, 8)
                    Case 2 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1) + ta) * ix, 7) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 9)
                    Case 3 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1) + ta) * ix, 6.5) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 7.5) : SetAnimLT(LBS(1) + 3, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 9)
                    Case 4 : SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1) + ta) * ix, 6) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 7) : SetAnimLT(LBS(1) + 3, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 8) : SetAnimLT(LBS(1) + 4, 1 - iGame.Poss, p + w + o * DLSpot(1) * ix, 9)
                End Select
            Else
                ' Other calls set the backers at DLSpot(1) depth spread over rows 5-9; hh with
                ' four linemen uses nearly the same rows as iBack.
                Select Case LBS(2)
                    Case 1
                        If hh = True And LBS(1) = 4 Then
                            SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1) + ta) * ix, 7.5)
                        Else
                            SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1) + ta + tb) * ix, 7)
                        End If
                    Case 2
                        If hh = True And LBS(1) = 4 Then
                            SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1) + ta) * ix, 7) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w + o * (DLSpot(1)) * ix, 9)
                        Else
                            SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1) + ta + tb) * ix, 6) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w + o * (DLSpot(1) + tb) * ix, 8)
                        End If
                    Case 3
                        If hh = True And LBS(1) = 4 Then
                            SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1) + ta) * ix, 6.5) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w + o * (DLSpot(1)) * ix, 7.5) : SetAnimLT(LBS(1) + 3, 1 - iGame.Poss, p + w + o * (DLSpot(1)) * ix, 9)
                        Else
                            SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1) + ta + tb) * ix, 5) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w + o * (DLSpot(1) + tb) * ix, 7) : SetAnimLT(LBS(1) + 3, 1 - iGame.Poss, p + w + o * (DLSpot(1) + tb) * ix, 9)
                        End If
                    Case 4
                        If hh = True And LBS(1) = 4 Then
                            SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1) + ta) * ix, 6) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w + o * (DLSpot(1)) * ix, 7) : SetAnimLT(LBS(1) + 3, 1 - iGame.Poss, p + w + o * (DLSpot(1)) * ix, 8) : SetAnimLT(LBS(1) + 4, 1 - iGame.Poss, p + w + o * (DLSpot(1)) * ix, 9)
                        Else
                            SetAnimLT(LBS(1) + 1, 1 - iGame.Poss, p + w + o * (DLSpot(1) + ta + tb) * ix, 5) : SetAnimLT(LBS(1) + 2, 1 - iGame.Poss, p + w + o * (DLSpot(1) + tb) * ix, 6.5) : SetAnimLT(LBS(1) + 3, 1 - iGame.Poss, p + w + o * (DLSpot(1) + tb) * ix, 7.5) : SetAnimLT(LBS(1) + 4, 1 - iGame.Poss, p + w + o * (DLSpot(1) + tb) * ix, 9)
                        End If
                End Select
            End If
        End If

        'Empty Positions
        For iW = LBS(1) + LBS(2) + 1 To 11
            ' Every slot after the backers is hidden first, and the back placements below make
            ' each placed slot visible again. Any back slot not reached therefore stays hidden, so
            ' this step must stay ahead of them.
            glAnimP(iW, 1 - iGame.Poss).Visibility = Visibility.Collapsed
        Next

        Dim bStart As Integer = LBS(1) + LBS(2) + 1
        Dim sba As Integer = 1
        ' For calls 2, 13, 14, 9 and 10, the first back plays near the backers (sba = 2), and only
        ' the next slot is placed as a safety below.
        Select Case iGame.Defense.DDefense
            Case 2, 13, 14
                sba = 2
                Select Case LBS(2)
                    Case 1 : SetAnimLT(bStart, 1 - iGame.Poss, p + w + o * (DLSpot(1)) * ix, 6)
                    Case Else : SetAnimLT(bStart, 1 - iGame.Poss, p + w + o * (DLSpot(1)) * ix, 5)
                End Select
            Case 9, 10
                sba = 2
                Select Case LBS(1)
                    Case 1, 3 : SetAnimLT(bStart, 1 - iGame.Poss, p + w, 6)
                    Case 2 : SetAnimLT(bStart, 1 - iGame.Poss, p + w, 5)
                    Case 4 : SetAnimLT(bStart, 1 - iGame.Poss, p + w + o * (DLSpot(1) - 0.5) * ix, 5.5)
                End Select


        End Select

        ''SS
        Dim lf As Single = 2
        ' lf indexes DLSpot for safety depth: 3 widths by default, 1.5 for call 1, 4.5 for calls 6
        ' and 7, and 6 for call 11, or the reduced values at YardLine 95 and beyond.
        Select Case iGame.Defense.DDefense
            Case 1 : lf = 1
            Case 6, 7 : lf = 3
            Case 11 : lf = 4
        End Select

        Dim t1 As Boolean = False
        ' t1 is set when both DC(1) and DC(2) are positive. With t1, or with DC(1) and no D2DB,
        ' the second safety moves wider: row 9 instead of 7, or 10.5 instead of 9.
        If iGame.Defense.DC(1) > 0 And iGame.Defense.DC(2) > 0 Then t1 = True
        If sba = 2 Then
            If (iGame.Defense.DC(1) > 0 And Not iGame.Defense.D2DB) Or t1 = True Then
                SetAnimLT(bStart + 1, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 9)
            Else
                SetAnimLT(bStart + 1, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 7)
            End If
        Else
            SetAnimLT(bStart, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 5)
            If (iGame.Defense.DC(1) > 0 And Not iGame.Defense.D2DB) Or t1 = True Then
                SetAnimLT(bStart + 1, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 10.5)
            Else
                SetAnimLT(bStart + 1, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 9)
            End If
        End If

        ' iL is the number of slots after bStart + 1, all placed as corners in the loop below.
        ' Example: a 4-3 front gives bStart 8 and iL 2, filling slots 10 and 11.
        Dim iL As Integer = 11 - bStart - 1
        ''CORNERS
        Dim sOut As Boolean = False
        ' sOut only matters for calls 8-10, where it follows the BLT flag and sets corners at half
        ' a width.
        Select Case iGame.Defense.DDefense
            Case 4, 5
                sOut = True
            Case 8, 9, 10
                sOut = iGame.Defense.BLT
        End Select

        Dim Crtain As Boolean = False
        ' Calls 4, 6 and 15 use the wide rows 2, 12, 3, 11, 4, at depth 0, 3 or 1.5 widths. Other
        ' calls use rows 3, 11, 4, 10, 2 at 1.5 widths unless the call changes the depth.
        Select Case iGame.Defense.DDefense
            Case 4, 6, 15
                Crtain = True
        End Select

        Dim iWC, iDC As Integer : iWC = 0 : iDC = 0
        Do
            iWC += 1
            If Crtain = True Then
                lf = 0
                Select Case iGame.Defense.DDefense
                    Case 15 : lf = 1
                    Case 6 : lf = 2
                End Select
                ' The first WRCount corners take the rows facing receivers. Further corners read
                ' their row from the code string by iWC, so here a sixth gets row 10. Example: iWC
                ' 3 reads characters 5-6, "03".
                If iWC <= WRCount Then

                    Select Case iWC
                        Case 1
                            SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 2)
                        Case 2
                            SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 12)
                        Case 3
                            SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 3)
                        Case 4
                            SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 11)
                        Case 5
                            SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 4)

                    End Select
                Else
                    iDC += 1
                    SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, Val(Mid$("021203110410", 1 + (iWC - 1) * 2, 2)))

                End If

            Else

                lf = 1
                Select Case iGame.Defense.DDefense
                    Case 8, 9, 10
                        If sOut = True Then lf = 5
                    Case 5 : lf = 5
                    Case 6, 7 : lf = 2
                    Case 11 : lf = 3
                End Select
                If iWC <= WRCount Then
                    Select Case iWC
                        Case 1
                            SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 3)
                        Case 2
                            SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 11)
                        Case 3
                            SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 4)
                        Case 4
                            SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 10)
                        Case 5
                            SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, 2)
                    End Select
                Else
                    iDC += 1
                    SetAnimLT(bStart + 1 + iWC, 1 - iGame.Poss, p + w + o * DLSpot(lf) * ix, Val(Mid$("031104100212", 1 + (iWC - 1) * 2, 2)))
                End If
            End If
        Loop Until iWC = iL
        iGame = Nothing

    End Sub
    ''' <summary>
    ''' Places marker iP of side iT: L is the left edge in pixels and T a row on a 13-row grid,
    ''' centred in that row. tm = H/13*T - H/26 - marker height/2, so row 7 centres on the canvas
    ''' middle and rows like 6.5 fall between rows. Example: 650 px canvas, 20 px marker, row 7: 350
    ''' - 25 - 10 = 315. Setting Visible is how collapsed markers return.
    ''' </summary>
    Public Sub SetAnimLT(ByVal iP As Integer, ByVal iT As Single, ByVal L As Single, ByVal T As Single, Optional ByVal TruePos As Boolean = False)
        Dim bDr As Border = glAnimP(iP, iT)

        Dim tm As Single
        If TruePos = False Then
            Select Case T
                Case 1, 2
                Case 3
                    If iT = 1 - glGame(glGlobal.RTSGame).Poss Then

                    End If


                Case 11, 12, 13

            End Select
        End If
        tm = glSeasonW.cnv_field.ActualHeight / 13 * T        '13 Field markers
        tm -= glSeasonW.cnv_field.ActualHeight / 13 / 2
        tm -= bDr.Height / 2
        If glGame(glGlobal.RTSGame).Left(glGame(glGlobal.RTSGame).Poss) = False Then
            bDr.SetValue(Canvas.LeftProperty, L * 1.00000000001)
        Else
            bDr.SetValue(Canvas.LeftProperty, L * 1.00000000001)
        End If
        bDr.SetValue(Canvas.TopProperty, tm * 1.00000000001)

        bDr.Visibility = Visibility.Visible

        bDr = Nothing
    End Sub
    ''' <summary>
    ''' Sets the label and visible text of slot iW on side iT, ignoring slots above 11 so callers
    ''' can count past 11 without a check. glAnimPos keeps the label that ShowOffFormation reads
    ''' back to place players.
    ''' </summary>
    Public Sub SetAnimPos(ByVal iW As Integer, ByVal iT As Integer, ByVal Text As String)

        If iW > 11 Then Exit Sub
        Dim txt As TextBlock = glAnimP(iW, iT).Child
        glAnimPos(iW, iT) = Text
        txt.Text = Text

    End Sub

End Module
