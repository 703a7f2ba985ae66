''' <summary>
''' Resolves an UP kickoff roll for the current game: it flags the current play-by-play entry, rolls
''' the dice, records the first die, and maps it to the game's UP value.
''' </summary>
Module UP_Kickoff

    Public Function fUPKickOff() As Boolean
        Dim Temp As Boolean = False
        With glGame(glGlobal.RTSGame)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = True
            glGlobal.RollDiceTitle = "UP-KO"
            RollDice()
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UPNO = .Dice(1)
            ' Rolls of 61 to 95 and 100 set UP to 3 to 6 or 8; rolls of 1 to 60 and 96 to 99 leave
            ' it unchanged, and the function always returns False.
            Select Case .Dice(1)
                Case 1 To 40
                Case 41 To 60
                Case 61 To 70
                    .UP = 3
                Case 71 To 80
                    .UP = 4
                Case 81 To 90
                    .UP = 5
                Case 91 To 95
                    .UP = 6
                Case 96 To 99
                Case 100
                    .UP = 8
            End Select
        End With
        Return Temp
    End Function

End Module
