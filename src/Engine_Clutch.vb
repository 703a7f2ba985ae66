''' <summary>
''' Returns an intensity adjustment for team sT that is 0 unless Clutch is set. Otherwise its size
''' is 1, 2 or 3 for a ClutchDiff of 2–5, 6–9 or above 9, and 0 below 2. It is negative when the
''' other team (1 - sT) is ClutchTeam and positive otherwise, e.g. a ClutchDiff of 7 gives -2 or +2.
''' </summary>
Module Engine_Clutch


    Public Function fGetINTCGF(sT As Integer) As Integer
        '- Get impact for intensity based on whether it's the clutch team or not
        Dim iReturn As Integer = 0

        With glGame(glGlobal.RTSGame)

            If .Clutch Then
                If 1 - sT = .ClutchTeam Then
                    Select Case .ClutchDiff
                        Case 2 To 5
                            iReturn = -1
                        Case 6 To 9
                            iReturn = -2
                        Case Is > 9
                            iReturn = -3
                    End Select
                Else
                    Select Case .ClutchDiff
                        Case 2 To 5
                            iReturn = 1
                        Case 6 To 9
                            iReturn = 2
                        Case Is > 9
                            iReturn = 3
                    End Select
                End If
            End If

        End With

        Return iReturn

    End Function

End Module
