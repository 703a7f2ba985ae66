' Builds and drives the encyclopedia setup screen, with panels to create, open, delete, rename and
' update encyclopedias, each of which is stored as a subfolder under the user's Encyclopedia
' folder. GetEnc gathers three lists: franchise definition files, qualifying season names and the
' existing encyclopedia folders. ReShowEnc then rebuilds every panel from those lists. Selection
' and text handlers copy the user's choices into module fields, and the button routines
' (EncCreate, EncUpdate, EncLoad, Enc_Rename, Enc_Delete) read those fields. Each combo box keeps
' its item names in Tag, joined by "*", and its handler splits Tag and indexes the result by
' SelectedIndex.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.IO.Directory
Imports System.Security.AccessControl
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Enc_Setup
    ''' <summary>
    ''' Names of seasons that pass the filter in GetEnc (Pro, not playoff, not tourney, Comp, Type
    ''' other than 9). Both season list boxes, in ShowEnc and ShowEncEdit, are filled from it.
    ''' </summary>
    Private mSeasonsEnc As New Collection(Of String)
#Region ":::Menu Option and Utility Section - Open Season Tools:::"
    ''' <summary>
    ''' Message window shared by the delete, rename, create and update routines. Each of them
    ''' replaces it with a new instance before showing progress.
    ''' </summary>
    Dim msg As New w_message
    ''' <summary>
    ''' Seasons picked for a new encyclopedia. Once the selection has changed, index 0 is always an
    ''' empty placeholder, so readers start at 1. Count is 0 until the selection changes after the
    ''' list is built.
    ''' </summary>
    Private mSeasonsEncSel As New Collection(Of String)
    ''' <summary>
    ''' Seasons picked in the Update panel, following the same layout as mSeasonsEncSel: index 0 is
    ''' an empty placeholder once the selection changes, and the count stays 0 before that.
    ''' </summary>
    Private mSeasonsEncEdit As New Collection(Of String)
    ''' <summary>
    ''' Franchise definition names without their extension. "Default" is always entry 0, even when
    ''' Default.txt is absent, and the other .txt files in the user's Franchises folder follow it.
    ''' </summary>
    Private mFranchiseFiles As New Collection(Of String)
    ''' <summary>
    ''' Entry point for the screen. It sets the header, rebuilds all panels through ReShowEnc and
    ''' switches the view with HideShow. On the first visit only, it records that the screen was
    ''' opened, saves the user options and shows help.
    ''' </summary>
    Public Sub ShowEncSetup()
        Dim xLeft As Point
        xLeft = New Point
        xLeft.X = 0
        xLeft.Y = 0

        Dim xRight As Point
        xRight = New Point
        xRight.X = 1
        xRight.Y = 0

        glSeasonW.lblOptionsName.FontSize = GetFontSize(18)
        glSeasonW.lblSeasonToolsName.Content = "Encyclopedia Setup"

        SetHeader(glSeasonW.bdrSeasonTools, True, glSeasonW.imgSeasonToolsLogo)
        glSeasonW.imgSeasonToolsLogo.Tag = "190701"
        glSeasonW.imgSeasonToolsLogo.Cursor = Cursors.Hand

        ReShowEnc()

        Mouse.OverrideCursor = Cursors.Wait

        glGlobal.MainToOpt = True
        glUserOpt.College = False

        HideShow(22)
        ' The flag is saved before help is shown, so the help appears only on the first visit,
        ' even if later code fails.
        If glUserOpt.EncOpened = False Then
            glUserOpt.EncOpened = True
            SaveUserOptions()
            ShowHelp(19, 7, 1)
        End If
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' Source name for a rename. It starts as the first folder when the panel is built and then
    ''' follows the combo selection.
    ''' </summary>
    Dim mRenameEncFrom As String
    ''' <summary>
    ''' Target name for a rename. It starts as the prompt text and afterwards tracks every edit in
    ''' the text box.
    ''' </summary>
    Dim mRenameEncTo As String
    ''' <summary>
    ''' Builds the Rename panel, but only when at least one encyclopedia folder exists. It appends
    ''' to stk_SeasonTools2 after the Open and Delete panels, so it relies on ShowEncSelect having
    ''' cleared that stack earlier in ReShowEnc.
    ''' </summary>
    Public Sub ShowEncRename()

        Dim MainGrid As Grid
        Dim tbOptName As String
        Dim myTB As TextBlock
        Dim comboSelect As ComboBox
        Dim item As New ComboBoxItem
        Dim myStack As New StackPanel

        If mEnc.Count > 0 Then
            MainGrid = AddGridStructureOption("Encyclopedia Rename", glSeasonW.stk_SeasonTools2, glSeasonW)
            Dim Rows As RowDefinition
            For i As Integer = 0 To 6
                Rows = New RowDefinition
                MainGrid.RowDefinitions.Add(Rows)
            Next

            myStack = New StackPanel
            Grid.SetRow(myStack, 1)
            myStack.Orientation = Orientation.Horizontal
            myStack.HorizontalAlignment = HorizontalAlignment.Center
            MainGrid.Children.Add(myStack)

            tbOptName = "Select Encyclopedia to Rename"
            AddGridTB(MainGrid, tbOptName, glGlobal.fBrush, 2, 0 _
                                      , "CB", 16, 1, 1)

            comboSelect = GetNewComboBox()
            comboSelect.Background = New SolidColorBrush(glSkin.Back_L)
            comboSelect.Margin = New Thickness(2)
            comboSelect.FontSize = GetFontSize(16)
            comboSelect.Foreground = Brushes.Black
            comboSelect.MinWidth = glSeasonW.ActualWidth / 10

            For i As Integer = 0 To mEnc.Count - 1
                item.FontSize = GetFontSize(16)
                item = New ComboBoxItem
                item.Margin = New Thickness(2, 2, 5, 2)
                item.Foreground = Brushes.Black
                item.Background = New SolidColorBrush(glSkin.Back_L)
                item.Content = mEnc(i)
                ' Tag grows by "name*" for each item. For folders A and B it becomes "A*B*", which
                ' Split turns into {"A","B",""}, so SelectedIndex 1 maps straight to "B".
                comboSelect.Tag &= mEnc(i) & "*"
                comboSelect.Items.Add(item)
            Next
            ' Default used if the selection event never changes the value.
            mRenameEncFrom = mEnc(0)
            Grid.SetRow(comboSelect, 3)
            MainGrid.Children.Add(comboSelect)
            ' The handler is attached before SelectedIndex is set, so setting index 0 fires it and
            ' sets mRenameEncFrom from Tag.
            AddHandler comboSelect.SelectionChanged, AddressOf EncRename_Selection
            comboSelect.SelectedIndex = 0

            myStack = New StackPanel
            Grid.SetRow(myStack, 5)
            Grid.SetRowSpan(myStack, 3)
            myStack.Orientation = Orientation.Vertical
            myStack.HorizontalAlignment = HorizontalAlignment.Center
            MainGrid.Children.Add(myStack)

            Dim tb As New TextBox
            tb.Background = New SolidColorBrush(glSkin.Back_VD)
            tb.Foreground = New SolidColorBrush(glSkin.Fore)
            tb.VerticalAlignment = VerticalAlignment.Bottom
            tb.HorizontalAlignment = HorizontalAlignment.Left
            tb.FontSize = GetFontSize(14)
            tb.HorizontalContentAlignment = HorizontalAlignment.Left
            tb.Margin = New Thickness(GetThickness(5))
            tb.Width = (glSeasonW.ActualWidth) / 6
            ' The prompt text doubles as the starting target name, so pressing Rename without
            ' typing submits that literal text.
            mRenameEncTo = "Enter Re-named Encyclopedia Name"
            tb.Text = mRenameEncTo
            myStack.Children.Add(tb)
            AddHandler tb.TextChanged, AddressOf EncRename_Name_Change

            myStack.Children.Add(AddButton("Rename", "0", 2599, , , , , , , , , CInt(glSeasonW.ActualWidth / 15)))
        End If

    End Sub

    Private Sub EncRename_Name_Change(ByVal sender As Object _
                                     , ByVal e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True
        ' Late-bound read of the TextBox text; the field is updated on every keystroke.
        mRenameEncTo = sender.text

    End Sub
    Private Sub EncRename_Selection(ByVal sender As Object _
                                     , ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        ' Same Tag/SelectedIndex lookup as the other combo handlers; the trailing empty element
        ' from the final "*" is never reached by a valid index.
        Dim sTag() As String = Split(CType(sender, FrameworkElement).Tag, "*")
        mRenameEncFrom = sTag(sender.selectedindex)

    End Sub
    ''' <summary>
    ''' Names of the subfolders of the user's Encyclopedia folder, in the order GetDirectories
    ''' returns them. Every encyclopedia combo box lists them in this order.
    ''' </summary>
    Dim mEnc As New Collection(Of String)
    ''' <summary>
    ''' Refreshes the module lists. It first seeds the user's Franchises folder with Default.txt and
    ''' AAFC.txt, copying each from program data only when the user copy is missing and the source
    ''' exists, so user edits are never overwritten. It then lists franchise files, replaces the
    ''' header Close button, filters seasons and lists the encyclopedia folders.
    ''' </summary>
    Public Sub GetEnc()

        If File.Exists(glUserPath & "Data\Franchises\Default.txt") = False And File.Exists(glPath & "data\Franchises.dat") Then
            File.Copy(glPath & "data\Franchises.dat", glUserPath & "Data\Franchises\Default.txt")
        End If

        If File.Exists(glUserPath & "Data\Franchises\AAFC.txt") = False And File.Exists(glPath & "data\AAFC.txt") Then
            File.Copy(glPath & "data\AAFC.txt", glUserPath & "Data\Franchises\AAFC.txt")
        End If

        mFranchiseFiles.Clear()
        ' "Default" goes in by name, and Default.txt is skipped in the loop below, so it appears
        ' exactly once and stays first.
        mFranchiseFiles.Add("Default")

        Dim filepath As String = glUserPath & "Data\Franchises"
        Dim drinfo As New DirectoryInfo(filepath)
        Dim flinfo As FileInfo() = drinfo.GetFiles
        For Each fl In flinfo
            ' Takes names whose last three characters are "txt" (case-sensitive), then drops four
            ' characters to remove ".txt". For example, "AAFC.txt" becomes "AAFC".
            If Right(fl.Name, 3) = "txt" And fl.Name <> "Default.txt" Then
                mFranchiseFiles.Add(Left(fl.Name, Len(fl.Name) - 4))
            End If
        Next


        mSeasonsEnc.Clear()
        Dim myStack = New StackPanel
        Grid.SetColumn(myStack, 2)
        myStack.Orientation = Orientation.Horizontal
        myStack.HorizontalAlignment = HorizontalAlignment.Center
        ' Takes out the Close panel an earlier visit left in column 2, so only one stays.
        For k As Integer = glSeasonW.g_SeasonTools_Header.Children.Count - 1 To 0 Step -1
            If Grid.GetColumn(glSeasonW.g_SeasonTools_Header.Children(k)) = 2 Then glSeasonW.g_SeasonTools_Header.Children.RemoveAt(k)
        Next
        glSeasonW.g_SeasonTools_Header.Children.Add(myStack)

        myStack.Children.Add(AddButton("Close", "0", 21, , , , , , , , , CInt(glSeasonW.ActualWidth / 20)))

        ' A season is kept only when it is Pro, Comp, neither playoff nor tourney, and its Type is
        ' not 9.
        For i As Integer = 0 To glSeasons.Count - 1
            With glSeasons(i)
                If .Pro Then
                    If .playoff = False And .Tourney = False Then
                        If .Comp Then
                            If .Type <> 9 Then
                                mSeasonsEnc.Add(.Name)
                            End If
                        End If
                    End If
                End If
            End With
        Next

        Dim filepath1 As String = glUserPath & "Encyclopedia\"
        Dim drinfo1 As New DirectoryInfo(filepath1)
        Dim dirinfo1 As DirectoryInfo() = drinfo1.GetDirectories

        ' Cleared and refilled, so the panels rebuilt after a delete or rename show the folders
        ' currently on disk.
        mEnc.Clear()
        For Each dr As DirectoryInfo In dirinfo1
            mEnc.Add(dr.Name)
        Next
    End Sub
    ''' <summary>
    ''' The order matters. GetEnc must fill the lists first. ShowEncSelect clears stk_SeasonTools2
    ''' and stk_SeasonTools3, then Delete and Rename append to stk_SeasonTools2, and ShowEncEdit
    ''' clears and refills stk_SeasonTools3. Calling Delete or Rename before ShowEncSelect would
    ''' have their panels wiped.
    ''' </summary>
    Public Sub ReShowEnc()
        GetEnc()
        ShowEnc()
        ShowEncSelect()
        ShowEncDelete()
        ShowEncEdit()
        ShowEncRename()
    End Sub
    ''' <summary>
    ''' Builds the delete picker. It returns at once when no folder exists, because mEnc(0) below
    ''' needs at least one entry.
    ''' </summary>
    Public Sub ShowEncDelete()

        Dim MainGrid As Grid
        Dim tbOptName As String
        Dim myTB As TextBlock
        Dim comboSelect As ComboBox
        Dim item As New ComboBoxItem
        Dim myStack As New StackPanel

        If mEnc.Count = 0 Then Return
        MainGrid = AddGridStructureOption("Season Deletion", glSeasonW.stk_SeasonTools2, glSeasonW)
        Dim Rows As RowDefinition
        For i As Integer = 0 To 4
            Rows = New RowDefinition
            MainGrid.RowDefinitions.Add(Rows)
        Next

        myStack = New StackPanel
        Grid.SetRow(myStack, 2)
        myStack.Orientation = Orientation.Horizontal
        myStack.HorizontalAlignment = HorizontalAlignment.Center
        MainGrid.Children.Add(myStack)

        tbOptName = "Select Encyclopedia to DELETE"
        AddGridTB(MainGrid, tbOptName, glGlobal.fBrush, 1, 0 _
                                  , "CB", 16, 1, 1)

        comboSelect = GetNewComboBox()
        comboSelect.Background = New SolidColorBrush(glSkin.Back_L)
        comboSelect.Margin = New Thickness(2)
        comboSelect.FontSize = GetFontSize(16)
        comboSelect.Foreground = Brushes.Black
        comboSelect.MinWidth = glSeasonW.ActualWidth / 10

        For i As Integer = 0 To mEnc.Count - 1
            item.FontSize = GetFontSize(16)
            item = New ComboBoxItem
            item.Margin = New Thickness(2, 2, 5, 2)
            item.Foreground = Brushes.Black
            item.Background = New SolidColorBrush(glSkin.Back_L)
            item.Content = mEnc(i)
            comboSelect.Tag &= mEnc(i) & "*"
            comboSelect.Items.Add(item)
        Next
        ' Default target if the selection event does not change it.
        mDeleteF = mEnc(0)
        Grid.SetRow(comboSelect, 3)
        myStack.Children.Add(comboSelect)
        ' AddressOf binds to the Enc_Delete overload that takes SelectionChangedEventArgs, which
        ' keeps it apart from the button-driven Enc_Delete below.
        AddHandler comboSelect.SelectionChanged, AddressOf Enc_Delete
        comboSelect.SelectedIndex = 0


        myStack.Children.Add(AddButton("DELETE", "0", 227, , , , , , , , , CInt(glSeasonW.ActualWidth / 15),,, True))
    End Sub
    ''' <summary>
    ''' Name of the folder under Encyclopedia that Enc_Delete removes.
    ''' </summary>
    Private mDeleteF As String
    ''' <summary>
    ''' Selection overload: records which folder the DELETE button will act on, using the
    ''' Tag/SelectedIndex lookup.
    ''' </summary>
    Private Sub Enc_Delete(ByVal sender As Object _
                                     , ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim sTag() As String = Split(CType(sender, FrameworkElement).Tag, "*")
        mDeleteF = sTag(sender.selectedindex)

    End Sub
    ''' <summary>
    ''' Performs the deletion. It closes the window msg holds (Enc_Delete_Confirm leaves its dialog
    ''' there) and shows a non-modal progress message. It then removes the chosen folder and
    ''' everything in it, and rebuilds the panels so the lists match the disk whether or not the
    ''' delete succeeded.
    ''' </summary>
    Public Sub Enc_Delete(ByVal sender As Object _
                               , ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        msg.Close()
        msg = New w_message()

        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)

            Dim myGrid As New Grid
            .bdr_message.Child = myGrid

            SetGrid(myGrid, 2, 1, CSng(glSeasonW.ActualHeight / 25), "1")

            AddGridTB(myGrid, "Deleting " & mDeleteF _
                            , glGlobal.hbrush, 0, 0, "C", 16, 1, 1)
            AddGridTB(myGrid, "In Progress.....", glGlobal.fBrush, 1, 0, "CIW", 16, 1, 1)

            ' Points V9Msg at the last text block added, which is the "In Progress" line.
            glGlobal.V9Msg = myGrid.Children(myGrid.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        DimScreen()
        msg.Show()

        Dim sLoc As String = glUserPath & "Encyclopedia\" & mDeleteF
        ' Lets the progress window paint before the blocking directory delete starts.
        DoEvents()

        Try
            Dim di As New IO.DirectoryInfo(sLoc)
            ' A recursive delete: files and subfolders go with the folder. Any exception lands in
            ' the Catch below.
            di.Delete(True)
            ReShowEnc()

        Catch
            RooMessage("DELETION FAILED", "Unable to Delete the Encyclopedia" _
                             , "Please close SAT and manually delete the season.")

        End Try
        ReShowEnc()


        msg.Close()
        BrightScreen()


    End Sub
    ''' <summary>
    ''' Closes the confirmation dialog and restores the dimmed main window.
    ''' </summary>
    Public Sub Enc_Delete_Cancel(ByVal sender As Object _
                               , ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        msg.Close()
        BrightScreen()

    End Sub
    ''' <summary>
    ''' Asks for confirmation unless fBlocked reports the screen busy. The dialog is stored in msg
    ''' and shown modally, so this routine waits until the dialog closes and then restores
    ''' brightness.
    ''' </summary>
    Public Sub Enc_Delete_Confirm(ByVal sender As Object _
                               , ByVal e As System.Windows.RoutedEventArgs)

        e.Handled = True
        If fBlocked() = True Then Return

        msg = New w_message()

        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)

            Dim myGrid As New Grid
            .bdr_message.Child = myGrid

            SetGrid(myGrid, 4, 1, CSng(glSeasonW.ActualHeight / 25), "1")

            AddGridTB(myGrid, "Deleting " & mDeleteF _
                            , glGlobal.hbrush, 0, 0, "C", 16, 1, 1)

            Dim myStack = New StackPanel
            Grid.SetRow(myStack, 1)
            Grid.SetRowSpan(myStack, 3)
            myStack.Orientation = Orientation.Vertical
            myStack.HorizontalAlignment = HorizontalAlignment.Center
            myGrid.Children.Add(myStack)
            myStack.Children.Add(AddButton("DELETE", "0", 226, , , , , , , , , CInt(glSeasonW.ActualWidth / 15),,, True, True))

            myStack.Children.Add(AddButton("Cancel", "0", 228, , , , , , , , , CInt(glSeasonW.ActualWidth / 15),,, False, True))
        End With


        msg.Owner = glSeasonW
        DimScreen()
        msg.ShowDialog()
        BrightScreen()

    End Sub
    ''' <summary>
    ''' Leaves the setup screen. It clears the MainToOpt flag that ShowEncSetup set and returns to
    ''' the main view, unless fBlocked reports the screen busy.
    ''' </summary>
    Public Sub Enc_Close(ByVal sender As Object _
                   , ByVal e As System.Windows.RoutedEventArgs)

        e.Handled = True
        If fBlocked() = True Then Return
        glGlobal.MainToOpt = False
        HideShow(0)
        SetUpMainScreen()
    End Sub
    ''' <summary>
    ''' Name for a new encyclopedia. ShowEnc seeds it with the prompt text, and EncCreate copies it
    ''' to glGlobal.Enc.
    ''' </summary>
    Private mEncName As String = ""
    Private Sub EncName_Change(ByVal sender As Object _
                                    , ByVal e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True
        mEncName = sender.text

    End Sub
    ''' <summary>
    ''' Builds the Open panel. It also clears stk_SeasonTools2 and stk_SeasonTools3, which makes it
    ''' the first panel-builder in ReShowEnc to touch those stacks.
    ''' </summary>
    Public Sub ShowEncSelect()

        Dim MainGrid As Grid
        Dim tbOptName As String
        Dim myTB As TextBlock
        Dim comboSelect As ComboBox
        Dim item As New ComboBoxItem
        Dim myStack As New StackPanel

        glSeasonW.stk_SeasonTools2.Children.Clear()
        glSeasonW.stk_SeasonTools3.Children.Clear()

        If mEnc.Count > 0 Then
            MainGrid = AddGridStructureOption("Open Encyclopedia", glSeasonW.stk_SeasonTools2, glSeasonW)
            Dim Rows As RowDefinition
            For i As Integer = 0 To 6
                Rows = New RowDefinition
                MainGrid.RowDefinitions.Add(Rows)
            Next

            myStack = New StackPanel
            Grid.SetRow(myStack, 1)
            myStack.Orientation = Orientation.Horizontal
            myStack.HorizontalAlignment = HorizontalAlignment.Center
            MainGrid.Children.Add(myStack)

            tbOptName = "Select Encyclopedia"
            AddGridTB(MainGrid, tbOptName, glGlobal.fBrush, 2, 0 _
                                      , "CB", 16, 1, 1)

            comboSelect = GetNewComboBox()
            comboSelect.Background = New SolidColorBrush(glSkin.Back_L)
            comboSelect.Margin = New Thickness(2)
            comboSelect.FontSize = GetFontSize(16)
            comboSelect.Foreground = Brushes.Black
            comboSelect.MinWidth = glSeasonW.ActualWidth / 10

            For i As Integer = 0 To mEnc.Count - 1
                item.FontSize = GetFontSize(16)
                item = New ComboBoxItem
                item.Margin = New Thickness(2, 2, 5, 2)
                item.Foreground = Brushes.Black
                item.Background = New SolidColorBrush(glSkin.Back_L)
                item.Content = mEnc(i)
                comboSelect.Tag &= mEnc(i) & "*"
                comboSelect.Items.Add(item)
            Next
            ' Default for EncLoad if the selection event does not change it.
            mEncOpen = mEnc(0)
            Grid.SetRow(comboSelect, 3)
            MainGrid.Children.Add(comboSelect)
            AddHandler comboSelect.SelectionChanged, AddressOf Enc_Selection
            comboSelect.SelectedIndex = 0

            myStack = New StackPanel
            Grid.SetRow(myStack, 5)
            myStack.Orientation = Orientation.Horizontal
            myStack.HorizontalAlignment = HorizontalAlignment.Center
            MainGrid.Children.Add(myStack)

            myStack.Children.Add(AddButton("Load", "0", 133, , , , , , , , , CInt(glSeasonW.ActualWidth / 10)))
        End If

    End Sub
    ''' <summary>
    ''' Folder that EncLoad opens.
    ''' </summary>
    Private mEncOpen As String = ""
    Private Sub Enc_Selection(ByVal sender As Object _
                                 , ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim sTag() As String = Split(CType(sender, FrameworkElement).Tag, "*")
        mEncOpen = sTag(sender.selectedindex)
    End Sub
#End Region
    ''' <summary>
    ''' Validates a proposed name. It returns False when IsInvalidDir rejects the name, or when a
    ''' folder of that name exists under fGetSeasonDir() and the overwrite prompt leaves
    ''' MessageReturn at 2. In every other case it returns True.
    ''' </summary>
    Public Function fEncOK(ByVal sName As String) As Boolean


        If IsInvalidDir(sName) = True Then
            RooMessage("Season Creation", "Invalid Season Name (<>:" & Chr(34) & "/\|?*$@)", "Please enter new name")
            Return False
        End If

        If Exists(glUserPath & fGetSeasonDir() & "\" & sName) Then
            RooMessage("Season Creation", "Season game already exists", "Overwrite?", 1)
            If glGlobal.MessageReturn = 2 Then
                Return False
            Else
                Return True
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Builds the New Encyclopedia panel: a name box, a multi-select season list, a "By Franchise"
    ''' check box, a franchise-file combo and a Create button. Clearing mSeasonsEncSel here makes
    ''' its count 0 until the user touches the list.
    ''' </summary>
    Public Sub ShowEnc()
        glSeasonW.stk_SeasonTools1.Children.Clear()
        mSeasonsEncSel.Clear()
        Dim MainGrid As Grid
        Dim myStack As New StackPanel

        MainGrid = AddGridStructureOption("New Encyclopedia", glSeasonW.stk_SeasonTools1, glSeasonW)
        myStack.Orientation = Orientation.Vertical
        myStack.HorizontalAlignment = HorizontalAlignment.Center
        Grid.SetRow(myStack, 2)

        'Another Hack - Add a row to the Grid
        MainGrid.RowDefinitions.Add(New RowDefinition)
        ' Setting RowDefinitions(2) needs three rows, so this relies on the grid from
        ' AddGridStructureOption already holding at least one row before these two are added.
        MainGrid.RowDefinitions.Add(New RowDefinition)
        MainGrid.RowDefinitions(1).Height = New GridLength(GetFontSize(25))
        MainGrid.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight * 0.75)

        MainGrid.Children.Add(myStack)
        ' A span of 99 is more than the row count; WPF clamps it, so the stack covers every row
        ' from row 2 down.
        Grid.SetRowSpan(myStack, 99)
        'Target Name
        AddStkTB(myStack, "Encyclopedia Name", , "Y")

        Dim tb As TextBox
        tb = GetTextBox()
        tb.HorizontalAlignment = HorizontalAlignment.Center
        tb.Width = glSeasonW.ActualWidth / 5

        tb.Text = "Enter Encyclopedia Name"
        AddHandler tb.TextChanged, AddressOf EncName_Change
        ' Text was set before the handler was attached, so no event fired; this line syncs the
        ' field with the prompt text.
        mEncName = tb.Text

        myStack.Children.Add(tb)

        AddStkTB(myStack, "Select Season(s)", , "CH")

        Dim xLB As New ListBox
        myStack.Children.Add(xLB)
        xLB.Margin = New Thickness(GetThickness(8))
        xLB.Width = glSeasonW.ActualWidth / 6
        xLB.HorizontalAlignment = HorizontalAlignment.Center
        xLB.SelectionMode = SelectionMode.Extended
        xLB.MaxHeight = (glSeasonW.ActualHeight) * 0.5
        ' Each change rebuilds mSeasonsEncSel from the whole current selection.
        AddHandler xLB.SelectionChanged, AddressOf EncSeasonChanged


        Dim j As Integer
        For j = 0 To mSeasonsEnc.Count - 1
            Dim item As New ListBoxItem
            item.Content = Trim(mSeasonsEnc(j))
            item.Tag = Trim(mSeasonsEnc(j))
            item.FontSize = GetFontSize(14)
            xLB.Items.Add(item)
        Next

        Dim cb As New CheckBox
        cb.Foreground = glGlobal.fBrush
        cb.VerticalAlignment = VerticalAlignment.Bottom
        cb.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
        Dim myTB As New TextBlock
        myTB.FontSize = GetFontSize(16)
        myTB.TextWrapping = TextWrapping.Wrap
        myTB.VerticalAlignment = VerticalAlignment.Center
        myTB.TextAlignment = TextAlignment.Left
        myTB.Text = "By Franchise"

        ' The box starts unchecked and the flag starts False. EncbyFranchise_Click only toggles
        ' the flag, so the two stay in step only if they begin in step.
        cb.IsChecked = False
        mByFranchise = False

        cb.Content = myTB
        myStack.Children.Add(cb)

        AddHandler cb.Checked, AddressOf EncbyFranchise_Click
        AddHandler cb.Unchecked, AddressOf EncbyFranchise_Click

        AddStkTB(myStack, "Franchise Definitions", , "CH")

        Dim comboSelect As ComboBox
        comboSelect = GetNewComboBox()
        comboSelect.Background = New SolidColorBrush(glSkin.Back_L)

        comboSelect.Margin = New Thickness(2)
        comboSelect.FontSize = GetFontSize(16)
        comboSelect.Foreground = Brushes.Black
        comboSelect.MinWidth = glSeasonW.ActualWidth / 10

        For i As Integer = 0 To mFranchiseFiles.Count - 1
            Dim item As New ComboBoxItem
            item.FontSize = GetFontSize(16)
            item = New ComboBoxItem
            item.Margin = New Thickness(2, 2, 5, 2)
            item.Foreground = Brushes.Black
            item.Background = New SolidColorBrush(glSkin.Back_L)
            item.Content = mFranchiseFiles(i)
            comboSelect.Tag &= mFranchiseFiles(i) & "*"
            comboSelect.Items.Add(item)
        Next
        ' Default franchise file is always "Default", entry 0.
        mThisFranchiseFile = mFranchiseFiles(0)
        myStack.Children.Add(comboSelect)
        AddHandler comboSelect.SelectionChanged, AddressOf FRanchise_Selection
        comboSelect.SelectedIndex = 0
        myStack.Children.Add(AddButton("Create Encyclopedia", "0", 132, , , , , , , , , CInt(glSeasonW.ActualWidth / 10)))


    End Sub
    ''' <summary>
    ''' Builds the Update panel. The first combo item is a hidden placeholder with an empty Tag
    ''' entry, so real folders start at index 1. The season list appears only when mEncEdit names an
    ''' existing folder. Its entries come from mSeasonsEnc, minus the years already recorded in that
    ''' encyclopedia's Year.e10.
    ''' </summary>
    Public Sub ShowEncEdit()
        Dim MainGrid As Grid
        Dim tbOptName As String
        Dim myTB As TextBlock
        Dim item As New ComboBoxItem
        Dim myStack As New StackPanel

        glSeasonW.stk_SeasonTools3.Children.Clear()
        mSeasonsEncEdit.Clear()
        Dim comboSelect As ComboBox = GetNewComboBox()


        If mEnc.Count > 0 Then
            MainGrid = AddGridStructureOption("Update Encyclopedia", glSeasonW.stk_SeasonTools3, glSeasonW)
            Dim Rows As RowDefinition
            For i As Integer = 0 To 3
                Rows = New RowDefinition
                MainGrid.RowDefinitions.Add(Rows)
            Next

            Dim selectStack As New StackPanel
            Grid.SetRow(selectStack, 1)
            selectStack.Orientation = Orientation.Horizontal
            selectStack.HorizontalAlignment = HorizontalAlignment.Center
            MainGrid.Children.Add(selectStack)

            comboSelect = GetNewComboBox()
            comboSelect.Background = New SolidColorBrush(glSkin.Back_L)
            comboSelect.Margin = New Thickness(2)
            comboSelect.FontSize = GetFontSize(16)
            comboSelect.Foreground = Brushes.Black
            comboSelect.MinWidth = glSeasonW.ActualWidth / 10

            Dim SelIndex As Integer = 0
            item.FontSize = GetFontSize(16)
            item = New ComboBoxItem
            item.Margin = New Thickness(2, 2, 5, 2)
            item.Foreground = Brushes.Black
            item.Background = New SolidColorBrush(glSkin.Back_L)
            item.Content = "Select Encyclopedia"
            item.Visibility = Visibility.Collapsed

            ' The leading "*" gives the placeholder an empty Tag slot. For folders A and B, Tag
            ' becomes "*A*B*", which splits to {"","A","B",""}, so index 2 yields "B".
            comboSelect.Tag &= "*"
            comboSelect.Items.Add(item)
            For i As Integer = 0 To mEnc.Count - 1
                item.FontSize = GetFontSize(16)
                item = New ComboBoxItem
                item.Margin = New Thickness(2, 2, 5, 2)
                item.Foreground = Brushes.Black
                item.Background = New SolidColorBrush(glSkin.Back_L)
                item.Content = mEnc(i)
                comboSelect.Tag &= mEnc(i) & "*"
                comboSelect.Items.Add(item)
                If mEnc(i) = mEncEdit Then
                    ' Offsets by one for the placeholder. With mEncEdit "B" and mEnc {"A","B"},
                    ' the match at i=1 gives SelIndex 2.
                    SelIndex = i + 1
                End If
            Next
            mEncOpen = mEnc(0)
            Grid.SetRow(comboSelect, 1)
            MainGrid.Children.Add(comboSelect)
            comboSelect.SelectedIndex = SelIndex
            ' The handler is attached after SelectedIndex is set, so the initial selection does
            ' not fire Enc_Amend. Enc_Amend calls ReShowEnc, which rebuilds this combo, so firing
            ' here would keep rebuilding the panel.
            AddHandler comboSelect.SelectionChanged, AddressOf Enc_Amend

            ' If the remembered folder is not in the list, it is forgotten, and the panel stops at
            ' the combo box.
            If SelIndex = 0 Then mEncEdit = ""
            If mEncEdit = "" Then Return

            myStack.Orientation = Orientation.Vertical
            myStack.HorizontalAlignment = HorizontalAlignment.Center
            Grid.SetRow(myStack, 2)

            'Another Hack - Add a row to the Grid
            MainGrid.RowDefinitions.Add(New RowDefinition)
            MainGrid.RowDefinitions.Add(New RowDefinition)
            MainGrid.RowDefinitions(1).Height = New GridLength(GetFontSize(25))
            MainGrid.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight * 0.75)

            MainGrid.Children.Add(myStack)
            Grid.SetRowSpan(myStack, 99)
            'Load the enc year file

            Dim sPath As String = glUserPath & "Encyclopedia\" & mEncEdit
            ' LSBinary is given glEncYear and the folder's Year.e10. The loop below then compares
            ' glEncYear names from index 1 upward.
            LSBinary(glEncYear, sPath & "\Year.e10", True)

            AddStkTB(myStack, "Select Season(s) to Add", , "CH")

            Dim xLB As New ListBox
            myStack.Children.Add(xLB)
            xLB.Margin = New Thickness(GetThickness(8))
            xLB.Width = glSeasonW.ActualWidth / 6
            xLB.HorizontalAlignment = HorizontalAlignment.Center
            xLB.SelectionMode = SelectionMode.Extended
            xLB.MaxHeight = (glSeasonW.ActualHeight) * 0.5

            AddHandler xLB.SelectionChanged, AddressOf EncSeasonEditChanged

            For j As Integer = 0 To mSeasonsEnc.Count - 1
                Dim item1 As New ListBoxItem
                item1.Content = Trim(mSeasonsEnc(j))
                item1.Tag = Trim(mSeasonsEnc(j))
                item1.FontSize = GetFontSize(14)
                xLB.Items.Add(item1)
                For k As Integer = 1 To glEncYear.Count - 1
                    ' Collapses seasons already present in the encyclopedia, so only new seasons
                    ' can be picked.
                    If Trim(mSeasonsEnc(j)) = glEncYear(k).Name Then item1.Visibility = System.Windows.Visibility.Collapsed
                Next
            Next

            myStack.Children.Add(AddButton("Update Encyclopedia", "0", 135, , , , , , , , , CInt(glSeasonW.ActualWidth / 10)))

        End If


    End Sub
    ''' <summary>
    ''' Folder chosen for update. It persists across ReShowEnc, so the rebuilt Update panel
    ''' reselects it and shows its season list.
    ''' </summary>
    Private mEncEdit As String = ""
    ''' <summary>
    ''' Ignores the placeholder (index 0) and an empty selection (-1). Otherwise it records the
    ''' folder and rebuilds every panel, so ShowEncEdit can show that folder's seasons.
    ''' </summary>
    Private Sub Enc_Amend(ByVal sender As Object _
                            , ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        If sender.selectedindex < 1 Then Return
        Dim sTag() As String = Split(CType(sender, FrameworkElement).Tag, "*")
        mEncEdit = sTag(sender.selectedindex)
        ReShowEnc()
    End Sub
    Private Sub FRanchise_Selection(ByVal sender As Object _
                            , ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim sTag() As String = Split(CType(sender, FrameworkElement).Tag, "*")
        ' Stores the chosen franchise definition name for EncCreate.
        mThisFranchiseFile = sTag(sender.selectedindex)
    End Sub
    Private mByFranchise As Boolean
    ''' <summary>
    ''' Wired to both Checked and Unchecked, so flipping the flag on every event keeps it equal to
    ''' the box state.
    ''' </summary>
    Public Sub EncbyFranchise_Click(ByVal sender As Object _
                          , ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        mByFranchise = Not mByFranchise
    End Sub
    Private mThisFranchiseFile As String
    ''' <summary>
    ''' Creates an encyclopedia. It passes name and franchise settings through globals and calls
    ''' fCreateEncyclopedia with mSeasonsEncSel.Count, which includes the placeholder: three seasons
    ''' picked gives 4, and an untouched list gives 0. On success it adds each picked season,
    ''' post-processes, saves, and switches to the encyclopedia display.
    ''' </summary>
    Public Sub EncCreate()

        glGlobal.Enc = mEncName
        glEnc.Franchise = mByFranchise
        glEnc.FranchiseFile = mThisFranchiseFile


#Region "Create the new season in record books"


#End Region

        '-----------------------------------------------------------------


        If Enc_Create.fCreateEncyclopedia(mSeasonsEncSel.Count) Then
            ClearEncScreen()

            ' Franchise settings are assigned again after fCreateEncyclopedia returns, so the rest
            ' of this routine runs with the values picked on screen.
            glEnc.Franchise = mByFranchise
            glEnc.FranchiseFile = mThisFranchiseFile

            '-------------------------------------------------------
            '----Save all the stuff as an Encyclopedia
            msg = New w_message()

            With msg
                Dim myGrid As New Grid
                .bdr_message.Child = myGrid
                SetMsgFormat(msg)
                .AllowsTransparency = True

                .Background = New SolidColorBrush(Colors.Transparent)

                SetGrid(myGrid, 4, 1, CSng(glSeasonW.ActualHeight / 30), "11")
                .HorizontalAlignment = HorizontalAlignment.Center
                .Width = glSeasonW.ActualWidth / 3
                .Height = (glSeasonW.ActualHeight / 30) * 5.5

                Dim Rows As RowDefinition
                For i As Integer = 0 To 4
                    Rows = New RowDefinition
                    myGrid.RowDefinitions.Add(Rows)
                Next

                AddGridTB(myGrid, "Encyclopedia Creation", New SolidColorBrush(glSkin.High) _
                                                           , 0, 0, "CB", 16)

                AddGridTB(myGrid, "", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1)

                AddGridTB(myGrid, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1)
                ' V9Msg now refers to the row-2 text block, which the steps below update with
                ' progress text.
                glGlobal.V9Msg = myGrid.Children(myGrid.Children.Count - 1)

                .Owner = glSeasonW
                DimScreen()
                .Show()
            End With

            glGlobal.V9Msg.Text = "Creating"
            glGlobal.V9Msg.Refresh
            ' Starts at 1 to skip the empty placeholder in index 0.
            For i As Integer = 1 To mSeasonsEncSel.Count - 1
                AddEncSeason(mSeasonsEncSel(i))
            Next
            glGlobal.V9Msg.Text = "Saving..."
            glGlobal.V9Msg.Refresh
            ' Post-processing runs in this order: disambiguate franchise AKAs, then set the
            ' modifiers from the year count, then call LoadSaveEnc(False), then SortEncFranchise.
            ' The modifiers depend on the seasons just added, so SetEncQual must run after
            ' AddEncSeason.
            SetUniqueFranchises()
            SetEncQual()
            LoadSaveEnc(False)
            SortEncFranchise()
            ' ReDim without Preserve gives a fresh seven-element array (indices 0 to 6) and
            ' discards earlier values.
            ReDim glGlobal.EncVisited(6)

            glGlobal.MainToOpt = False
            HideShow(0)
            SetUpMainScreen()

            Display_Enc.DisplayEnc()
            msg.Close()
            BrightScreen()


        End If
    End Sub
    ''' <summary>
    ''' Renames the selected encyclopedia folder. The checks run in this order: identical names, an
    ''' empty name, an invalid directory name, and finally an existing target, for which the user is
    ''' asked whether to overwrite. A MessageReturn of 2 cancels; any other value continues to the
    ''' rename.
    ''' </summary>
    Public Sub Enc_Rename(ByVal sender As Object _
                          , ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        If fBlocked() = True Then Return

        If mRenameEncTo = mRenameEncFrom Then
            RooMessage("Encyclopedia Rename", "Cannot rename to same name", "Please enter new name")
            Exit Sub
        End If

        If mRenameEncTo = "" Or mRenameEncFrom = "" Then
            RooMessage("Encyclopedia Rename", "Ensure encyclopedia name has been entered", "Please enter new name")
            Exit Sub
        End If

        If IsInvalidDir(mRenameEncTo) = True Then
            RooMessage("Encyclopedia Rename", "Invalid Encyclopedia Name (<>:" & Chr(34) & "/\|?*$@)", "Please enter new name")
            Exit Sub
        End If

        If System.IO.Directory.Exists(glUserPath & "Encyclopedia\" & mRenameEncTo) Then
            RooMessage("Encyclopedia Rename", "Encyclopedia already exists", "Overwrite?", 1)
            If glGlobal.MessageReturn = 2 Then Exit Sub
        End If

        msg = New w_message()

        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)

            Dim myGrid As New Grid
            .bdr_message.Child = myGrid

            SetGrid(myGrid, 2, 1, CSng(glSeasonW.ActualHeight / 25), "1")

            AddGridTB(myGrid, "Renaming " & mRenameEncTo _
                            , glGlobal.hbrush, 0, 0, "C", 16, 1, 1)
            AddGridTB(myGrid, "In Progress.....", glGlobal.fBrush, 1, 0, "CIW", 16, 1, 1)

            glGlobal.V9Msg = myGrid.Children(myGrid.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        DimScreen()
        msg.Show()

        ' The second argument is a bare name, not a path, so the folder stays under Encyclopedia.
        ' RenameDirectory fails when the target exists, so a listed encyclopedia the user has just
        ' agreed to overwrite is removed first (not the source itself, when only the case differs).
        Try
            For Each sEnc As String In mEnc
                If String.Compare(sEnc, mRenameEncTo, True) = 0 AndAlso String.Compare(sEnc, mRenameEncFrom, True) <> 0 Then
                    System.IO.Directory.Delete(glUserPath & "Encyclopedia\" & sEnc, True)
                End If
            Next
            My.Computer.FileSystem.RenameDirectory(glUserPath & "Encyclopedia\" & mRenameEncFrom _
                                                   , mRenameEncTo)
        Catch
            RooMessage("Encyclopedia Rename", "Unable to Rename the Encyclopedia", "Please enter new name")
        End Try
        ' Panels are rebuilt whether the rename succeeded or not, so the combos list the folders
        ' as they now are on disk.
        ReShowEnc()


        msg.Close()
        BrightScreen()

    End Sub
    ''' <summary>
    ''' Empties all three panel stacks before a long operation or a screen change.
    ''' </summary>
    Public Sub ClearEncScreen()
        glSeasonW.stk_SeasonTools1.Children.Clear()
        glSeasonW.stk_SeasonTools2.Children.Clear()
        glSeasonW.stk_SeasonTools3.Children.Clear()
    End Sub
    ''' <summary>
    ''' Updates the encyclopedia held in mEncEdit. With no seasons picked (count 0 or 1), it
    ''' continues only if some year not yet playoff-imported has a matching "&lt;year name&gt;
    ''' Playoffs" season. It then loads options, checks fFFOK, calls LoadSaveEnc(True) as EncLoad
    ''' does, imports pending playoffs, adds the picked seasons and saves as EncCreate does.
    ''' </summary>
    Public Sub EncUpdate()
#Region "create the new Encyclopedia in Record Holders"

        glGlobal.Enc = mEncEdit
        '-----------------------------------------------------------------

        Dim bExit As Boolean = False

        ' A count of 1 means only the placeholder is present. For example, if year "1950" is not
        ' yet imported and a Pro, Comp, non-tourney playoff season named "1950 Playoffs" exists,
        ' the update still proceeds.
        If mSeasonsEncEdit.Count <= 1 Then

            For i As Integer = 1 To glEncYear.Count - 1
                If glEncYear(i).PlayoffImported = True Then Continue For
                For j As Integer = 1 To glSeasons.Count - 1
                    With glSeasons(j)
                        If .Pro = True _
                        AndAlso .playoff = True _
                        AndAlso .Tourney = False _
                        AndAlso .Comp = True _
                        AndAlso .Name = glEncYear(i).Name & " Playoffs" Then
                            bExit = True
                            Exit For
                        End If
                    End With

                Next
                If bExit = True Then Exit For
            Next

            If bExit = False Then
                RooMessage("Encyclopedia Update", "You need to add at least one season", "")
                Return
            End If
        End If

        LoadEncOptions()

        If Not fFFOK() Then Exit Sub

        ClearEncScreen()

        LoadSaveEnc(True)

        '-------------------------------------------------------
        '----Save all the stuff as an Encyclopedia
        msg = New w_message()

        With msg
            Dim myGrid As New Grid
            .bdr_message.Child = myGrid
            SetMsgFormat(msg)
            .AllowsTransparency = True

            .Background = New SolidColorBrush(Colors.Transparent)

            SetGrid(myGrid, 4, 1, CSng(glSeasonW.ActualHeight / 30), "11")
            .HorizontalAlignment = HorizontalAlignment.Center
            .Width = glSeasonW.ActualWidth / 3
            .Height = (glSeasonW.ActualHeight / 30) * 5.5

            Dim Rows As RowDefinition
            For i As Integer = 0 To 4
                Rows = New RowDefinition
                myGrid.RowDefinitions.Add(Rows)
            Next

            AddGridTB(myGrid, "Encyclopedia Update", New SolidColorBrush(glSkin.High) _
                                                       , 0, 0, "CB", 16)

            AddGridTB(myGrid, "", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1)

            AddGridTB(myGrid, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1)
            glGlobal.V9Msg = myGrid.Children(myGrid.Children.Count - 1)

            .Owner = glSeasonW
            DimScreen()
            .Show()
        End With


        'First, check to see if all the playoffs are uploaded in that 
        For i As Integer = 1 To glEncYear.Count - 1
            If glEncYear(i).PlayoffImported = True Then Continue For
            For j As Integer = 1 To glSeasons.Count - 1
                With glSeasons(j)
                    If .Pro = True _
                    AndAlso .playoff = True _
                    AndAlso .Tourney = False _
                    AndAlso .Comp = True _
                    AndAlso .Name = glEncYear(i).Name & " Playoffs" Then
                        UpdateEncPlayoff(glEncYear(i).Name)
                    End If
                End With

            Next

        Next

        glGlobal.V9Msg.Text = "Updating"
        glGlobal.V9Msg.Refresh
        ' Starts at 1 to skip the placeholder.
        For i As Integer = 1 To mSeasonsEncEdit.Count - 1
            AddEncSeason(mSeasonsEncEdit(i))
        Next
        glGlobal.V9Msg.Text = "Saving..."
        glGlobal.V9Msg.Refresh
        SetUniqueFranchises()
        SetEncQual()
        LoadSaveEnc(False)
        SortEncFranchise()
        ReDim glGlobal.EncVisited(6)

        glGlobal.MainToOpt = False
        HideShow(0)
        SetUpMainScreen()

        Display_Enc.DisplayEnc()
        msg.Close()
        BrightScreen()
        '-----------------------------------------------------------------
#End Region
    End Sub
    ''' <summary>
    ''' Sets both modifiers from the year count n = glEncYear.Count - 1, since index 0 is not a
    ''' year. n=1 gives 1.0. For n from 2 to 9 the value is 1 + (n-1)*0.5, so n=4 gives 2.5 and n=9
    ''' gives 5.0. Larger n stays at 5.0, and n=0 also falls into Case Else and gets 5.0.
    ''' </summary>
    Public Sub SetEncQual()
        'First, set the Qualifier.
        Select Case glEncYear.Count - 1
            Case 1
                glEnc.CareerModifier = 1.0
                glEnc.TeamModifier = 1.0
            Case 2 To 9
                glEnc.CareerModifier = 1.0 + ((glEncYear.Count - 1) - 1) * 0.5
                glEnc.TeamModifier = 1.0 + ((glEncYear.Count - 1) - 1) * 0.5
            Case Else
                glEnc.CareerModifier = 5.0
                glEnc.TeamModifier = 5.0
        End Select

    End Sub
    ''' <summary>
    ''' Makes clashing AKAs distinct by appending a space and the first letter of each nickname,
    ''' visiting every ordered pair from index 1. For example, two "Chicago" entries with nicknames
    ''' Bears and Cardinals become "Chicago B" and "Chicago C". The reverse pair then compares the
    ''' new values, which differ.
    ''' </summary>
    Public Sub SetUniqueFranchises()
        For i1 As Integer = 1 To glEncFranchises.Count - 1
            For i2 As Integer = 1 To glEncFranchises.Count - 1
                If i1 <> i2 _
                AndAlso glEncFranchises(i1).AKA = glEncFranchises(i2).AKA Then
                    glEncFranchises(i1).AKA &= " " & Left(glEncFranchises(i1).Nickname, 1)
                    glEncFranchises(i2).AKA &= " " & Left(glEncFranchises(i2).Nickname, 1)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Opens the folder chosen in the Open panel. It shows a wait message, calls LoadSaveEnc(True),
    ''' resets the visited array, returns to the main screen and displays the encyclopedia.
    ''' </summary>
    Public Sub EncLoad()
        glGlobal.Enc = mEncOpen
        ClearEncScreen()

        'Show the message (just in case)
        Mouse.SetCursor(Cursors.Wait)
        ShowDisplayMessage("Loading Encyclopedia", "Please Wait", "")
        LoadSaveEnc(True)

        ReDim glGlobal.EncVisited(6)
        glGlobal.MainToOpt = False
        HideShow(0)
        SetUpMainScreen()

        Display_Enc.DisplayEnc()
        Mouse.SetCursor(Nothing)
        CloseDisplayMessage()
    End Sub

    ''' <summary>
    ''' Rebuilds mSeasonsEncSel on every change, with the empty placeholder first.
    ''' ListBoxItem.ToString gives the type name, a colon and the content, so
    ''' "System.Windows.Controls.ListBoxItem: 1950" splits at ":" and element 1 trims to "1950".
    ''' </summary>
    Private Sub EncSeasonChanged(ByVal sender As Object _
                                  , ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        mSeasonsEncSel.Clear()
        mSeasonsEncSel.Add("")
        For i As Integer = 1 To sender.selecteditems.Count
            Dim sstring() As String
            sstring = Split(sender.selecteditems(i - 1).ToString(), ":")
            mSeasonsEncSel.Add(Trim(sstring(1)))
        Next
    End Sub
    ''' <summary>
    ''' Same rebuild for the Update panel's list, filling mSeasonsEncEdit with the placeholder first
    ''' and one trimmed season name per selected item.
    ''' </summary>
    Private Sub EncSeasonEditChanged(ByVal sender As Object _
                            , ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        mSeasonsEncEdit.Clear()
        mSeasonsEncEdit.Add("")
        For i As Integer = 1 To sender.selecteditems.Count
            Dim sstring() As String
            sstring = Split(sender.selecteditems(i - 1).ToString(), ":")
            mSeasonsEncEdit.Add(Trim(sstring(1)))
        Next
    End Sub


End Module
