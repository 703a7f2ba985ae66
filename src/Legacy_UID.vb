''' <summary>
''' The UID list (glUIDDB) holds one entry per person in the season. A player's offensive record in
''' glPlayersDB and his defensive record in glDefDB share the entry, and so do his records on every
''' team he played for. Slot 0 is a blank entry, and a UID of 0 means none.
''' </summary>
Module Legacy_UID

    ''' <summary>
    ''' Relinks the players and defenders to glUIDDB. Records with the same first name, surname
    ''' and draft year are one person and get the same UID. Existing entries keep their numbers,
    ''' so their stats rows, games, MVP points and the college team entries (glTeamDB().Franchise)
    ''' stay linked; a record with no matching entry gets a new one. The Cross arrays are rebuilt,
    ''' as the ID reset option reads them with no CrossUID of its own.
    ''' </summary>
    Public Sub ResetUIDFull()
        If glUIDDB.Count = 0 Then glUIDDB.Add(New c_UIDDB)

        For i As Integer = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                .UID = 0
                AddTeamUID(Trim(.cName), Trim(.sName), .UID, .Team, .DraftYear)
            End With
        Next
        For i As Integer = 1 To glDefDB.Count - 1
            With glDefDB(i)
                .UID = 0
                AddTeamUID(Trim(.cName), Trim(.sName), .UID, .Team, .DraftYear)
            End With
        Next
        CrossUID()
    End Sub

    ''' <summary>
    ''' Points UID at the glUIDDB entry with these names and draft year, appending a new entry when
    ''' none exists. College seasons also file each team here under its AKA, with no surname.
    ''' </summary>
    Public Sub AddTeamUID(ByVal cName As String, Optional ByVal sName As String = "", Optional ByRef UID As Integer = 0, Optional ByVal Team As Integer = 0, Optional ByVal DraftYear As Integer = 0)
        For i As Integer = 1 To glUIDDB.Count - 1
            With glUIDDB(i)
                If Trim(.cName) = cName And Trim(.sName) = sName And .DraftYear = DraftYear Then
                    UID = i
                    Exit Sub
                End If
            End With
        Next

        Dim u As New c_UIDDB
        u.cName = cName
        u.sName = sName
        u.DraftYear = DraftYear
        u.Year = DraftYear
        u.Team = Team
        glUIDDB.Add(u)
        UID = glUIDDB.Count - 1
        SetUIDName(UID)
    End Sub

    ''' <summary>
    ''' Fills the Cross arrays of every UID: CrossOT/CrossOP take the team and glPlayersDB index of
    ''' each offensive record, CrossDT/CrossDP those of each defensive record, six teams at most.
    ''' </summary>
    Public Sub CrossUID()
        For i As Integer = 0 To glUIDDB.Count - 1
            With glUIDDB(i)
                For j As Integer = 0 To 5
                    .CrossOT(j) = 0 : .CrossOP(j) = 0
                    .CrossDT(j) = 0 : .CrossDP(j) = 0
                Next
            End With
        Next

        For i As Integer = 1 To glPlayersDB.Count - 1
            Dim u As Integer = glPlayersDB(i).UID
            If u > 0 And u < glUIDDB.Count Then
                With glUIDDB(u)
                    For j As Integer = 0 To 5
                        If .CrossOT(j) = 0 Or .CrossOT(j) = glPlayersDB(i).Team Then
                            .CrossOT(j) = glPlayersDB(i).Team
                            .CrossOP(j) = i
                            Exit For
                        End If
                    Next
                End With
            End If
        Next
        For i As Integer = 1 To glDefDB.Count - 1
            Dim u As Integer = glDefDB(i).UID
            If u > 0 And u < glUIDDB.Count Then
                With glUIDDB(u)
                    For j As Integer = 0 To 5
                        If .CrossDT(j) = 0 Or .CrossDT(j) = glDefDB(i).Team Then
                            .CrossDT(j) = glDefDB(i).Team
                            .CrossDP(j) = i
                            Exit For
                        End If
                    Next
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' After a load: records whose UID is missing or past the end of glUIDDB are given one, then
    ''' the Cross arrays are rebuilt.
    ''' </summary>
    Public Sub FixCrossUID()
        If glUIDDB.Count = 0 Then glUIDDB.Add(New c_UIDDB)
        For i As Integer = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .UID <= 0 Or .UID > glUIDDB.Count - 1 Then AddTeamUID(Trim(.cName), Trim(.sName), .UID, .Team, .DraftYear)
            End With
        Next
        For i As Integer = 1 To glDefDB.Count - 1
            With glDefDB(i)
                If .UID <= 0 Or .UID > glUIDDB.Count - 1 Then AddTeamUID(Trim(.cName), Trim(.sName), .UID, .Team, .DraftYear)
            End With
        Next
        CrossUID()
    End Sub

    ''' <summary>
    ''' Sets the names shown for every UID. Name is the full name; dName is the initial and
    ''' surname, or the full name when another person shares that short form.
    ''' </summary>
    Public Sub DisplayUID()
        Dim cnt As New Dictionary(Of String, Integer)
        For i As Integer = 1 To glUIDDB.Count - 1
            Dim s As String = fShortUIDName(i)
            If cnt.ContainsKey(s) Then cnt(s) += 1 Else cnt.Add(s, 1)
        Next
        For i As Integer = 1 To glUIDDB.Count - 1
            SetUIDName(i)
            If cnt(fShortUIDName(i)) > 1 Then glUIDDB(i).dName = glUIDDB(i).Name
        Next
    End Sub

    Private Sub SetUIDName(ByVal i As Integer)
        With glUIDDB(i)
            .Name = fGetNameP(i)
            .dName = fShortUIDName(i)
        End With
    End Sub

    Private Function fShortUIDName(ByVal i As Integer) As String
        With glUIDDB(i)
            Dim c As String = Trim(.cName), s As String = Trim(.sName)
            If s = "" Then Return c
            If c = "" Then Return s
            Return Left(c, 1) & ". " & s
        End With
    End Function

End Module
