' Copies teams and their players from saved season data or a single team file into the global
' tables glTeamDB, glPlayersDB and glDefDB. Each file is read whole with LSBinary into a local
' collection or c_TeamFile, and the chosen records are then appended. Every appended player or def
' record gets its Team changed to the new team number and its id set to its index in the global
' list. SetNewUID works on the last record added, so it must run right after each Add.
Imports System.Collections.ObjectModel

Module Create_Add


    Public Sub AddTeam(Season As String, tNO As Integer)
        Dim FN As String
        Dim c As New Collection(Of c_TeamDB)

        FN = glUserPath & fSeasonDir() & "\" & Season

        ' The whole of team.s10 is read, and tNO is used as an index into that collection, so it
        ' must be within its bounds.
        LSBinary(c, FN & "\team.s10", True)
        glTeamDB.Add(c(tNO))
    End Sub

    Public Sub AddTeamFile(FN As String)
        Dim tf As New c_TeamFile

        LSBinary(tf, FN, True)
        glTeamDB.Add(tf.Team)
        ' The stadium stored in the file goes through FindStadiumID, and the result is set on the
        ' team just appended.
        glTeamDB(glTeamDB.Count - 1).Stadium = FindStadiumID(tf.Stadium)

    End Sub

    Public Sub AddTeamFilePlayers(FN As String, NewTNo As Integer, Optional UID As Boolean = False)
        Dim tf As New c_TeamFile

        LSBinary(tf, FN, True)
        For A As Integer = 0 To tf.Players.Count - 1
            glPlayersDB.Add(tf.Players(A))
            glPlayersDB(glPlayersDB.Count - 1).Team = NewTNo
            glPlayersDB(glPlayersDB.Count - 1).id = glPlayersDB.Count - 1
            If UID Then SetNewUID(1)
        Next
        For A As Integer = 0 To tf.Def.Count - 1
            ' A def record is copied only if neither OffPos nor DefPos is 99.
            If Not tf.Def(A).Def.OffPos = 99 And Not tf.Def(A).Def.DefPos = 99 Then
                glDefDB.Add(tf.Def(A))
                glDefDB(glDefDB.Count - 1).Team = NewTNo
                glDefDB(glDefDB.Count - 1).id = glDefDB.Count - 1
                If UID Then SetNewUID(2)
            End If
        Next

    End Sub

    Public Sub AddTeamPlayers(Season As String, tNO As Integer, NewTNo As Integer, Optional UID As Boolean = False)
        Dim cPlayersDB As New Collection(Of c_PlayersDB)
        Dim cPlayersDefDB As Collection(Of c_PlayersDefDB)
        Dim FN As String


        FN = glUserPath & fSeasonDir() & "\" & Season

        LSBinary(cPlayersDB, FN & "\player.s10", True)

        ' Scanning starts at index 1, so entry 0 of player.s10 is never copied, and the def.s10
        ' loop below does the same.
        For A As Integer = 1 To cPlayersDB.Count - 1
            If cPlayersDB(A).Team = tNO Then
                glPlayersDB.Add(cPlayersDB(A))
                glPlayersDB(glPlayersDB.Count - 1).Team = NewTNo
                glPlayersDB(glPlayersDB.Count - 1).id = glPlayersDB.Count - 1
                If UID Then SetNewUID(1)
            End If
        Next

        cPlayersDefDB = New Collection(Of c_PlayersDefDB)
        LSBinary(cPlayersDefDB, FN & "\def.s10", True)
        For A As Integer = 1 To cPlayersDefDB.Count - 1
            If cPlayersDefDB(A).Team = tNO Then
                glDefDB.Add(cPlayersDefDB(A))
                glDefDB(glDefDB.Count - 1).Team = NewTNo
                glDefDB(glDefDB.Count - 1).id = glDefDB.Count - 1
                If UID Then SetNewUID(2)
            End If
        Next

    End Sub

    Public Sub SetNewUID(iWhich As Integer)

        ' Any value other than 1 is handled as def.
        If iWhich = 1 Then
            ' player
            With glPlayersDB(glPlayersDB.Count - 1)
                AddTeamUID(Trim(.cName), Trim(.sName), .UID, .Team, .DraftYear)
            End With
        Else
            'def
            With glDefDB(glDefDB.Count - 1)
                AddTeamUID(Trim(.cName), Trim(.sName), .UID, .Team, .DraftYear)
            End With

        End If

    End Sub

End Module
