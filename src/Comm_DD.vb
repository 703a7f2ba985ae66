''' <summary>
''' Picks down-and-distance commentary keys from glGame(glGlobal.RTSGame) and its glGA quarter data.
''' ShowDDEnd buckets the distance by down, capping it at the goal line, and refines fourth and one
''' by quarter, Seconds, GetSituation and field position. CommDown1st and CommDown choose a line
''' from the play's OriginalDown and the Flag of the last GAPBP entry, so both expect GAPBP to hold
''' at least one entry.
''' </summary>
Module Comm_DD

    Sub ShowDDEnd()

        Dim ToGo As Integer
        With glGame(glGlobal.RTSGame)
            ToGo = .ToGo
            ' Distance is capped at the goal line: YardLine 95 with ToGo 10 gives 5, because ToGo
            ' plus YardLine above 99 puts the marker past 100.
            If .ToGo + .YardLine > 99 Then ToGo = 100 - .YardLine
            ' Downs other than 1 to 4 get no line.
            Select Case .Down
                Case 1, 2
                    Select Case ToGo
                        Case 1 To 5
                            ShowComm("Other\DD", "1ShortEND", "", False, False)
                        Case 6 To 10
                            ShowComm("Other\DD", "1MediumEND", "", False, False)
                        ' Case Else takes distances over 10 and any of zero or less.
                        Case Else
                            ShowComm("Other\DD", "1LongEND", "", False, False)
                    End Select
                Case 3
                    Select Case ToGo
                        Case 1
                            ShowComm("Other\DD", "31END", "", False, False)
                        Case 2 To 4
                            ShowComm("Other\DD", "3ShortEND", "", False, False)
                        Case 5 To 8
                            ShowComm("Other\DD", "3MediumEND", "", False, False)
                        Case Else
                            ShowComm("Other\DD", "3LongEND", "", False, False)
                    End Select
                Case 4
                    Select Case ToGo
                        Case 1
                            ' Fourth and one uses a GO key only in quarter 1 or 3, in quarter 2
                            ' with Seconds above 120, or after quarter 3 with Seconds above 120
                            ' and GetSituation below -1, and then only beyond the 40; Poss 1 picks
                            ' the HOME variant.
                            If glGA(glGlobal.RTSGame).Quarter = 1 Or
                                glGA(glGlobal.RTSGame).Quarter = 3 Or
                                (glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds > 120) Or
                                (glGA(glGlobal.RTSGame).Quarter > 3 And .Seconds > 120 And GetSituation() < -1) Then
                                If .YardLine > 40 Then
                                    If .Poss = 1 Then
                                        ShowComm("Other\DD", "41ENDGOHOME", "", False, False)
                                    Else
                                        ShowComm("Other\DD", "41ENDGO", "", False, False)
                                    End If
                                Else
                                    ShowComm("Other\DD", "41END", "", False, False)
                                End If
                            Else
                                ShowComm("Other\DD", "41END", "", False, False)
                            End If
                        Case 2 To 4
                            ShowComm("Other\DD", "4ShortEND", "", False, False)
                        Case 5 To 8
                            ShowComm("Other\DD", "4MediumEND", "", False, False)
                        Case Else
                            ShowComm("Other\DD", "4LongEND", "", False, False)
                    End Select
            End Select
        End With
    End Sub

    Sub CommDown1st()
        If glGame(glGlobal.RTSGame).Play.OriginalDown = 4 And glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Flag = False Then
            If glGame(glGlobal.RTSGame).Play.TD Then
                ShowComm("Other\Down", "4thDownTD", "", False, False)
            Else
                ShowComm("Other\Down", "4thDown", "", False, False)
            End If
        Else
            ShowComm("Other\Down", "D1Goal", "", False, False)
        End If
    End Sub

    Sub CommDown()
        With glGame(glGlobal.RTSGame)
            ' The Flag test keeps a flagged play from getting the fourth or third down lines; it
            ' falls through to D1.
            If .Play.OriginalDown = 4 And glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Flag = False Then
                If .Play.TD Then
                    ShowComm1("Other\Down", "4thDownTD", "", "", "", False, "")
                Else
                    ShowComm("Other\Down", "4thDown", "", False, False)
                End If
            ElseIf .Play.OriginalDown = 3 And glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Flag = False Then
                Dim Diff As Integer
                ' Diff is how far the gain went past the distance. Example: OriginalToGo 2 and
                ' ReturnYds 4 give Diff 2 and 3rdShortJust, while ReturnYds 5 gives 3 and, with
                ' OriginalToGo under 10, D1.
                Diff = .Play.ReturnYds - .Play.OriginalToGo
                '1 Score on 3rd down.
                If .Play.TD Then
                    ShowComm1("Other\Down", "3rdDownTD", "", "", "", False, "")
                ElseIf .Play.OriginalToGo < 3 And Diff <= 2 Then
                    ShowComm("Other\Down", "3rdShortJust", "", False, False)
                ElseIf .Play.OriginalToGo > 9 Then
                    ShowComm("Other\Down", "3rdLong", "", False, False)
                Else
                    ShowComm("Other\Down", "D1", "", False, False)
                End If
            Else
                ShowComm("Other\Down", "D1", "", False, False)
            End If
        End With
    End Sub
End Module
