''' <summary>
''' Recounts each offensive and defensive player's injured games for the season from Injured slots 1
''' to 20, resetting every count to zero first.
''' </summary>
Module Injury_Recalc

    Public Sub RecalcInjuries()
        Dim PlayersDBCount As Integer
        Dim PlayerCount As Integer
        For PlayersDBCount = 1 To glPlayersDB.Count - 1 'loop for game check
            With glPlayersDB(PlayersDBCount)
                .InjThisSeason = 0
                For PlayerCount = 1 To 20
                    ' A slot counts only when it is neither 0 (no injury) nor -1, the
                    ' starting-game mark that SetStartingQBs writes.
                    If .Injured(PlayerCount) <> 0 And .Injured(PlayerCount) <> -1 Then .InjThisSeason += 1
                Next
            End With
        Next
        For PlayersDBCount = 1 To glDefDB.Count - 1 'loop for game check
            With glDefDB(PlayersDBCount)
                .InjThisSeason = 0
                For PlayerCount = 1 To 20
                    If .Injured(PlayerCount) <> 0 And .Injured(PlayerCount) <> -1 Then .InjThisSeason += 1
                Next
            End With
        Next

    End Sub

End Module
