' Draws glGlobal.Team's play-calling counts into a new grid in dp_TeamStuff. Pass A = 0 shows the
' team's own calls and pass A = 1 shows the "By Opponents" counts. Each pass stacks an offensive
' table and then a defensive table. In each table, situations are rows and play types are columns,
' with a totals row below. XX tracks the next free row: each table takes 21 rows (caption, header,
' 17 situations, totals, gap), so the two passes fill rows 0-83 of the 85-row grid.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Module Display_TeamPlayCalling
#Region "TeamStuff"
    Public Sub ShowTeamPlayCalling()
        Mouse.OverrideCursor = Cursors.Wait
        With glSeasonW.dp_TeamStuff
            .Children.Clear()
            Dim Bor1 As New Grid
            ' 85 rows by 21 equal columns; AddGridTB's first position argument is the row and the
            ' second is the column.
            SetGrid(Bor1, 85, 21, glSeasonW.ActualHeight / 45, "111111111111111111111")
            Bor1.Background = GetSkinBrushTBD()
            Bor1.Background.Opacity = 0.6
            Bor1.Margin = New Thickness(GetThickness(8))
            glSeasonW.dp_TeamStuff.Children.Add(Bor1)

            Dim XX As Integer = 0
            For A = 0 To 1
                Dim TTT As String = Trim(glTeamDB(glGlobal.Team).AKA) & " Offensive Play-Calling"  'caption
                If A = 1 Then TTT = Trim(glTeamDB(glGlobal.Team).AKA) & " Offensive Play-Calling - By Opponents"  'caption
                AddGridTB(Bor1, TTT, glGlobal.hbrush, XX, 0, "CB", 16, 1, 20, "", "", 0, 0, 0)
                XX += 1
                ' Seventeen situation labels, one per row; q indexes them from 1.
                Dim XA() As String = Split("1:1-9*1:10*1:11-19*1:20+*1:In10*1:In5*2:1-6*2:7-10*2:11+*2:In10*2:In5*3:1*3:2-3*3:4-7*3:8-19*3:20+*3:In20", "*")
                With glTeamDB(glGlobal.Team).PlayCalling
                    For q = 1 To 17
                        AddGridTB(Bor1, XA(q - 1), glGlobal.hbrush, XX + q, 0, "BL", 16, 1, 1, "", "", 0, 0, 0)
                        ' Index 0 in the play-type slot holds each situation's total, which goes
                        ' in column 1 and is left blank when zero.
                        If .Call_Off(q, 0, 0, A) > 0 Then
                            AddGridTB(Bor1, Format(.Call_Off(q, 0, 0, A), ""), glGlobal.fBrush, XX + q, 1, "R", 16, 1, 1, "", "", 0, 0, 0)
                        End If
                    Next q
                    XA = Split("SYD*RUN*DRW*QBR*SCR*SN*EAR*SC*S*MS*M*ML*L*SCK*PA*OTH", "*")
                    For q = 1 To 16
                        AddGridTB(Bor1, XA(q - 1), glGlobal.hbrush, XX, 1 + q, "BR", 16, 1, 1, "", "", 0, 0, 0)
                    Next
                    For q = 1 To 17
                        For W = 1 To 16
                            ' Cells with a zero count show "-" rather than staying blank.
                            If .Call_Off(q, W, 0, A) = 0 Then
                                TTT = "-"
                            Else
                                TTT = Format(.Call_Off(q, W, 0, A), "")
                            End If
                            AddGridTB(Bor1, TTT, glGlobal.fBrush, XX + q, 1 + W, "R", 16, 1, 1, "", "", 0, 0, 0)
                        Next
                    Next q
                    XX += 18
                    For q = 1 To 16
                        ' Situation index 0 holds the play-type totals, written on the totals row
                        ' at XX.
                        If .Call_Off(0, q, 0, A) = 0 Then
                            TTT = "-"
                        Else
                            TTT = Format(.Call_Off(0, q, 0, A), "")
                        End If
                        AddGridTB(Bor1, TTT, glGlobal.hbrush, XX, 1 + q, "BR", 16, 1, 1, "", "", 0, 0, 0)
                    Next
                    XX += 2
                    ' CD builds defensive situation totals by summing play types 0-13 only, with
                    ' column 0 for the own pass and column 1 for the opponent pass; CD(q, A) then
                    ' picks the current pass.
                    Dim CD(17, 1) As Integer     'play count vs different downs
                    For Q = 1 To 17
                        For W = 0 To 13
                            CD(Q, 0) += .Call_Def(Q, W, 0)
                            CD(Q, 1) += .Call_Def(Q, W, 1)
                        Next
                    Next
                    TTT = Trim(glTeamDB(glGlobal.Team).AKA) & " Defensive Play-Calling"  'caption
                    If A = 1 Then TTT = Trim(glTeamDB(glGlobal.Team).AKA) & " Defensive Play-Calling - By Opponents"  'caption
                    AddGridTB(Bor1, TTT, glGlobal.hbrush, XX, 0, "CB", 16, 1, 20, "", "", 0, 0, 0)
                    XX += 1
                    XA = Split("1:1-9*1:10*1:11-19*1:20+*1:In10*1:In5*2:1-6*2:7-10*2:11+*2:In10*2:In5*3:1*3:2-3*3:4-7*3:8-19*3:20+*3:In20", "*")
                    For q = 1 To 17
                        AddGridTB(Bor1, XA(q - 1), glGlobal.hbrush, XX + q, 0, "BL", 16, 1, 1, "", "", 0, 0, 0)
                        If CD(q, A) > 0 Then
                            AddGridTB(Bor1, Format(CD(q, A), ""), glGlobal.fBrush, XX + q, 1, "R", 16, 1, 1, "", "", 0, 0, 0)
                        End If
                    Next q
                    ' The defence has 19 play-type labels, so it uses columns 2-20; Call_Def
                    ' indexes play types from 0, hence W - 1.
                    XA = Split("SY*RUN*RNB*AP*APT*BLB*BFS*BAL*B&R*STM*SFM*STZ*SFZ*PRV*RK*PK*DC*2DC*xDB", "*")
                    For q = 1 To 19
                        AddGridTB(Bor1, XA(q - 1), glGlobal.hbrush, XX, 1 + q, "BR", 16, 1, 1, "", "", 0, 0, 0)
                    Next
                    For q = 1 To 17
                        For W = 1 To 14
                            If .Call_Def(q, W - 1, A) = 0 Then
                                TTT = "-"
                            Else
                                TTT = Format(.Call_Def(q, W - 1, A), "")
                            End If
                            AddGridTB(Bor1, TTT, glGlobal.fBrush, XX + q, 1 + W, "R", 16, 1, 1, "", "", 0, 0, 0)
                        Next
                    Next q
                    XX += 18
                    For q = 1 To 14
                        If .Call_Def(0, q - 1, A) = 0 Then
                            TTT = "-"
                        Else
                            TTT = Format(.Call_Def(0, q - 1, A), "")
                        End If
                        AddGridTB(Bor1, TTT, glGlobal.hbrush, XX, 1 + q, "BR", 16, 1, 1, "", "", 0, 0, 0)
                    Next
                    For q = 1 To 17
                        ' Play types 15-19 are written after XX has moved to the totals row, so XX
                        ' - 18 + q brings them back to the same situation rows as the first 14
                        ' types.
                        For W = 15 To 19
                            If .Call_Def(q, W - 1, A) = 0 Then
                                TTT = "-"
                            Else
                                TTT = Format(.Call_Def(q, W - 1, A), "")
                            End If
                            AddGridTB(Bor1, TTT, glGlobal.fBrush, XX - 18 + q, 1 + W, "R", 16, 1, 1, "", "", 0, 0, 0)
                        Next
                    Next q
                    ' Totals for types 15-19 finish the totals row, so all 19 defensive columns
                    ' have a total.
                    For q = 15 To 19
                        If .Call_Def(0, q - 1, A) = 0 Then
                            TTT = "-"
                        Else
                            TTT = Format(.Call_Def(0, q - 1, A), "")
                        End If
                        AddGridTB(Bor1, TTT, glGlobal.hbrush, XX, 1 + q, "BR", 16, 1, 1, "", "", 0, 0, 0)
                    Next
                    ' Skips the gap row, so the next pass's caption starts at row 42.
                    XX += 2
                End With
            Next A
        End With
        Mouse.OverrideCursor = Nothing
    End Sub
#End Region
End Module
