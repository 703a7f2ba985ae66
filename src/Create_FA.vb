Module Create_FA
    Public Sub CreateFreeAgents()
        'check whether we need to create them
        If glUserOpt.KeepFA = False Then Exit Sub

        For i = 0 To glFreeAgentsP.Count - 1

            'add it to the list
            glPlayersDB.Add(glFreeAgentsP(i))

            'make them a fa
            glPlayersDB(glPlayersDB.Count - 1).Team = 0
            ' Each appended player takes its new list position as id, so id keeps matching the
            ' index.
            glPlayersDB(glPlayersDB.Count - 1).id = glPlayersDB.Count - 1
        Next

        For i = 0 To glFreeAgentsD.Count - 1

            'add it to the list
            glDefDB.Add(glFreeAgentsD(i))

            'make them a fa
            glDefDB(glDefDB.Count - 1).Team = 0
            glDefDB(glDefDB.Count - 1).id = glDefDB.Count - 1
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds both pools from scratch; index 0 is skipped because the core lists keep a
    ''' placeholder there, and Team 0 marks an unsigned player.
    ''' </summary>
    Public Sub SetFreeAgents()
        glFreeAgentsD.Clear()
        glFreeAgentsP.Clear()

        'get all the unsigned players for next yr
        For i = 1 To glPlayersDB.Count - 1

            If glPlayersDB(i).Team = 0 Then

                'is a free agent, add to list
                glFreeAgentsP.Add(glPlayersDB(i))

            End If
        Next

        For i = 1 To glDefDB.Count - 1

            If glDefDB(i).Team = 0 Then

                'is a free agent, add to list
                glFreeAgentsD.Add(glDefDB(i))

            End If
        Next
    End Sub
End Module
