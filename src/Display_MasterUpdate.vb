' Lets the user pick which saved master seasons to restore over their current seasons, then
' restores each one. MasterUpdate lists the master files and shows a modal picker with multiple
' selection. MRChanged keeps mUpdate in step with that picker. ActualMasterUpdate asks for
' confirmation and then passes each name in mUpdate to RestoreSeason. The msg field holds
' whichever message window is currently open, so MasterRestore_Cancel and ActualMasterUpdate close
' that window.
#Region "Imports statements"

Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

#End Region

Module Display_MasterUpdate

#Region "Declarations"
    Private msg As New w_message                 'Declare msg instance of Message windows 
    ''' <summary>
    ''' Holds the master names found on disk, without their extension, and is rebuilt on each call
    ''' to MasterUpdate.
    ''' </summary>
    Dim mRestoreM As New Collection(Of String)  'Collection of Available Seasons
    ''' <summary>
    ''' Holds the names currently selected in the picker, and is rebuilt by MRChanged on every
    ''' selection change.
    ''' </summary>
    Dim mUpdate As New Collection(Of String)    'Collection of Seasons we want to Update

#End Region

#Region "Master Update"
    ''' <summary>
    ''' College users read masters from the Master_C folder, and everyone else reads from the Master
    ''' folder.
    ''' </summary>
    Public Sub MasterUpdate()
        Dim mpath = glUserPath & "Master\"
        If glUserOpt.College = True Then mpath = glUserPath & "Master_C\"

        mRestoreM.Clear()
        mUpdate.Clear()

        'get Available masters
        Dim CurrentMaster = New DirectoryInfo(mpath)
        Dim mobjectFiles As FileInfo() = CurrentMaster.GetFiles()
        For Each strFile In mobjectFiles
            ' Only files ending in "saz" are listed, and the last four characters are dropped, so
            ' "Pro2020.saz" becomes "Pro2020".
            If Microsoft.VisualBasic.Right(strFile.Name, 3) = "saz" Then
                mRestoreM.Add(Microsoft.VisualBasic.Left(strFile.Name, Len(strFile.Name) - 4))
            End If
        Next
        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            .Width = glSeasonW.ActualWidth / 3
            ' Gives 14 rows, each 1/30 of the season window's height, so the dialog is 14/30 of
            ' that height.
            .Height = (glSeasonW.ActualHeight / 30) * 14

            Dim mgrid As Grid = New Grid
            .bdr_message.Child = mgrid
            Dim msp As StackPanel
            For mirow = 1 To 14
                Dim mrow = New RowDefinition()
                mrow.Height = New GridLength(glSeasonW.ActualHeight / 30)
                mgrid.RowDefinitions.Add(mrow)
            Next
            mgrid.ColumnDefinitions.Add(New ColumnDefinition) 'Create and add Grid Cells.
            'Title
            msp = New StackPanel
            mgrid.Children.Add(msp)
            Grid.SetRowSpan(msp, 10)
            AddStkTB(msp, "Select Seasons to Update", 0, "CH", "")

            Dim mLB As New ListBox
            msp.Children.Add(mLB)
            mLB.Margin = New Thickness(GetThickness(8))
            mLB.Width = glSeasonW.ActualWidth / 6
            mLB.HorizontalAlignment = HorizontalAlignment.Center
            mLB.SelectionMode = SelectionMode.Multiple
            mLB.MaxHeight = (glSeasonW.ActualHeight / 30) * 9
            ' The handler is attached before any items are added, so each preselection below fires
            ' MRChanged and fills mUpdate before the user touches the list.
            AddHandler mLB.SelectionChanged, AddressOf MRChanged


            For mi = 0 To mRestoreM.Count - 1
                Dim mLI As New ListBoxItem
                mLI.Content = Trim(mRestoreM.Item(mi))
                mLI.Tag = Trim(mRestoreM.Item(mi))
                mLI.FontSize = GetFontSize(14, False)
                mLB.Items.Add(mLI)
                Dim mexist As Boolean = False
                For mp = 0 To glSeasons.Count - 1
                    ' A master matches only a season of the same kind (Pro when not College) and
                    ' the same name. A matching season is preselected only when both InP and Comp
                    ' are False.
                    If glSeasons(mp).Pro = Not glUserOpt.College Then
                        If glSeasons(mp).Name = mRestoreM.Item(mi) Then
                            mexist = True
                            If glSeasons(mp).InP = False Then
                                If glSeasons(mp).Comp = False Then
                                    mLI.IsSelected = True
                                End If
                            End If
                        End If
                    End If
                Next
                ' Masters with no matching season are preselected.
                If mexist = False Then mLI.IsSelected = True
            Next
            msp = New StackPanel
            Grid.SetRow(msp, 11)
            msp.Margin = New Thickness(GetThickness(2))
            msp.Orientation = Orientation.Horizontal
            msp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            mgrid.Children.Add(msp)

            msp.Children.Add(AddButton("Update Selected Seasons", "1", 113, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 6), 1, False, False, False, False, 1, ""))
            msp = New StackPanel
            Grid.SetRow(msp, 12)
            msp.Margin = New Thickness(GetThickness(2))
            msp.Orientation = Orientation.Horizontal
            msp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            mgrid.Children.Add(msp)
            msp.Children.Add(AddButton("Cancel", "2", 115, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 12), 1, False, False, False, False, 1, ""))

        End With
        msg.Owner = glSeasonW
        msg.ShowDialog()
    End Sub
    Public Sub MasterRestore_Cancel()
        msg.Close()
    End Sub
    Public Sub ActualMasterUpdate()
        msg.Close()
        ' The dialog is closed first so the confirmation appears on its own. A MessageReturn of 2
        ' abandons the update and leaves mUpdate unused.
        RooMessage("Master Season Update", "You are updating the selected seasons with the Master Season.", _
                    "This will reset the season any you will lose any games played.", 1, True)
        If glGlobal.MessageReturn = 2 Then
            Exit Sub
        End If

        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)

            ' Each pass puts a new grid into the same window and shows it without blocking, so the
            ' name being restored appears while RestoreSeason runs.
            For mi = 0 To mUpdate.Count - 1
                Dim mgrid As New Grid
                .bdr_message.Child = mgrid
                SetGrid(mgrid, 2, 1, glSeasonW.ActualHeight / 25, "1")

                AddGridTB(mgrid, "Restoring " & mUpdate.Item(mi), glGlobal.hbrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(mgrid, vbCr, glGlobal.fBrush, 1, 0, "CIW", 16, 1, 1, "", "", 0, 0, 0)
                ' Publishes the empty second TextBlock through glGlobal.V9Msg.
                glGlobal.V9Msg = CType(mgrid.Children(mgrid.Children.Count - 1), TextBlock)
                msg.Owner = glSeasonW
                DimScreen()
                msg.Show()
                RestoreSeason(mUpdate.Item(mi), True)
            Next
        End With

        ' The season list and tools are reloaded only after every restore has finished.
        GetSeasons()
        ReShowSeasonTools()
        msg.Close()
        BrightScreen()

    End Sub


#End Region

#Region "Season Selection"
    Private Sub MRChanged(sender As Object, e As SelectionChangedEventArgs)
        e.Handled = True
        mUpdate.Clear()
        ' SelectedItems holds ListBoxItem objects, and their ToString output has the form
        ' "System.Windows.Controls.ListBoxItem: Pro2020". Splitting on ":" and taking element 1
        ' leaves "Pro2020" after trimming.
        For mi = 1 To sender.selecteditems.Count
            Dim mmsg As String()
            mmsg = Split(sender.selecteditems(mi - 1).ToString, ":")
            mUpdate.Add(Trim(mmsg(1)))
        Next

    End Sub

#End Region

End Module
