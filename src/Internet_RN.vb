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

    Public Sub IRN(ByVal sT As String)
        glGame(glGlobal.RTSGame).IRN = sT
    End Sub

End Module
