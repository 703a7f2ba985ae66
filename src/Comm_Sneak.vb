''' <summary>
''' Chooses the commentary for a quarterback sneak from the play's yardage, then adds touchdown and
''' two-point lines. A requested fumble version is kept only when a roll from fRand(100, 2) is at or
''' below glOptions.FumbleDes. When it is kept, NoShowFumble is set and the Run\Sneak-F file
''' replaces Run\Sneak for the yardage line.
''' </summary>
Module Comm_Sneak
    Sub CommSneak(Optional ByVal sFumb As Boolean = False)
        Dim mExtra As Integer
        Dim g As c_Game = glGame(glGlobal.RTSGame)
        Dim gFumb = sFumb

        If glInternet.Connected Then
            IRN("Comm Sneak Fumble")
        End If
        If fRand(100, 2) > glOptions.FumbleDes And sFumb = True Then
            sFumb = False
        End If
        ThrowFlagOnField()
        If sFumb = True Then
            g.Play.NoShowFumble = True
        End If

        mExtra = g.ToGo

        ' Negative yards give Safety or Loss, and 0 gives 0Yards. 1 gives 1Yard and 2 to 7 give
        ' Medium, but only when the run did not score. 8 yards or more get no yardage line here.
        Select Case (g.Play.ReturnYds)
            Case Is < 0
                If g.Play.SAF Then
                    Comm_Show.ShowComm("Run\Sneak", "Safety")
                Else
                    If sFumb Then
                        Comm_Show.ShowComm("Run\Sneak-F", "Loss")
                    Else
                        Comm_Show.ShowComm("Run\Sneak", "Loss")
                    End If
                End If
            Case 0
                If sFumb Then
                    Comm_Show.ShowComm("Run\Sneak-F", "0Yards")
                Else
                    Comm_Show.ShowComm("Run\Sneak", "0Yards")
                End If
            Case 1
                If g.Play.RushTD = False Then
                    If sFumb Then
                        Comm_Show.ShowComm("Run\Sneak-F", "1Yard")
                    Else
                        Comm_Show.ShowComm("Run\Sneak", "1Yard")
                    End If
                End If
            Case 2 To 7
                If g.Play.RushTD = False Then
                    If sFumb Then
                        Comm_Show.ShowComm("Run\Sneak-F", "Medium")
                    Else
                        Comm_Show.ShowComm("Run\Sneak", "Medium")
                    End If
                End If
        End Select

        ThrowFlagOnField()
        ' The touchdown lines are skipped when this play's GAPBP record marks the score as a
        ' fumble touchdown.
        If g.Play.RushTD And glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleTD = False Then
            Comm_Touchdown(-1)
            Comm_Show.ShowComm("Run\Sneak", "TDRun")
        End If

        ' Comm_PT2 runs only while an extra point is pending and Pt2Def is 0.
        If g.Play.NeedXP And g.Play.Pt2Def = 0 Then
            Comm_PT2()
        End If
        g = Nothing
    End Sub
End Module
