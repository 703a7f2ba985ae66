''' <summary>
''' Keeps the season's top-20 lists of longest plays, one column of glBestPlays per category.
''' UpdateBestPlays walks the current game's play-by-play from index 1, skips plays marked NoPlay,
''' and passes each play by its code to the matching updater. Each updater compares the play against
''' row 20, the shortest entry kept, overwrites that row when the play is longer, and calls
''' SortBestPlays to move it up to its rank. Rows 1 to 20 therefore stay in descending order of
''' yards, with row 1 the longest.
''' </summary>
Module Archive_BestPlays
    Public Sub UpdateBestPlays()
        Dim i As Integer

        For i = 1 To glGA(glGlobal.RTSGame).GAPBP.Count - 1
            With glGA(glGlobal.RTSGame).GAPBP(i)
                If Not .NoPlay Then
                    Select Case .Play
                        ' Play codes not listed in any case, like those in the last case, add
                        ' nothing to any list.
                        Case 2, 28, 32
                            Call UpdateBestPasses(glGA(glGlobal.RTSGame).GAPBP(i))
                        Case 1, 6, 11, 17, 30, 34
                            Call UpdateBestRuns(glGA(glGlobal.RTSGame).GAPBP(i))
                        Case 14, 15
                            Call UpdateBestKOR(glGA(glGlobal.RTSGame).GAPBP(i))
                        Case 7
                            Call UpdateBestFG(glGA(glGlobal.RTSGame).GAPBP(i))
                        Case 4, 31, 35
                            Call UpdateBestInt(glGA(glGlobal.RTSGame).GAPBP(i))
                        ' Each of these codes is tried against both column 4 and column 6.
                        Case 9, 22, 38
                            Call UpdateBestPunt(glGA(glGlobal.RTSGame).GAPBP(i))
                            Call UpdateBestPR(glGA(glGlobal.RTSGame).GAPBP(i))
                        Case 3, 5, 8, 10, 12, 13, 16, 29, 33, 36, 37
                            'no best play kept for these plays
                    End Select
                End If
            End With
        Next
    End Sub

    Public Sub UpdateBestFG(ByVal PBP As c_PBP)
        Dim iYds As Integer = PBP.FGLength

        ' Only made kicks count, and a tie with row 20 does not enter because the test is strictly
        ' greater.
        If iYds > glBestPlays(20, 3).Yds And PBP.Good Then
            glBestPlays(20, 3).Yds = iYds
            glBestPlays(20, 3).Game = glGA(glGlobal.RTSGame).id
            glBestPlays(20, 3).Team = PBP.Team
            glBestPlays(20, 3).PassLength = 0
            glBestPlays(20, 3).QB = 0
            glBestPlays(20, 3).Player = PBP.Player
            glBestPlays(20, 3).TD = False
            Call SortBestPlays(3)
        End If
    End Sub

    Public Sub UpdateBestPunt(ByVal PBP As c_PBP)
        Dim iYds As Integer = PBP.Yards

        If iYds > glBestPlays(20, 4).Yds Then
            glBestPlays(20, 4).Yds = iYds
            glBestPlays(20, 4).Game = glGA(glGlobal.RTSGame).id
            glBestPlays(20, 4).Team = PBP.Team
            glBestPlays(20, 4).PassLength = 0
            glBestPlays(20, 4).QB = 0
            glBestPlays(20, 4).Player = PBP.Player
            glBestPlays(20, 4).TD = False
            Call SortBestPlays(4)
        End If
    End Sub

    Public Sub UpdateBestKOR(ByVal PBP As c_PBP)
        Dim iYds As Integer = PBP.ProperReturn

        If iYds > glBestPlays(20, 5).Yds Then
            glBestPlays(20, 5).Yds = iYds
            glBestPlays(20, 5).Game = glGA(glGlobal.RTSGame).id
            ' The returner's side is the opposite of the play's Team, so 1 - Team flips 0 and 1.
            glBestPlays(20, 5).Team = 1 - PBP.Team
            glBestPlays(20, 5).PassLength = 0
            glBestPlays(20, 5).QB = 0
            glBestPlays(20, 5).Player = PBP.ReturnedBy
            glBestPlays(20, 5).TD = PBP.ReturnTD
            Call SortBestPlays(5)
        End If
    End Sub

    Public Sub UpdateBestInt(ByVal PBP As c_PBP)
        Dim iYds As Integer = PBP.InterceptedYds

        ' The credited yards are the smaller of InterceptedYds and ProperReturn; for example, 40
        ' and 35 give 35.
        If PBP.ProperReturn < iYds Then iYds = PBP.ProperReturn

        If iYds > glBestPlays(20, 7).Yds Then
            glBestPlays(20, 7).Yds = iYds
            glBestPlays(20, 7).Game = glGA(glGlobal.RTSGame).id
            glBestPlays(20, 7).Team = 1 - PBP.Team
            glBestPlays(20, 7).PassLength = 0
            glBestPlays(20, 7).QB = 0
            glBestPlays(20, 7).Player = PBP.InterceptedBy
            glBestPlays(20, 7).TD = PBP.IntTD
            Call SortBestPlays(7)
        End If
    End Sub

    Public Sub UpdateBestPR(ByVal PBP As c_PBP)
        Dim iYds As Integer = PBP.ProperReturn

        If iYds > glBestPlays(20, 6).Yds Then
            glBestPlays(20, 6).Yds = iYds
            glBestPlays(20, 6).Game = glGA(glGlobal.RTSGame).id
            glBestPlays(20, 6).Team = 1 - PBP.Team
            glBestPlays(20, 6).PassLength = 0
            glBestPlays(20, 6).QB = 0
            glBestPlays(20, 6).Player = PBP.ReturnedBy
            glBestPlays(20, 6).TD = PBP.ReturnTD
            Call SortBestPlays(6)
        End If
    End Sub

    Public Sub UpdateBestPasses(ByVal PBP As c_PBP)
        Dim iYds As Integer = PBP.Yards

        If iYds > glBestPlays(20, 1).Yds Then
            glBestPlays(20, 1).Yds = iYds
            glBestPlays(20, 1).Game = glGA(glGlobal.RTSGame).id
            glBestPlays(20, 1).Team = PBP.Team
            ' For passes the PassLength field gets the play's PlayNumber, while the other lists
            ' set it to 0.
            glBestPlays(20, 1).PassLength = PBP.PlayNumber
            glBestPlays(20, 1).QB = PBP.QB
            glBestPlays(20, 1).Player = PBP.Player
            glBestPlays(20, 1).TD = PBP.TD
            Call SortBestPlays(1)
        End If
    End Sub

    Public Sub UpdateBestRuns(ByVal PBP As c_PBP)
        Dim iYds As Integer = PBP.Yards

        If iYds > glBestPlays(20, 2).Yds Then
            glBestPlays(20, 2).Yds = iYds
            glBestPlays(20, 2).Game = glGA(glGlobal.RTSGame).id
            glBestPlays(20, 2).Team = PBP.Team
            glBestPlays(20, 2).PassLength = 0
            glBestPlays(20, 2).QB = 0
            glBestPlays(20, 2).Player = PBP.Player
            glBestPlays(20, 2).TD = PBP.TD
            Call SortBestPlays(2)
        End If
    End Sub

    ''' <summary>
    ''' Does one insertion pass. Only row 20 may be out of place, so it is swapped upward while it
    ''' beats the row above, and the loop stops at the first row it does not beat. For example, rows
    ''' 1 to 3 hold 80, 60 and 40, and a 70 is written into row 20. It climbs past 40 and 60 and
    ''' stops at row 2 beneath 80, and every row it passed moves down one.
    ''' </summary>
    Public Sub SortBestPlays(ByVal sW As Integer)
        Dim i As Integer
        Dim pTemp As New c_BestPlays

        For i = 20 To 2 Step -1
            ' The test is strictly greater, so an equal play stays below the entries already
            ' there.
            If glBestPlays(i, sW).Yds > glBestPlays(i - 1, sW).Yds Then
                pTemp.Game = glBestPlays(i, sW).Game
                pTemp.PassLength = glBestPlays(i, sW).PassLength
                pTemp.Player = glBestPlays(i, sW).Player
                pTemp.QB = glBestPlays(i, sW).QB
                pTemp.TD = glBestPlays(i, sW).TD
                pTemp.Team = glBestPlays(i, sW).Team
                pTemp.Yds = glBestPlays(i, sW).Yds

                glBestPlays(i, sW).Game = glBestPlays(i - 1, sW).Game
                glBestPlays(i, sW).PassLength = glBestPlays(i - 1, sW).PassLength
                glBestPlays(i, sW).Player = glBestPlays(i - 1, sW).Player
                glBestPlays(i, sW).QB = glBestPlays(i - 1, sW).QB
                glBestPlays(i, sW).TD = glBestPlays(i - 1, sW).TD
                glBestPlays(i, sW).Team = glBestPlays(i - 1, sW).Team
                glBestPlays(i, sW).Yds = glBestPlays(i - 1, sW).Yds

                glBestPlays(i - 1, sW).Game = pTemp.Game
                glBestPlays(i - 1, sW).PassLength = pTemp.PassLength
                glBestPlays(i - 1, sW).Player = pTemp.Player
                glBestPlays(i - 1, sW).QB = pTemp.QB
                glBestPlays(i - 1, sW).TD = pTemp.TD
                glBestPlays(i - 1, sW).Team = pTemp.Team
                glBestPlays(i - 1, sW).Yds = pTemp.Yds
            Else
                ' The rows above are already in order, so nothing higher can move.
                Exit For
            End If
        Next
    End Sub
End Module
