''' <summary>
''' Moves the current encyclopedia's data arrays between memory and .e10 files in the user's
''' Encyclopedia folder, and builds sorted index arrays for franchises and coaches. LoadSaveEnc
''' handles every array in the direction chosen by its flag, while the option routines read or write
''' only the Enc.e10 record. The sort indexes are rebuilt only by SortEncFranchise, which
''' LoadSaveEnc calls after a load.
''' </summary>
Module Enc_LoadSave

    ''' <summary>
    ''' bLoad True reads each file into its array, and False writes the arrays out to the folder
    ''' named by glGlobal.Enc. One Try covers all files, so the first failure stops the remaining
    ''' files and shows a single error message.
    ''' </summary>
    Public Sub LoadSaveEnc(ByVal bLoad As Boolean)
        Dim sPath As String = glUserPath & "Encyclopedia\" & glGlobal.Enc
        Dim sDesc As String = ""
        Try
            sDesc = "Unable to access encyclopedia files"
            LSBinary(glEncFranchises, sPath & "\Franchise.e10", bLoad)
            LSBinary(glEncTeams, sPath & "\Team.e10", bLoad)
            LSBinary(glEnc, sPath & "\Enc.e10", bLoad)
            LSBinary(glEncYear, sPath & "\Year.e10", bLoad)

            LSBinary(glEncTeamStats, sPath & "\TeamStats.e10", bLoad)
            LSBinary(glEncTeamStatsPO, sPath & "\TeamStatsPO.e10", bLoad)

            LSBinary(glEncStandings, sPath & "\Standings.e10", bLoad)

            LSBinary(glEncPlayers, sPath & "\Players.e10", bLoad)
            LSBinary(glEncPlayerStats, sPath & "\PlayerStats.e10", bLoad)
            LSBinary(glEncPlayerStatsPO, sPath & "\PlayerStatsPO.e10", bLoad)

            LSBinary(glEncCoaches, sPath & "\Coaches.e10", bLoad)
            LSBinary(glEncCoachStats, sPath & "\CoachStats.e10", bLoad)

            LSBinary(glEncGames, sPath & "\Games.e10", bLoad)
            LSBinary(glEncGamesP, sPath & "\GamesP.e10", bLoad)

            LSBinary(glEncTeamHigh, sPath & "\TeamGames.e10", bLoad)
            LSBinary(glEncTeamHighPO, sPath & "\TeamGamesPO.e10", bLoad)
            LSBinary(glEncTeamHighChamp, sPath & "\TeamGamesChamp.e10", bLoad)

            ' 11-19-08
            LSBinary(glEncIndHigh, sPath & "\IndGames.e10", bLoad)
            LSBinary(glEncIndHighPO, sPath & "\IndGamesPO.e10", bLoad)
            LSBinary(glEncIndHighChamp, sPath & "\IndGamesChamp.e10", bLoad)

            ' Sorting follows a load only, since saving leaves the arrays as they were.
            If bLoad = True Then
                SortEncFranchise()
            End If
        Catch
            RooMessage("Encyclopedia Error", glGlobal.Enc, sDesc, 2, False)
        End Try
    End Sub

    Public Sub LoadEncOptions()
        Dim sPath As String = glUserPath & "Encyclopedia\" & glGlobal.Enc
        Dim sDesc As String = ""
        Try
            sDesc = "Unable to access encyclopedia files"
            LSBinary(glEnc, sPath & "\Enc.e10", True)
        Catch
            RooMessage("Encyclopedia Error", glGlobal.Enc, sDesc, 2, False)
        End Try
    End Sub

    Public Sub SaveEncOptions()
        Dim sPath As String = glUserPath & "Encyclopedia\" & glGlobal.Enc
        Dim sDesc As String = ""
        Try
            sDesc = "Unable to access encyclopedia files"
            LSBinary(glEnc, sPath & "\Enc.e10", False)
        Catch
            RooMessage("Encyclopedia Error", glGlobal.Enc, sDesc, 2, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fills glEncFranchiseSort and glEncCoachSort with record indexes, ordered by AKA and by
    ''' surname then first name. The bubble sorts swap only on a strictly greater key, so equal keys
    ''' keep record order. Slot 0 of each index is never filled by the loops and takes no part in
    ''' the sort; with zero records the ReDim gives an empty array and no loop runs.
    ''' </summary>
    Public Sub SortEncFranchise()
        ReDim glEncFranchiseSort(glEncFranchises.Count - 1)
        Dim i As Integer
        Dim k As Integer
        For i = 1 To glEncFranchises.Count - 1 'Number of Franchises: number of records
            glEncFranchiseSort(i) = i
        Next i
        Dim Temp As Integer
        Dim dun As Boolean
        Dim nogood As Boolean

        Do
            dun = True
            For i = 1 To glEncFranchises.Count - 2
                nogood = False
                ' Example: with AKAs Rams, Bears and Colts at records 1 to 3, the first pass turns
                ' the index into 2,1,3 and then 2,3,1; the second pass swaps nothing and ends the
                ' loop.
                If glEncFranchises(glEncFranchiseSort(i)).AKA > glEncFranchises(glEncFranchiseSort(i + 1)).AKA Then
                    nogood = True
                End If
                If nogood = True Then
                    Temp = glEncFranchiseSort(i)
                    glEncFranchiseSort(i) = glEncFranchiseSort(i + 1)
                    glEncFranchiseSort(i + 1) = Temp
                    dun = False
                End If
            Next i
        Loop Until dun = True

        ReDim glEncCoachSort(glEncCoaches.Count - 1)

        For k = 1 To glEncCoaches.Count - 1 'Number of coaches: number of records
            glEncCoachSort(k) = k
        Next k

        Do
            dun = True
            For k = 1 To glEncCoaches.Count - 2
                nogood = False
                If glEncCoaches(glEncCoachSort(k)).sName > glEncCoaches(glEncCoachSort(k + 1)).sName Then
                    nogood = True
                End If
                ' When surnames tie, the first name decides the order.
                If glEncCoaches(glEncCoachSort(k)).sName = glEncCoaches(glEncCoachSort(k + 1)).sName Then
                    If glEncCoaches(glEncCoachSort(k)).cName > glEncCoaches(glEncCoachSort(k + 1)).cName Then
                        nogood = True
                    End If
                End If
                If nogood = True Then
                    Temp = glEncCoachSort(k)
                    glEncCoachSort(k) = glEncCoachSort(k + 1)
                    glEncCoachSort(k + 1) = Temp
                    dun = False
                End If
            Next k
        Loop Until dun = True
    End Sub

End Module
