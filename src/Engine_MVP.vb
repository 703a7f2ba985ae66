''' <summary>
''' ClearMVP zeroes the current game's Last* MVP markers, clears both flags and resets MVPStats(25).
''' </summary>
Module Engine_MVP
    Public Sub ClearMVP()

        With glGA(glGlobal.RTSGame).MVP
            .LastFG = 0
            .LastQB = 0
            .LastSAF = 0
            .LastTD = 0

            .LastDef = False
            .LastST = False
            .MVPStats(25) = 0

        End With

    End Sub

End Module
