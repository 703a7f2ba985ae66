Module Internet_RN

    ''' <summary>
    ''' Appends one line to this side's check file. Client and server write separate files (suffix C
    ''' or S), named by year and "first team at second team". Any I/O error is swallowed so logging
    ''' never interrupts play.
    ''' </summary>
    Public Sub IRNNew(ByVal sT As String)
        If glInternet.Connected = False Then Exit Sub 'Single player

        Try
            Dim sSave As String
            With glGame(glGlobal.RTSGame)
                If glInternet.AmIClient Then
                    sSave = glGlobal.Year & "_" & Trim(glTeamDB(.Teams(0).ID).AKA) & "_at_" & Trim(glTeamDB(.Teams(1).ID).AKA) & "_InternetCheckC.dat"
                Else
                    sSave = glGlobal.Year & "_" & Trim(glTeamDB(.Teams(0).ID).AKA) & "_at_" & Trim(glTeamDB(.Teams(1).ID).AKA) & "_InternetCheckS.dat"
                End If
            End With

            Dim fileStream As New IO.FileStream(glUserPath & "\" & sSave, IO.FileMode.Append, IO.FileAccess.Write)
            Dim streamWriter As New IO.StreamWriter(fileStream)
            streamWriter.WriteLine(sT)
            streamWriter.Close()
            fileStream.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The name must be built exactly as in IRNNew, or the upload misses the file that side has
    ''' been writing.
    ''' </summary>
    Public Sub Upload_Error_File()
        If glInternet.Connected = False Then Exit Sub 'Single player

        Dim sFileName As String = ""
        Try
            With glGame(glGlobal.RTSGame)
                If glInternet.AmIClient Then
                    sFileName = glGlobal.Year & "_" & Trim(glTeamDB(.Teams(0).ID).AKA) & "_at_" & Trim(glTeamDB(.Teams(1).ID).AKA) & "_InternetCheckC.dat"
                Else
                    sFileName = glGlobal.Year & "_" & Trim(glTeamDB(.Teams(0).ID).AKA) & "_at_" & Trim(glTeamDB(.Teams(1).ID).AKA) & "_InternetCheckS.dat"
                End If

                Upload_Error(sFileName)
            End With
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Sends this side's check file to the league web site (season option WebSite). Nothing is sent
    ''' when no site is set.
    ''' </summary>
    Public Sub Upload_Error(ByVal sFileName As String)
        If IO.File.Exists(glUserPath & "\" & sFileName) Then fWebUpload(glUserPath & "\" & sFileName, sFileName)
    End Sub

    ''' <summary> The league web site as a folder URL ending in "/", or "" when none is set. </summary>
    Public Function fWebSiteURL() As String
        Dim sURL As String = Trim(glSeasonOpt.WebSite & "")
        If sURL = "" Then Return ""
        If InStr(sURL, "://") = 0 Then sURL = "http://" & sURL
        If Not sURL.EndsWith("/") Then sURL &= "/"
        Return sURL
    End Function

    ''' <summary>
    ''' Puts sFile on the league web site under sName: FTP STOR for an ftp:// site, else HTTP PUT.
    ''' False when no site is set or the upload fails.
    ''' </summary>
    Public Function fWebUpload(ByVal sFile As String, ByVal sName As String) As Boolean
        Dim sURL As String = fWebSiteURL()
        If sURL = "" Then Return False
        Try
            Using wc As New Net.WebClient
                wc.UploadData(sURL & sName, If(sURL.StartsWith("ftp", StringComparison.OrdinalIgnoreCase), Net.WebRequestMethods.Ftp.UploadFile, "PUT"), IO.File.ReadAllBytes(sFile))
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Sub IRN(ByVal sT As String)
        glGame(glGlobal.RTSGame).IRN = sT
    End Sub

End Module
