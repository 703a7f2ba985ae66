''' <summary>
''' Produces down-and-distance and two-point commentary for the current play of the game indexed by
''' glGlobal.RTSGame. ShowDD reads down, distance and formation flags from glGame and passes
''' conversion situations to ShowPT2. ShowPT2 keys its lines on the possessing team's margin and
''' asks fQueryPT2 whether that margin and the time left match its table. CommCLS empties the
''' commentary panel.
''' </summary>
Module Comm_Game
    Sub ShowDD()
        Dim DD As Integer
        With glGame(glGlobal.RTSGame)
            ' Distance is capped at the goal line: at YardLine 95 with 10 to go, 95 + 10 exceeds
            ' 99, so DD becomes 5 and first or second down draws 1Short.
            DD = .ToGo

            If .ToGo + .YardLine > 99 Then DD = 100 - .YardLine
            ' On a conversion attempt the down-and-distance lines are skipped, and ShowPT2 runs
            ' unless ThisPlay is 8.
            If .Play.NeedXP = True Then
                If .Play.ThisPlay <> 8 Then ShowPT2()
            ElseIf .Down = 1 Or .Down = 2 Then
                Select Case DD
                    Case 1 To 5
                        ShowComm("Other\DD", "1Short")
                    Case 6 To 10
                        ShowComm("Other\DD", "1Medium")
                    Case Else
                        ShowComm("Other\DD", "1Long")
                End Select
            ElseIf .Down = 3 Or .Down = 4 Then
                ' Third and fourth down use tighter buckets, and exactly 1 yard gets its own line.
                Select Case DD
                    Case 1
                        ShowComm("Other\DD", "31")
                    Case 2 To 4
                        ShowComm("Other\DD", "3Short")
                    Case 5 To 8
                        ShowComm("Other\DD", "3Medium")
                    Case Else
                        ShowComm("Other\DD", "3Long")
                End Select
            End If

            '###################################################################
            '####Checks Wildcat - 3TE
            If .WildCat = True Then
                ' The Wildcat and TE3 checks share the same excluded play types (5, 13, 15, 8 and
                ' 7) and switch to the 2PT variant during a conversion.
                If .Play.ThisPlay <> 5 And .Play.ThisPlay <> 13 And .Play.ThisPlay <> 15 And .Play.ThisPlay <> 8 And .Play.ThisPlay <> 7 Then
                    If .Play.NeedXP = True Then
                        ShowComm("Other\DD", "Wildcat2PT")
                    Else
                        ShowComm("Other\DD", "Wildcat")
                    End If
                End If
            End If

            If .TE3(.Poss) = True Then
                If .Play.ThisPlay <> 5 And .Play.ThisPlay <> 13 And .Play.ThisPlay <> 15 And .Play.ThisPlay <> 8 And .Play.ThisPlay <> 7 Then
                    If .Play.NeedXP = True Then
                        ShowComm("Other\DD", "3TE2PT")
                    Else
                        ShowComm("Other\DD", "3TE")
                    End If
                End If
            End If
        End With
    End Sub

    Sub ShowPT2()
        ShowComm("Other\DD", "2PT")
        Dim MH As Integer

        ' MH is the possessing team's lead before the conversion, and only the listed margins get
        ' a line: trailing by 8 gives 2PTWithinTD8, while a lead of 3 or 4 gets nothing.
        MH = glGA(glGlobal.RTSGame).Pts(0, glGame(glGlobal.RTSGame).Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - glGame(glGlobal.RTSGame).Poss)

        Select Case MH
            Case Is <= 2
                Select Case MH
                    Case -15
                        ShowComm1("Other\DD", "2PTWithin2TD")
                    Case -10
                        ShowComm1("Other\DD", "2PTWithinTD10")
                    Case -9
                        ShowComm1("Other\DD", "2PTWithinTD9")
                    Case -8
                        ShowComm1("Other\DD", "2PTWithinTD8")
                    Case -5
                        ShowComm1("Other\DD", "2PTFGBehind")
                    Case -2
                        ShowComm1("Other\DD", "2PTTie")
                    Case 1
                        ShowComm1("Other\DD", "2PtFGClear")
                    Case 2
                        ShowComm1("Other\DD", "2PtFG+Clear")
                End Select
            Case 5
                ShowComm1("Other\DD", "2PtTDClear")
            Case 12
                ShowComm1("Other\DD", "2Pt2TDClear")
        End Select

        ' Query2PT is shown only when fQueryPT2 returns False and the game is not in overtime.
        If fQueryPT2() = False And glGA(glGlobal.RTSGame).OT = False Then ShowComm1("Other\DD", "Query2PT")
    End Sub

    Sub CommCLS()
        glSeasonW.stk_comm.Children.Clear()
    End Sub

    Function fQueryPT2() As Boolean
        Dim Point_Margin As Integer, Time_Left As Integer

        ' Returns True only outside the first quarter, for a margin listed below, and only when
        ' Time_Left falls in that margin's window.
        fQueryPT2 = False

        Point_Margin = glGA(glGlobal.RTSGame).Pts(0, glGame(glGlobal.RTSGame).Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - glGame(glGlobal.RTSGame).Poss)

        If glGA(glGlobal.RTSGame).Quarter <> 1 Then
            ' Time_Left counts 150-second units to the end of regulation, with Seconds as the time
            ' left in the quarter. Quarter 4 with 300 seconds gives 2, and quarter 2 with 600
            ' gives (1800 + 600) / 150 = 16. Math.Round rounds halves to even, so 375 seconds
            ' gives 2.5 and rounds to 2.
            Time_Left = Math.Round(((900 * (4 - glGA(glGlobal.RTSGame).Quarter)) + glGame(glGlobal.RTSGame).Seconds) / 150, 0)

            If Point_Margin < -15 Or Point_Margin > 12 Then
            Else
                Select Case Point_Margin
                    Case -15
                        If Time_Left > 3 And Time_Left < 9 Then fQueryPT2 = True
                    Case -13
                        ' And binds tighter than Or, so this window is 4 to 9, or exactly 11.
                        If Time_Left > 3 And Time_Left < 10 Or Time_Left = 11 Then fQueryPT2 = True
                    Case -12
                        If Time_Left > 5 And Time_Left < 13 Then fQueryPT2 = True
                    Case -10
                        If Time_Left > 1 And Time_Left < 6 Then fQueryPT2 = True
                    Case -9
                        If Time_Left > 3 And Time_Left < 8 Or Time_Left = 9 Then fQueryPT2 = True
                    Case -5
                        If Time_Left > 1 And Time_Left < 15 Then fQueryPT2 = True
                    Case -2
                        If Time_Left < 16 Then fQueryPT2 = True
                    Case 1
                        If Time_Left > 0 And Time_Left < 8 Then fQueryPT2 = True
                    Case 2
                        If Time_Left > 5 And Time_Left < 9 Or Time_Left = 4 Or Time_Left = 10 Then fQueryPT2 = True
                    Case 5
                        If Time_Left > 0 And Time_Left < 16 Then fQueryPT2 = True
                    Case 12
                        If Time_Left > 2 And Time_Left < 14 Then fQueryPT2 = True
                End Select
            End If
        End If
    End Function
End Module
