''' <summary>
''' Builds preview ratings for both sides of the current game by pooling player values by role and
''' grading each pool. For each side, every player from index 1 up who is not flagged InjNew_Inj
''' adds to that side's Preview arrays. In those arrays, slot 0 holds the total weight and slot 1
''' the weighted value sum. After the roster pass, each pool with nonzero weight gets its rounded
''' average in slot 2 and a 1 to 10 grade in slot 3, taken from its own column of glTables.Profile.
''' Nothing here resets slots 0 and 1, so they must start at zero for the averages to reflect only
''' this roster.
''' </summary>
Module Game_Preview
    Public Sub GetGamePreviewRatings()


        Dim h As Integer
        Dim j As Integer
        Dim Rec As Integer
        Dim t As Integer
        Dim g As c_Game = glGame(glGlobal.RTSGame)
        Dim pls As c_PlayerStats
        ' x runs over the two sides. Each side's pools are filled and then graded before the next
        ' side starts.
        For x = 0 To 1
            ' The loop starts at 1, so the entry at index 0 never contributes, and a list with one
            ' entry or fewer adds nothing.
            For i = 1 To g.Players(x).Players.Count - 1
                pls = g.Players(x).Players(i)
                ' Players flagged InjNew_Inj are skipped entirely. If the designated QB, kicker or
                ' punter is flagged, that pool keeps zero weight and is not graded.
                If pls.InjNew_Inj = False Then

                    'QB
                    If i = g.QB(x) Then
                        g.Preview(x).QB(0) += 1
                        g.Preview(x).QB(1) += pls.QB.PVBase
                    End If
                    'RUN RB
                    If pls.RB.Pos > 0 Then
                        t = pls.RB.PVR
                        ' The run pool is weighted by RPG and counts only when RPGS is zero. For
                        ' example, backs with RPG 10 at PVR 60 and RPG 5 at PVR 90 give weight 15
                        ' and sum 1050, an average of 70.
                        If pls.RB.RPGS = 0 Then
                            g.Preview(x).RBRun(0) += pls.RB.RPG
                            g.Preview(x).RBRun(1) += t * pls.RB.RPG
                        End If
                        ' Catches use CPG as the weight and count only when CPG is positive and
                        ' CPGS is zero.
                        If pls.Rec.CPG > 0 And pls.Rec.CPGS = 0 Then
                            g.Preview(x).RBPass(0) += pls.Rec.CPG
                            g.Preview(x).RBPass(1) += pls.RB.PVRec * pls.Rec.CPG
                        End If
                    Else
                        If pls.Rec.CPG > 0 And pls.Rec.CPGS = 0 Then
                            g.Preview(x).RecPass(0) += pls.Rec.CPG
                            g.Preview(x).RecPass(1) += pls.Rec.PV * pls.Rec.CPG
                        End If
                    End If
                    'Kicker
                    If i = g.Kick(x) Then
                        g.Preview(x).Kicker(0) += 1
                        g.Preview(x).Kicker(1) += pls.K.PVBase
                    End If
                    'Punter
                    If i = g.Punt(x) Then
                        g.Preview(x).Punter(0) += 1
                        g.Preview(x).Punter(1) += pls.P.PVBase
                    End If
                    'KR
                    If pls.KR.KR_Att > 0 Then
                        g.Preview(x).KR(0) += pls.KR.KR_Att
                        g.Preview(x).KR(1) += pls.KR.PVBase * pls.KR.KR_Att
                    End If
                    'PR
                    If pls.PR.PR_Att > 0 Then
                        g.Preview(x).PR(0) += pls.PR.PR_Att
                        g.Preview(x).PR(1) += pls.PR.PVBase * pls.PR.PR_Att
                    End If
                    'OL
                    If pls.Def.OffPos > 0 And pls.Def.KeyOff = True Then
                        If pls.Def.KeyPos(1) <> 0 Or pls.Def.KeyPos(2) <> 0 Then
                            g.Preview(x).OL(0) += 1
                            g.Preview(x).OL(1) += pls.Def.PVO
                        End If
                    End If

                    'DL
                    If pls.Def.DefPos > 0 And pls.Def.KeyDef = True Then
                        ' bl becomes True when any of KeyPos 3, 4 or 6 is positive.
                        Dim bl As Boolean = False
                        If pls.Def.KeyPos(3) > 0 Then bl = True
                        If pls.Def.KeyPos(4) > 0 Then bl = True
                        If pls.Def.KeyPos(6) > 0 Then bl = True
                        If bl = True Then
                            ' DefPos picks the pool: 15 to 17 for DL, 18 to 20 for LB, and 21 to
                            ' 27 for DB. Any other value adds nothing even when bl is set.
                            Select Case pls.Def.DefPos
                                Case 15 To 17
                                    g.Preview(x).DL(0) += 1
                                    g.Preview(x).DL(1) += pls.Def.PVD
                                Case 18 To 20
                                    g.Preview(x).LB(0) += 1
                                    g.Preview(x).LB(1) += pls.Def.PVD
                                Case 21 To 27
                                    g.Preview(x).DB(0) += 1
                                    g.Preview(x).DB(1) += pls.Def.PVD
                            End Select
                        End If
                    End If

                End If
            Next

            ' Every pool below is graded the same way. A pool with zero weight is skipped, which
            ' avoids dividing by zero and leaves its slots 2 and 3 untouched. Otherwise the
            ' average is stored after CInt's banker's rounding (70.5 becomes 70, 71.5 becomes 72),
            ' and then Profile rows 1 to 9 are scanned in the pool's column.
            If g.Preview(x).QB(0) > 0 Then
                g.Preview(x).QB(2) = CInt(g.Preview(x).QB(1) / g.Preview(x).QB(0))
                g.Preview(x).QB(3) = 1
                ' The first row whose threshold the average strictly exceeds sets the grade to 11
                ' - j. Beating row 1 gives 10, and first beating row 9 gives 2. Exceeding no row
                ' keeps the default of 1, and an average equal to a threshold moves on to the next
                ' row.
                For j = 1 To 9
                    If g.Preview(x).QB(2) > glTables.Profile(j, 1) Then
                        g.Preview(x).QB(3) = 11 - j
                        Exit For
                    End If
                Next
            End If

            ' Column 2 grades the run pool. Each later block uses the next column, 3 through 12,
            ' in the order RBPass, RecPass, Kicker, Punter, KR, PR, OL, DL, LB, DB.
            If g.Preview(x).RBRun(0) > 0 Then
                g.Preview(x).RBRun(2) = CInt(g.Preview(x).RBRun(1) / g.Preview(x).RBRun(0))
                g.Preview(x).RBRun(3) = 1
                For j = 1 To 9
                    If g.Preview(x).RBRun(2) > glTables.Profile(j, 2) Then
                        g.Preview(x).RBRun(3) = 11 - j
                        Exit For
                    End If
                Next
            End If

            If g.Preview(x).RBPass(0) > 0 Then
                g.Preview(x).RBPass(2) = CInt(g.Preview(x).RBPass(1) / g.Preview(x).RBPass(0))
                g.Preview(x).RBPass(3) = 1
                For j = 1 To 9
                    If g.Preview(x).RBPass(2) > glTables.Profile(j, 3) Then
                        g.Preview(x).RBPass(3) = 11 - j
                        Exit For
                    End If
                Next
            End If

            If g.Preview(x).RecPass(0) > 0 Then
                g.Preview(x).RecPass(2) = CInt(g.Preview(x).RecPass(1) / g.Preview(x).RecPass(0))
                g.Preview(x).RecPass(3) = 1
                For j = 1 To 9
                    If g.Preview(x).RecPass(2) > glTables.Profile(j, 4) Then
                        g.Preview(x).RecPass(3) = 11 - j
                        Exit For
                    End If
                Next
            End If

            If g.Preview(x).Kicker(0) > 0 Then
                g.Preview(x).Kicker(2) = CInt(g.Preview(x).Kicker(1) / g.Preview(x).Kicker(0))
                g.Preview(x).Kicker(3) = 1
                For j = 1 To 9
                    If g.Preview(x).Kicker(2) > glTables.Profile(j, 5) Then
                        g.Preview(x).Kicker(3) = 11 - j
                        Exit For
                    End If
                Next
            End If

            If g.Preview(x).Punter(0) > 0 Then
                g.Preview(x).Punter(2) = CInt(g.Preview(x).Punter(1) / g.Preview(x).Punter(0))
                g.Preview(x).Punter(3) = 1
                For j = 1 To 9
                    If g.Preview(x).Punter(2) > glTables.Profile(j, 6) Then
                        g.Preview(x).Punter(3) = 11 - j
                        Exit For
                    End If
                Next
            End If

            If g.Preview(x).KR(0) > 0 Then
                g.Preview(x).KR(2) = CInt(g.Preview(x).KR(1) / g.Preview(x).KR(0))
                g.Preview(x).KR(3) = 1
                For j = 1 To 9
                    If g.Preview(x).KR(2) > glTables.Profile(j, 7) Then
                        g.Preview(x).KR(3) = 11 - j
                        Exit For
                    End If
                Next
            End If

            If g.Preview(x).PR(0) > 0 Then
                g.Preview(x).PR(2) = CInt(g.Preview(x).PR(1) / g.Preview(x).PR(0))
                g.Preview(x).PR(3) = 1
                For j = 1 To 9
                    If g.Preview(x).PR(2) > glTables.Profile(j, 8) Then
                        g.Preview(x).PR(3) = 11 - j
                        Exit For
                    End If
                Next
            End If

            ' The OL average is a plain mean of PVO because each lineman has weight 1. For
            ' example, PVO 60, 70 and 80 give 70.
            If g.Preview(x).OL(0) > 0 Then
                g.Preview(x).OL(2) = CInt(g.Preview(x).OL(1) / g.Preview(x).OL(0))
                g.Preview(x).OL(3) = 1
                For j = 1 To 9
                    If g.Preview(x).OL(2) > glTables.Profile(j, 9) Then
                        g.Preview(x).OL(3) = 11 - j
                        Exit For
                    End If
                Next
            End If

            ' DL, LB and DB share the same bl filter but are graded against separate columns 10,
            ' 11 and 12.
            If g.Preview(x).DL(0) > 0 Then
                g.Preview(x).DL(2) = CInt(g.Preview(x).DL(1) / g.Preview(x).DL(0))
                g.Preview(x).DL(3) = 1
                For j = 1 To 9
                    If g.Preview(x).DL(2) > glTables.Profile(j, 10) Then
                        g.Preview(x).DL(3) = 11 - j
                        Exit For
                    End If
                Next
            End If

            If g.Preview(x).LB(0) > 0 Then
                g.Preview(x).LB(2) = CInt(g.Preview(x).LB(1) / g.Preview(x).LB(0))
                g.Preview(x).LB(3) = 1
                For j = 1 To 9
                    If g.Preview(x).LB(2) > glTables.Profile(j, 11) Then
                        g.Preview(x).LB(3) = 11 - j
                        Exit For
                    End If
                Next
            End If

            If g.Preview(x).DB(0) > 0 Then
                g.Preview(x).DB(2) = CInt(g.Preview(x).DB(1) / g.Preview(x).DB(0))
                g.Preview(x).DB(3) = 1
                For j = 1 To 9
                    If g.Preview(x).DB(2) > glTables.Profile(j, 12) Then
                        g.Preview(x).DB(3) = 11 - j
                        Exit For
                    End If
                Next
            End If
        Next

        g = Nothing
    End Sub

End Module
