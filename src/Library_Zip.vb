' Backs up one season's folder into a .saz zip archive and restores a season from such an archive,
' or from the master copy. With the college option on, separate "_C" folders are used. Saving and
' extracting are each retried up to 50 times. Progress handlers write "x of y files" to
' glGlobal.V9Msg and call DoEvents so the screen can update. RestoreSeason deletes the season
' folder, unzips the archive into it, then reloads it through File_Load_Save.LoadSaveSeason.
Imports Ionic.Zip

Module Library_Zip

    Public Sub BackupFile(ByVal sSeason As String)

        'copies current existing year to a backup zip file
        Dim sBackupDir As String = glUserPath + "Backup"
        If glUserOpt.College Then sBackupDir = glUserPath + "Backup_C"
        CreateDir(sBackupDir)

        Dim bOK As Boolean = False
        ' bCnt counts failed attempts; the loop ends on the first success or after 50 failures,
        ' with no pause between tries.
        Dim bCnt = 0
        Do
            bOK = True
            Try

                ' Each attempt builds a new archive, so entries from a failed try are not carried
                ' into the next one.
                Using zip = New Ionic.Zip.ZipFile()
                    zip.AddDirectory(glUserPath + fGetSeasonDir() + "\" + sSeason)

                    AddHandler zip.SaveProgress, AddressOf zip_SaveProgress
                    zip.Save(sBackupDir + "\" + sSeason + ".saz")
                End Using

            Catch ex As Exception
                bOK = False
                bCnt += 1
            End Try
        Loop Until bOK Or bCnt = 50

        If bOK = False Then
            MsgBox("Cannot Backup File")
        End If

    End Sub

    Private Sub zip_SaveProgress(ByVal sender As Object, ByVal e As Ionic.Zip.SaveProgressEventArgs)

        Select Case e.EventType
            Case ZipProgressEventType.Saving_AfterWriteEntry

                ' The text updates on the first entry and whenever EntriesSaved+1 is a multiple of
                ' 20, e.g. EntriesSaved 19 shows "20 of N files...".
                If (((e.EntriesSaved + 1) Mod 20 = 0) Or (e.EntriesSaved = 1)) Then
                    glGlobal.V9Msg.Text = (String.Format("{0} of {1} files...", (e.EntriesSaved + 1), e.EntriesTotal)) + vbCr
                    DoEvents()
                End If
            Case Else

        End Select
    End Sub
    Public Sub RestoreSeason(ByVal sSeason As String, ByVal mMaster As Boolean)
        Dim iError As Integer = 0
        Try
            'restore backup of file over current files
            'get source
            Dim sSource As String = glUserPath + "backup"
            If glUserOpt.College Then sSource = glUserPath + "backup_C"

            If mMaster Then
                sSource = glUserPath + "master"
                If glUserOpt.College Then sSource = glUserPath + "master_C"
            End If

            sSource &= "\" + sSeason + ".saz"
            ' The archive is checked before the existing season folder is deleted, so a bad
            ' archive leaves the current files in place.
            If Not ZipFile.IsZipFile(sSource, True) Then
                RooMessage("Error restoring season" + vbCr + sSeason, "Unable to unzip backup file", "", 2, False)
                Return
            End If

            'remove existing year 
            DeleteDirectory(glUserPath + fGetSeasonDir() + "\" + sSeason)
            ' iError records how far the restore got so the Catch can name the failing step; it is
            ' still 0 if the delete fails.
            iError = 1
            UnZipFile(sSource, glUserPath + fGetSeasonDir() + "\" + sSeason)

            ' glGlobal.Year holds the season only while it loads and is emptied again afterwards,
            ' on success or failure.
            glGlobal.Year = sSeason
            iError = 2
            File_Load_Save.LoadSaveSeason(True, False)
            DoEvents()
            glGlobal.Year = ""

        Catch ex As Exception
            glGlobal.Year = ""
            Dim sError As String = ""
            Select Case iError
                Case 0
                    sError = "Unable to delete directory"
                Case 1
                    sError = "Unable to unzip backup file"
                Case 2
                    sError = "Unable to load season"
            End Select
            RooMessage("Error restoring season" + vbCr + sSeason, sError, "", 2, False)
            ' After any failure the partly restored season folder is removed.
            DeleteDirectory(glUserPath + fGetSeasonDir() + "\" + sSeason)
        End Try

    End Sub

    Public Sub SetMasterForFirstUse()

    End Sub

    Public Sub UnZipFile(ByVal sFile As String, ByVal sDir As String)

        CreateDir(sDir)

        Using zip As ZipFile = ZipFile.Read(sFile)

            Dim bOK As Boolean = True
            Dim bCnt = 0
            ' If the folder could not be created, this returns without extracting and without
            ' raising an error.
            If Not IO.Directory.Exists(sDir) Then Return
            AddHandler zip.ExtractProgress, AddressOf zip_RestoreProgress
            Do

                bOK = True
                Try

                    zip.ExtractAll(sDir, Ionic.Zip.ExtractExistingFileAction.InvokeExtractProgressEvent)
                Catch ex As Exception
                    bOK = False 'the calling routine is told after the last attempt
                    bCnt += 1
                End Try
            Loop Until bCnt = 50 Or bOK

            If bOK = False Then
                ' Raised only after 50 failed attempts; RestoreSeason catches it while iError is
                ' 1.
                Throw New IO.IOException("Cannot Unzip File " + sFile)
            End If

        End Using

    End Sub


    Private Sub zip_RestoreProgress(ByVal sender As Object, ByVal e As Ionic.Zip.ExtractProgressEventArgs)

        Select Case e.EventType
            Case ZipProgressEventType.Extracting_AfterExtractEntry

                ' Same pattern as saving, but updates every 100 entries.
                If (((e.EntriesExtracted + 1) Mod 100 = 0) Or (e.EntriesExtracted = 1)) Then
                    glGlobal.V9Msg.Text = (String.Format("{0} of {1} files...", (e.EntriesExtracted + 1), e.EntriesTotal) + vbCr)
                    DoEvents()
                End If
        End Select
    End Sub

End Module
