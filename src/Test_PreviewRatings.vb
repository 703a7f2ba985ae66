' Writes per-team preview ratings for every qualifying season to a comma-separated test file, and
' provides a small helper that appends lines to a communication error log. For each season whose
' Pro flag is set and whose Type is below 6, OutputPreviewRatings sets glGlobal.Year, calls
' LoadSaveSeason and SetPV, and only then reads glTeamDB, glPlayersDB and glDefDB. Those shared
' lists must therefore reflect that season when the inner loops run. Each team gets a fresh
' c_Preview whose arrays hold a weight total in slot 0, a weighted rating total in slot 1 and the
' rounded average in slot 2.
Imports System.IO

Module Test_PreviewRatings
    ''' <summary>
    ''' Opens CommError.txt under glUserPath in Append mode, which creates the file if it is absent,
    ''' so each call adds one line after any earlier ones.
    ''' </summary>
    Public Sub CommError(ByVal Text As String)
        Dim CE_FS As FileStream
        Dim CE_SW As StreamWriter
        CE_FS = New FileStream(glUserPath & "CommError.txt", FileMode.Append)
        CE_SW = New StreamWriter(CE_FS)
        CE_SW.WriteLine(Text)
        CE_SW.Close()
        CE_FS.Close()
    End Sub

    Public Sub OutputPreviewRatings()
        Dim F_FS As FileStream
        Dim F_SW As StreamWriter
        Dim S As String

        ' The file must be cleared first because the stream below opens in Append mode; otherwise
        ' each run would add its rows after the previous run's.
        KillFile(glUserPath & "Test\Preview.txt")

        '--------------- Output Test File --------------
        F_FS = New FileStream(glUserPath & "Test\Preview.txt", FileMode.Append)
        F_SW = New StreamWriter(F_FS)

        ' Seasons that fail the Pro and Type checks are skipped and write nothing.
        For z As Integer = 0 To glSeasons.Count - 1 ' ----Step back in History, 0 is Current year-----
            With glSeasons(z)
                If .Pro = True And .Type < 6 Then
                    ' The year is set before LoadSaveSeason and SetPV so the team, player and
                    ' defense lists read below belong to this season; DoEvents lets the UI process
                    ' pending messages between these steps.
                    glGlobal.Year = .Name
                    LoadSaveSeason(True, False)
                    DoEvents()
                    SetPV(False)
                    ' Index 0 of glTeamDB is skipped, and team i collects only the players and
                    ' defenders whose Team field equals i.
                    For i = 1 To glTeamDB.Count - 1
                        Dim P As New c_Preview

                        ' ------ Loop thru player DB ------
                        For j = 1 To glPlayersDB.Count - 1
                            With glPlayersDB(j)
                                If .Team = i Then
                                    ' QB rating is weighted by attempts: QBs with 300 attempts at
                                    ' PVBase 80 and 100 attempts at PVBase 60 give slot 0 = 400,
                                    ' slot 1 = 30000 and an average of 75.
                                    If .QB.IsQB Then
                                        P.QB(0) += .QB.ATTS
                                        P.QB(1) += .QB.PVBase * .QB.ATTS
                                    End If
                                    ' Players with an RB position feed the RBRun and RBPass
                                    ' buckets, and everyone else with catches feeds RecPass, so a
                                    ' back's catches never land in RecPass as well.
                                    If .RB.Pos > 0 Then
                                        ' Rushing is counted only when RPGS is zero, so in seasons
                                        ' where it is set, the RBRun column gets no weight from
                                        ' this loop.
                                        If .RB.RPGS = 0 Then ' -- Older Seasons
                                            P.RBRun(0) += .RB.RPG
                                            P.RBRun(1) += .RB.PVR * .RB.RPG
                                        End If
                                        If .Rec.CPG > 0 And .Rec.CPGS = 0 Then
                                            P.RBPass(0) += .Rec.CPG
                                            P.RBPass(1) += .RB.PVRec * .Rec.CPG
                                        End If
                                    Else
                                        If .Rec.CPG > 0 And .Rec.CPGS = 0 Then
                                            P.RecPass(0) += .Rec.CPG
                                            P.RecPass(1) += .Rec.PV * .Rec.CPG
                                        End If
                                    End If
                                    ' The entry test uses field goal plus kickoff attempts, but
                                    ' the weight is field goals plus a third of extra points: 30
                                    ' FG and 45 XP give a weight of 45.
                                    If (.K.FG_Att + .K.KO_Att) <> 0 Then
                                        P.Kicker(0) += (.K.FG_Att + (.K.XP_Att / 3))
                                        P.Kicker(1) += (.K.PVBase * (.K.FG_Att + (.K.XP_Att / 3)))
                                    End If
                                    If .P.P_Att <> 0 Then
                                        P.Punter(0) += .P.P_Att
                                        P.Punter(1) += (.P.PVBase * .P.P_Att)
                                    End If
                                    If (.KR.KR_Att > 0) Then
                                        P.KR(0) += .KR.KR_Att
                                        P.KR(1) += (.KR.PVBase * .KR.KR_Att)
                                    End If
                                    If (.PR.PR_Att > 0) Then
                                        P.PR(0) += .PR.PR_Att
                                        P.PR(1) += (.PR.PVBase * .PR.PR_Att)
                                    End If
                                End If
                            End With
                        Next
                        ' ------ Loop thru Def DB ------
                        For j = 1 To glDefDB.Count - 1
                            With glDefDB(j)
                                If .Team = i Then
                                    ' Each offensive lineman counts once, so OL is a plain mean of
                                    ' PVO rather than a usage-weighted one.
                                    If (.Def.OffPos > 0 And .Def.KeyOff And (.Def.KeyPos(1) <> 0 Or .Def.KeyPos(2) <> 0)) Then
                                        P.OL(0) += 1
                                        P.OL(1) += .Def.PVO
                                    End If
                                    ' A defender qualifies when KeyPos 3, 4 or 6 is positive; the
                                    ' ElseIf chain just sets kp once.
                                    If .Def.DefPos > 0 And .Def.KeyDef Then
                                        Dim kp As Boolean = False
                                        If .Def.KeyPos(3) > 0 Then
                                            kp = True
                                        ElseIf .Def.KeyPos(4) > 0 Then
                                            kp = True
                                        ElseIf .Def.KeyPos(6) > 0 Then
                                            kp = True
                                        End If
                                        If kp Then
                                            ' DefPos 15 to 17 maps to DL, 18 to 20 to LB and 21 to
                                            ' 27 to DB; any other value adds nothing.
                                            Select Case .Def.DefPos
                                                Case 15 To 17
                                                    P.DL(0) += 1
                                                    P.DL(1) += .Def.PVD
                                                Case 18 To 20
                                                    P.LB(0) += 1
                                                    P.LB(1) += .Def.PVD
                                                Case 21 To 27
                                                    P.DB(0) += 1
                                                    P.DB(1) += .Def.PVD
                                            End Select
                                        End If

                                    End If
                                End If
                            End With
                        Next
                        ' ------ Set Weighted Average --------
                        If P.QB(0) > 0 Then P.QB(2) = CInt(P.QB(1) / P.QB(0))
                        If P.RBRun(0) > 0 Then P.RBRun(2) = CInt(P.RBRun(1) / P.RBRun(0))
                        If P.RBPass(0) > 0 Then P.RBPass(2) = CInt(P.RBPass(1) / P.RBPass(0))
                        If P.RecPass(0) > 0 Then P.RecPass(2) = CInt(P.RecPass(1) / P.RecPass(0))
                        If P.Kicker(0) > 0 Then P.Kicker(2) = CInt(P.Kicker(1) / P.Kicker(0))
                        If P.Punter(0) > 0 Then P.Punter(2) = CInt(P.Punter(1) / P.Punter(0))
                        If P.KR(0) > 0 Then P.KR(2) = CInt(P.KR(1) / P.KR(0))
                        If P.PR(0) > 0 Then P.PR(2) = CInt(P.PR(1) / P.PR(0))
                        If P.OL(0) > 0 Then P.OL(2) = CInt(P.OL(1) / P.OL(0))
                        If P.DL(0) > 0 Then P.DL(2) = CInt(P.DL(1) / P.DL(0))
                        If P.LB(0) > 0 Then P.LB(2) = CInt(P.LB(1) / P.LB(0))
                        If P.DB(0) > 0 Then P.DB(2) = CInt(P.DB(1) / P.DB(0))

                        ' Each row has 14 fields: year, AKA, then the twelve averages in the order
                        ' QB, RB run, RB pass, receivers, kicker, punter, KR, PR, OL, DL, LB, DB.
                        S = glTeamDB(i).Year & "," & glTeamDB(i).AKA
                        S = S & "," & CStr(P.QB(2))
                        S = S & "," & CStr(P.RBRun(2))
                        S = S & "," & CStr(P.RBPass(2))
                        S = S & "," & CStr(P.RecPass(2))
                        S = S & "," & CStr(P.Kicker(2))
                        S = S & "," & CStr(P.Punter(2))
                        S = S & "," & CStr(P.KR(2))
                        S = S & "," & CStr(P.PR(2))
                        S = S & "," & CStr(P.OL(2))
                        S = S & "," & CStr(P.DL(2))
                        S = S & "," & CStr(P.LB(2))
                        S = S & "," & CStr(P.DB(2))
                        F_SW.WriteLine(S)

                    Next
                End If
            End With
        Next

        F_SW.Close()
        F_FS.Close()
    End Sub
End Module
