' Re-saves and backs up every season of the current pro or college mode in one run, showing
' progress in a small message window. For each qualifying season it loads it, sets up master data,
' resets it, saves it and calls BackupFile. OutputSOS only loads each pro season in turn.
Imports System.Windows.Controls

Module Backup_All
    Private msg As New w_message

    Public Sub Backupall()

        msg = New w_message
        With msg
            .bdr_message.Child = Nothing

            SetMsgFormat(msg)
            Dim g As New Grid
            .bdr_message.Child = g

            SetGrid(g, 2, 1, glSeasonW.ActualHeight / 25&, "1")
            g.ColumnDefinitions(0).Width = New System.Windows.GridLength(glSeasonW.ActualWidth / 5)
            AddGridTB(g, "Full Backup", glGlobal.hbrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0.0F, 0.0F)

            AddGridTB(g, vbCr, glGlobal.fBrush, 1, 0, "CIW", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            glGlobal.V9Msg = g.Children.Item(g.Children.Count - 1)
        End With
        DimScreen()
        msg.Owner = glSeasonW
        msg.Show()

        For r = 0 To glSeasons.Count - 1
            ' Seasons are chosen by comparing their Pro flag with the College option and requiring
            ' Type below 8.
            If glSeasons(r).Pro = Not (glUserOpt.College) And glSeasons(r).Type < 8 Then

                glGlobal.Year = glSeasons(r).Name

                glGlobal.V9Msg.Text = "Loading " & glGlobal.Year
                ' Refresh repaints the label so each stage shows while the long call that follows
                ' runs.
                glGlobal.V9Msg.Refresh()
                LoadSaveSeason(True, False)
                SetMasterForFirstUse()

                glGlobal.V9Msg.Text = "Resetting " & glGlobal.Year
                glGlobal.V9Msg.Refresh()
                ResetSeason(glSeasonOpt.KeepInj, glSeasonOpt.KeepQBStarts, False, False, False)

                glGlobal.V9Msg.Text = "Saving " & glGlobal.Year
                glGlobal.V9Msg.Refresh()
                LoadSaveSeason(False, False)

                glGlobal.V9Msg.Text = "Backing Up " & glGlobal.Year
                glGlobal.V9Msg.Refresh()
                BackupFile(glGlobal.Year)

            End If
        Next

        msg.Close()

        BrightScreen()

    End Sub 'pre 2014 backup

#Region "test"
    ''' <summary>
    ''' Only loads each pro season in turn, so the last one listed stays loaded.
    ''' </summary>
    Public Sub OutputSOS()
        For z = 0 To glSeasons.Count - 1
            If glSeasons(z).Pro = True Then
                glGlobal.Year = glSeasons(z).Name

                LoadSaveSeason(True, False)
            End If
        Next

    End Sub
#End Region
End Module
