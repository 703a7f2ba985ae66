' Builds the glSeasons list from saved season folders on disk. GetSeasons walks each subfolder of
' Seasons\ and then Seasons_C\. For each one, GetSeasonStuff reads the options file, copies its
' status flags and assigns a numeric type from the draft file, the exhibition flag and the folder
' name.
Imports System.IO
Module Registration
    'Will read all saved seasons and determine type
    Public Sub GetSeasons()
        ' Cleared first, so a repeated call rebuilds the list instead of appending duplicates.
        glSeasons.Clear()
        Dim sdirInfo As New System.IO.DirectoryInfo(glUserPath & "Seasons\")
        Dim dirInfo As System.IO.DirectoryInfo() = sdirInfo.GetDirectories()
        For Each TempdirInfo As System.IO.DirectoryInfo In dirInfo
            ' Folders under Seasons\ pass bPro as True, and those under Seasons_C\ below pass
            ' False.
            GetSeasonStuff(TempdirInfo.Name, TempdirInfo.FullName, True)
        Next
        'Now check S&T and load commish leagues, etc
        sdirInfo = New System.IO.DirectoryInfo(glUserPath & "Seasons_C\")
        dirInfo = sdirInfo.GetDirectories()
        For Each TempdirInfo As System.IO.DirectoryInfo In dirInfo 'cycles through seasons
            GetSeasonStuff(TempdirInfo.Name, TempdirInfo.FullName, False)
        Next
    End Sub
    ''' <summary>
    ''' Adds one entry for sDir unless the folder has no options.s10, or demo mode rejects it.
    ''' </summary>
    Public Sub GetSeasonStuff(ByVal sName As String, ByVal sDir As String, ByVal bPro As Boolean)
        Dim seaz As New c_Seasons
        seaz.Name = sName
        seaz.Pro = bPro
        Dim bDraft As Boolean
        If sName = "1965G" Then sName = sName
        ' Folders without an options file are skipped before anything is read.
        If File.Exists(sDir & "\options.s10") = False Then Exit Sub
        Dim siOpt As New c_SeasonOptionsDB
        bDraft = File.Exists(sDir & "\draft.s10")
        LSBinary(siOpt, sDir & "\options.s10", True)
        seaz.Comp = siOpt.Completed
        seaz.InP = siOpt.InProgress
        seaz.HTH = siOpt.HTH
        seaz.FreeTeams = siOpt.FreeTeams
        seaz.playoff = siOpt.Playoff
        seaz.Tourney = siOpt.Tourney
        ' Order matters here. A draft file gives type 9 whatever the name, names shorter than 4
        ' characters give 7, and the exhibition flag gives 8, all before any name rule is tried.
        If bDraft = True Then
            seaz.Type = 9
        ElseIf Len(sName) < 4 Then
            seaz.Type = 7
        ElseIf siOpt.Exhibition = True Then
            seaz.Type = 8
        ElseIf Len(sName) = 4 Then  'checks to make sure its not a commissioner league
            ' Four-character names are grouped by their first three characters, so 1965 gives 2
            ' and 2011 gives 5; any other prefix gives 7.
            Select Case Left(sName, 3)
                Case "193", "194", "195"
                    seaz.Type = 1
                Case "196"
                    seaz.Type = 2
                Case "197", "198"
                    seaz.Type = 3
                Case "199", "200"
                    seaz.Type = 4
                Case "201", "202"
                    seaz.Type = 5
                Case Else
                    seaz.Type = 7
            End Select
        ElseIf Len(sName) = 5 Then
            ' Five-character names get a type only when they start with 196 and end in A or N,
            ' such as 1965A. The rest stay 0 and fall to 7 below.
            Select Case Left(sName, 3)
                Case "196"
                    If Right(sName, 1) = "A" Or Right(sName, 1) = "N" Then seaz.Type = 2
            End Select
        Else
            ' Longer names get type 6 by suffix, such as 1974WFL, and names matching no suffix
            ' stay 0.
            If Right(sName, 3) = "WFL" Or Right(sName, 4) = "NFLE" Or Right(sName, 4) = "AAFC" Or Right(sName, 4) = "_XFL" Or Right(sName, 4) = "USFL" Then seaz.Type = 6
        End If
        If seaz.Type = 0 Then seaz.Type = 7
        ' In demo mode only a season named 2011 with type 5 is added.
        If glRegister.Demo = True Then If seaz.Name <> "2011" Or seaz.Type <> 5 Then Exit Sub    'this is demo specific
        glSeasons.Add(seaz)
    End Sub
End Module
