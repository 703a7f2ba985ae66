''' <summary>
''' Writes plain-text exports from the global season and stadium tables into files under glUserPath.
''' ExportPlayers steps through the seasons 1960 to 1969. For each year it loads both the "A" and
''' the "N" version into the global player tables through LoadSaveSeason. It then uses fGetPPicNew
''' to list every offensive and defensive player who has a last name but no picture file.
''' ExportCollegeStadiums writes one comma-separated line per college stadium. Each export recreates
''' its output file with FileMode.Create, so earlier contents are lost.
''' </summary>
Module Export_Data_Harvest

    Public Sub ExportDataHarvest()
        Dim fsExport As System.IO.FileStream, sExportPath As String
        Dim sw As System.IO.StreamWriter

    End Sub
    Sub ExportCollegeStadiums()
        Dim fsExport As System.IO.FileStream
        Dim sw As System.IO.StreamWriter

        ' The stadium list is passed through LSBinary with StadiumsC.s10 in the user Data folder
        ' before any entry is read or changed below.
        LSBinary(glStadiumsCDB, glUserPath & "Data\StadiumsC.s10", True)

        fsExport = New System.IO.FileStream(glUserPath & "CollStad.txt", IO.FileMode.Create)
        sw = New System.IO.StreamWriter(fsExport)

        ' Entries start at index 1, and each line is the index followed by name, city, team and
        ' years, for example "3,<Name>,<City>,<Team>,<Years>". Dome is first forced into the range
        ' 0..1 in memory, so -2 becomes 0 and 5 becomes 1.
        For i = 1 To glStadiumsCDB.Count - 1
            If glStadiumsCDB(i).Dome < 0 Then glStadiumsCDB(i).Dome = 0
            If glStadiumsCDB(i).Dome > 1 Then glStadiumsCDB(i).Dome = 1

            With glStadiumsCDB(i)
                sw.WriteLine(Format(i, "") & "," & .Name & "," & .City & "," & .Team & "," & .Years)
            End With
        Next i

        sw.Close()
        fsExport.Close()
    End Sub
    Public Sub ExportPlayers()
        Dim sPlayer As String, sPlayerPos As String
        Dim fsExport As System.IO.FileStream, sExportPath As String
        Dim sw As System.IO.StreamWriter

        ' The output lists players lacking a picture, one per line, as year, first and last name,
        ' position and team AKA, for example "1965N,<cName> <sName>,<pos>,<AKA>".
        fsExport = New System.IO.FileStream(glUserPath & "PlayerMissing.txt", IO.FileMode.Create)
        sw = New System.IO.StreamWriter(fsExport)

        For i = 1960 To 1969
            Select Case i
                Case 1960 To 1969
                    ' The season key is the year plus a suffix. Setting glGlobal.Year before
                    ' LoadSaveSeason decides which season's players, defense and teams the loops
                    ' read, so these two lines must stay in this order.
                    glGlobal.Year = CStr(i) & "A"
                    LoadSaveSeason(True, False)
                    ' Offensive players get their position text from fGetPlayerPosO and defensive
                    ' players from fGetPlayerPosD. Rows with an empty sName are skipped even when
                    ' the picture is missing.
                    For j = 1 To glPlayersDB.Count - 1
                        If fGetPPicNew(glPlayersDB(j).UID) = "" Then
                            sPlayerPos = fGetPlayerPosO(j)
                            sPlayer = glGlobal.Year & "," & glPlayersDB(j).cName & " " & glPlayersDB(j).sName & "," & sPlayerPos & "," & glTeamDB(glPlayersDB(j).Team).AKA
                            If glPlayersDB(j).sName <> "" Then sw.WriteLine(sPlayer)
                        End If
                    Next j
                    For j = 1 To glDefDB.Count - 1
                        If fGetPPicNew(glDefDB(j).UID) = "" Then
                            sPlayerPos = fGetPlayerPosD(j)
                            sPlayer = glGlobal.Year & "," & glDefDB(j).cName & " " & glDefDB(j).sName & "," & sPlayerPos & "," & glTeamDB(glDefDB(j).Team).AKA
                            If glDefDB(j).sName <> "" Then sw.WriteLine(sPlayer)
                        End If
                    Next j

                    ' The same scan runs for the "N" season of the same year, and both versions go
                    ' to the file, so a player present in both appears twice.
                    glGlobal.Year = CStr(i) & "N"
                    LoadSaveSeason(True, False)
                    For j = 1 To glPlayersDB.Count - 1
                        If fGetPPicNew(glPlayersDB(j).UID) = "" Then
                            sPlayerPos = fGetPlayerPosO(j)
                            sPlayer = glGlobal.Year & "," & glPlayersDB(j).cName & " " & glPlayersDB(j).sName & "," & sPlayerPos & "," & glTeamDB(glPlayersDB(j).Team).AKA
                            If glPlayersDB(j).sName <> "" Then sw.WriteLine(sPlayer)
                        End If
                    Next j
                    For j = 1 To glDefDB.Count - 1
                        If fGetPPicNew(glDefDB(j).UID) = "" Then
                            sPlayerPos = fGetPlayerPosD(j)
                            sPlayer = glGlobal.Year & "," & glDefDB(j).cName & " " & glDefDB(j).sName & "," & sPlayerPos & "," & glTeamDB(glDefDB(j).Team).AKA
                            If glDefDB(j).sName <> "" Then sw.WriteLine(sPlayer)
                        End If
                    Next j
                Case Else
                    glGlobal.Year = CStr(i)
                    LoadSaveSeason(True, False)
                    For j = 1 To glPlayersDB.Count - 1
                        If fGetPPicNew(glPlayersDB(j).UID) = "" Then
                            sPlayerPos = fGetPlayerPosO(j)
                            sPlayer = glGlobal.Year & "," & glPlayersDB(j).cName & " " & glPlayersDB(j).sName & "," & sPlayerPos & "," & glTeamDB(glPlayersDB(j).Team).AKA
                            If glPlayersDB(j).sName <> "" Then sw.WriteLine(sPlayer)
                        End If
                    Next j
                    For j = 1 To glDefDB.Count - 1
                        If fGetPPicNew(glDefDB(j).UID) = "" Then
                            sPlayerPos = fGetPlayerPosD(j)
                            sPlayer = glGlobal.Year & "," & glDefDB(j).cName & " " & glDefDB(j).sName & "," & sPlayerPos & "," & glTeamDB(glDefDB(j).Team).AKA
                            If glDefDB(j).sName <> "" Then sw.WriteLine(sPlayer)
                        End If
                    Next j

            End Select
        Next i

        sw.Close()
        fsExport.Close()

    End Sub

    ''' <summary>
    ''' Looks up the player's names by UID and joins them as cName_sName, with spaces trimmed and
    ''' dots and double quotes removed. It tries an exact .jpg match before a prefix match. For
    ''' example, "J.R." and "Smith" give JR_Smith, which finds JR_Smith.jpg or, failing that, a file
    ''' such as JR_Smith2.jpg. Returns the full path, or an empty string when nothing matches.
    ''' </summary>
    Function fGetPPicNew(ByVal sUID As Integer) As String
        Dim tString1 As String = "", tString2 As String = "", tString3 As String = "", tString4 As String = ""
        Dim tString5 As String, tString6 As String
        Dim tString7 As String, tString8 As String

        tString6 = glGraphicsPath & "pictures\players\"
        tString5 = Trim(glUIDDB(sUID).cName) & "_" & Trim(glUIDDB(sUID).sName)
        tString5 = Replace(tString5, ".", "")
        tString5 = Replace(tString5, CStr(Chr(34)), "")
        If Dir(tString6 & tString5 & ".jpg") <> "" Then tString4 = tString6 & tString5 & ".jpg"

        'Pre-2010
        If tString4 = "" Then
            ' Dir returns only the file name of the first match, so the folder path is put back in
            ' front.
            tString8 = Dir(tString6 & tString5 & "*.jpg")
            If tString8 <> "" Then tString4 = tString6 & tString8
        End If

        Return tString4

    End Function

End Module
