' Builds and drives the season tools screen of the season window. ShowSeasonTools lists V9 import
' folders and backup and master .saz archives into module collections. RedoSeasons filters
' glSeasons by league, and ShowSeasonTools1, 2 and 3 rebuild the option panels from those lists.
' Combo-box SelectionChanged handlers keep the chosen name in a module field, and the copy,
' rename, delete, backup, restore and import buttons read that field later. These handlers share
' one message window in msg and run their file work with the screen dimmed. Most of them then call
' GetSeasons and ReShowSeasonTools so the panels show the new season list.
Option Strict Off
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Input
''' <summary>
''' The module fields hold the lists shown in the combos and the names picked from them. They last
''' between rebuilds, so a button handler acts on whatever the last SelectionChanged or TextChanged
''' handler stored, not on what the control shows at that moment.
''' </summary>
Module Display_SeasonTools
    Dim mConvert As String
    ''' <summary>
    ''' Subfolder names found under Import_V9 or Import_V9C. Only ShowSeasonTools refills this list,
    ''' so folders added while the screen is open appear after the screen is opened again.
    ''' </summary>
    Dim mSeasonsV9 As New Collections.ObjectModel.Collection(Of String)
    ''' <summary>
    ''' The same V9 folder names, each followed by "*", for example "A*B*". ShowSeasonTools3
    ''' rebuilds it in combo order, and ActuallyConvertAll_New splits it to import every folder.
    ''' </summary>
    Dim mAllFiles As String = ""
    ''' <summary>
    ''' The single message window shared by the handlers: progress windows for copy, rename, delete,
    ''' backup, restore and import, and the delete confirmation. Most handlers assign a fresh
    ''' w_message. Season_Delete and Season_Delete_Cancel close whichever window the field currently
    ''' holds.
    ''' </summary>
    Dim msg As New w_message
    ''' <summary>
    ''' Backup archive names with ".saz" removed. This list and mRestoreM are filled only in
    ''' ShowSeasonTools, not in ReShowSeasonTools, so a backup made with the Backup button does not
    ''' show in the restore combo until the screen is opened again.
    ''' </summary>
    Dim mRestore As New Collections.ObjectModel.Collection(Of String)
    Dim mRestoreM As New Collections.ObjectModel.Collection(Of String)
    ''' <summary>
    ''' mSeasons holds every season name of the current league. mSeasonsE holds the subset offered
    ''' for editing, as filtered in RedoSeasons.
    ''' </summary>
    Dim mSeasons As New Collections.ObjectModel.Collection(Of String)
    Dim mSeasonsE As New Collections.ObjectModel.Collection(Of String)
    Dim mAmendYear As Integer
    Dim mBackupF As String
    Dim mRestoreF As String
    Dim mRestoreMF As String
    Dim mCopySeason As String
    Dim mDeleteSeason As String
    Dim mRenameSeason As String
    Dim mEditF As String
    Dim mCopySeasonTo As String
    Dim mRenameSeasonTo As String
    Dim mDeleteF As String
    ''' <summary>
    ''' A stadium address taken from glStadiumSortP or glStadiumSortC, not a combo index.
    ''' cmdStadiumEdit_Click passes it to ShowEditStadium.
    ''' </summary>
    Dim mStadium As Integer
    ''' <summary>
    ''' Set by DeleteSeason. Season_Copy and Season_Rename check it straight after their
    ''' DeleteSeason call and stop before copying or moving anything when it is True.
    ''' </summary>
    Dim mDeleteFailed As Boolean
    ''' <summary>
    ''' Removes the options_test.txt trace through KillFile, so the markers OutputOptions writes
    ''' afterwards start a fresh trail instead of adding to an old one.
    ''' </summary>
    Public Sub KilltestOptionsFile()
        KillFile(glUserPath & "options_test.txt")
    End Sub
    ''' <summary>
    ''' FileMode.Append creates options_test.txt if it is missing and writes at its end. Each call
    ''' opens and closes the stream, so a marker is already on disk if a later setup step throws.
    ''' The last line in the file therefore shows which step ShowSeasonTools reached.
    ''' </summary>
    Public Sub OutputOptions(ByVal text As String)
        Dim Fsi As New IO.FileStream(glUserPath & "options_test.txt", IO.FileMode.Append)
        Dim WriteFile As New IO.StreamWriter(Fsi)
        WriteFile.WriteLine(text)
        WriteFile.Close()
        Fsi.Close()
    End Sub
    ''' <summary>
    ''' Full entry point for the screen. Unlike ReShowSeasonTools, it also relists the V9 import
    ''' folders and the backup and master archives from disk. These folders must exist:
    ''' DirectoryInfo.GetDirectories and GetFiles throw DirectoryNotFoundException for a missing
    ''' path, and nothing in this method catches it.
    ''' </summary>
    Public Sub ShowSeasonTools()
        Dim p As New Point
        p.X = 0
        p.Y = 0
        Dim pp As New Point
        pp.X = 1
        pp.Y = 0
        OutputOptions("Setup")

        glSeasonW.lblOptionsName.FontSize = GetFontSize(20, False)
        Dim mLeague As String = "Pro"
        If glUserOpt.College Then
            mLeague = "College"
        End If
        ' A fresh c_SeasonCreation is made here but not in ReShowSeasonTools. The template picked
        ' through Season_Template therefore stays on the same object across rebuilds until the
        ' screen is opened again or Season_Edit_Click replaces it.
        glSeasonCreation = New c_SeasonCreation
        glSeasonW.lblSeasonToolsName.Content = mLeague & " Season Tools"
        SetHeader(glSeasonW.bdrSeasonTools, True, glSeasonW.imgSeasonToolsLogo)
        glSeasonW.imgSeasonToolsLogo.Tag = "010200"
        glSeasonW.imgSeasonToolsLogo.Cursor = Input.Cursors.Hand
        ' Cleared before refilling so that reopening the screen does not add the folder names a
        ' second time.
        mSeasonsV9.Clear()
        Dim g_Close As New StackPanel
        Grid.SetColumn(g_Close, 2)
        g_Close.Orientation = Orientation.Horizontal
        g_Close.HorizontalAlignment = HorizontalAlignment.Center
        ' Takes out the Close panel an earlier visit left in column 2, so only one stays.
        For k As Integer = glSeasonW.g_SeasonTools_Header.Children.Count - 1 To 0 Step -1
            If Grid.GetColumn(glSeasonW.g_SeasonTools_Header.Children(k)) = 2 Then glSeasonW.g_SeasonTools_Header.Children.RemoveAt(k)
        Next
        glSeasonW.g_SeasonTools_Header.Children.Add(g_Close)
        g_Close.Children.Add(AddButton("Close", "0", title.SATClose, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 20, 1, False, False, False, False, 1, ""))

        OutputOptions("Backup Files")
        'mSeasonsV9
        Dim mPath As String = glUserPath & "Import_V9\"
        ' College mode swaps in a parallel folder, as with Backup_C and Master_C below, so the pro
        ' and college lists never mix.
        If glUserOpt.College Then
            mPath = glUserPath & "Import_V9C\"
        End If
        Dim dir As IO.DirectoryInfo = New IO.DirectoryInfo(mPath)
        Dim subdirs As IO.DirectoryInfo() = dir.GetDirectories()
        For Each subdirec As IO.DirectoryInfo In subdirs
            mSeasonsV9.Add(subdirec.Name)
        Next
        mPath = glUserPath + "Backup\"
        If glUserOpt.College Then
            mPath = glUserPath & "Backup_C\"
        End If
        ' Both archive lists are emptied before the scans below, for the same reason as
        ' mSeasonsV9.
        mRestoreM.Clear()
        mRestore.Clear()
        'mrestore                    'backup
        dir = New IO.DirectoryInfo(mPath)
        Dim filwe As IO.FileInfo() = dir.GetFiles()
        Dim Filez As IO.FileInfo
        For Each Filez In filwe
            ' Only names whose last three characters are saz are listed. Left then drops four
            ' characters, so 2020.saz appears in the combo as 2020.
            If Right(Filez.Name, 3) = "saz" Then
                mRestore.Add(Left(Filez.Name, Len(Filez.Name) - 4))
            End If
        Next
        OutputOptions("Master Files")
        mPath = glUserPath & "Master\"
        If glUserOpt.College Then
            mPath = glUserPath & "Master_C\"
        End If
        dir = New IO.DirectoryInfo(mPath)
        filwe = dir.GetFiles()
        For Each Filez In filwe
            If Right(Filez.Name, 3) = "saz" Then
                mRestoreM.Add(Left(Filez.Name, Len(Filez.Name) - 4))
            End If
        Next
        OutputOptions("RedoSeasons")
        ' RedoSeasons must run first because the three panel builders read mSeasons and mSeasonsE.
        ' The 1-2-3 order also matters: ShowSeasonTools2 clears stk_SeasonTools2, and
        ' ShowSeasonTools3 then appends Stadium Editing and Coach Name to that same stack. Running
        ' 3 before 2 would wipe those two panels.
        RedoSeasons()
        ShowSeasonTools1()
        ShowSeasonTools2()
        ShowSeasonTools3()
        OutputOptions("Done")
    End Sub
    ''' <summary>
    ''' Rebuilds the panels from glSeasons alone, leaving the archive and V9 folder lists as they
    ''' were. The handlers call GetSeasons just before this so glSeasons reflects the change they
    ''' made on disk.
    ''' </summary>
    Public Sub ReShowSeasonTools()
        RedoSeasons()
        ShowSeasonTools1()
        ShowSeasonTools2()
        ShowSeasonTools3()
    End Sub
    ''' <summary>
    ''' Gated by fBlocked like the other action buttons. It clears glGlobal.MainToOpt before
    ''' HideShow(0) and SetUpMainScreen take the user back.
    ''' </summary>
    Public Sub SeasonTools_Close(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        glGlobal.MainToOpt = False
        HideShow(0)
        SetUpMainScreen()
    End Sub
    ''' <summary>
    ''' Fills stk_SeasonTools3 with the V9 season import and V9 sounds-and-graphics panels. It also
    ''' appends Stadium Editing and Coach Name to stk_SeasonTools2, which is why it runs after
    ''' ShowSeasonTools2 has cleared that stack.
    ''' </summary>
    Public Sub ShowSeasonTools3()
        glSeasonW.stk_SeasonTools3.Children.Clear()
        Dim g As Grid
        OutputOptions("V9Import")
        g = AddGridStructureOption("V9 Season Import", glSeasonW.stk_SeasonTools3, glSeasonW)
        For count As Integer = 0 To 6
            Dim mrowdef As New RowDefinition
            g.RowDefinitions.Add(mrowdef)
        Next
        ' Reset to 0 so the stadium loop below records the first listed address as the default
        ' selection.
        mStadium = 0
        Dim gstk As New StackPanel
        Grid.SetRow(gstk, 1)
        gstk.Orientation = Orientation.Horizontal
        gstk.HorizontalAlignment = HorizontalAlignment.Center
        g.Children.Add(gstk)
        Dim mText As String
        mText = "Select Season to Import"
        AddGridTB(g, mText, glGlobal.fBrush, 2, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        'mseasonlist
        Dim mData As ComboBox = Display_V9.GetNewComboBox()
        mData.Background = New SolidColorBrush(glSkin.Back_L)
        mData.Margin = New Thickness(2)
        mData.FontSize = GetFontSize(16, False)
        mData.Foreground = Brushes.Black
        Dim mDataitem As New ComboBoxItem
        mData.MinWidth = glSeasonW.ActualWidth / 10
        ' Emptied and rebuilt in step with the combo items, so the split position of a name in
        ' ActuallyConvertAll_New matches its combo index.
        mAllFiles = ""
        For count As Integer = 0 To mSeasonsV9.Count - 1
            mDataitem = New ComboBoxItem
            mDataitem.FontSize = GetFontSize(16, False)
            mDataitem.Margin = New Thickness(2, 2, 5, 2)
            mDataitem.Foreground = Brushes.Black
            mDataitem.Background = New SolidColorBrush(glSkin.Back_L)
            mDataitem.Content = mSeasonsV9(count)
            mData.Tag += mSeasonsV9(count) & "*"            'For dropdown boxes
            mAllFiles = mAllFiles & mSeasonsV9(count) & "*"
            mData.Items.Add(mDataitem)
        Next
        Grid.SetRow(mData, 3)
        g.Children.Add(mData)
        AddHandler mData.SelectionChanged, AddressOf V9_convert
        ' The handler is attached before SelectedIndex is set to 0, so V9_convert fires now and
        ' mConvert holds the first folder name after every rebuild. This includes the rebuilds
        ' that happen inside the import handlers themselves.
        mData.SelectedIndex = 0

        gstk = New StackPanel
        Grid.SetRow(gstk, 5)
        gstk.Orientation = Orientation.Horizontal
        gstk.HorizontalAlignment = HorizontalAlignment.Center
        g.Children.Add(gstk)
        gstk.Children.Add(AddButton("Import", "0", title.ImportSingleSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
        gstk.Children.Add(AddButton("Import ALL", "1", title.ImportAllSeasons, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))

        gstk = New StackPanel
        Grid.SetRow(gstk, 6)
        gstk.Orientation = Orientation.Horizontal
        gstk.HorizontalAlignment = HorizontalAlignment.Center
        g.Children.Add(gstk)
        OutputOptions("V9S&G")
        ' The Convert Teams button is added only when glGlobal.Test is set. ConvertTeams is
        ' reachable from this screen only in that mode.
        If glGlobal.Test Then
            gstk.Children.Add(AddButton("Convert Teams", "2", title.ConvertTeams, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
        End If

        g = AddGridStructureOption("V9 Sounds and Graphics", glSeasonW.stk_SeasonTools3, glSeasonW)
        For count As Integer = 0 To 3
            Dim mrowdef As New RowDefinition
            g.RowDefinitions.Add(mrowdef)
        Next
        Dim mPath2 As New TextBox
        mPath2.Background = New SolidColorBrush(glSkin.Back_VD)
        mPath2.Foreground = New SolidColorBrush(glSkin.Fore)
        mPath2.VerticalAlignment = Windows.VerticalAlignment.Bottom
        mPath2.HorizontalAlignment = Windows.HorizontalAlignment.Left
        mPath2.FontSize = GetFontSize(14, False)
        mPath2.HorizontalContentAlignment = Windows.HorizontalAlignment.Left
        mPath2.Margin = New Thickness(GetThickness(5))
        mPath2.Width = glSeasonW.ActualWidth / 3.5
        ' Text is filled before the TextChanged handler is attached, so showing the current
        ' glSATV9Path does not write it back through V9Path_Change.
        mPath2.Text = glSATV9Path
        AddHandler mPath2.TextChanged, AddressOf V9Path_Change
        Grid.SetRow(mPath2, 1)
        g.Children.Add(mPath2)
        AddGridTB(g, "You can automatically import sound and graphics files from Version 9 to Version 10.  If the path to V9 does not appear above, you will need to manually enter it.", glGlobal.fBrush, 2, 0, "LIW", 15, 1, 1, "", "", 0, 0, 0)
        gstk = New StackPanel
        Grid.SetRow(gstk, 3)
        gstk.Orientation = Orientation.Horizontal
        gstk.HorizontalAlignment = HorizontalAlignment.Center
        g.Children.Add(gstk)
        gstk.Children.Add(AddButton("Import Files", "0", title.ImportV9, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, False, False, 1, ""))

        OutputOptions("V9Stadium")
        g = AddGridStructureOption("Stadium Editing", glSeasonW.stk_SeasonTools2, glSeasonW)
        For count As Integer = 0 To 3
            Dim mrowdef As New RowDefinition
            g.RowDefinitions.Add(mrowdef)
        Next
        mData = Display_V9.GetNewComboBox()
        mData.Background = New SolidColorBrush(glSkin.Back_L)
        mData.Margin = New Thickness(2)
        mData.FontSize = GetFontSize(14, False)
        mData.Foreground = Brushes.Black
        g.Children.Add(mData)
        Grid.SetRow(mData, 1)
        mDataitem = New ComboBoxItem
        mData.MinWidth = glSeasonW.ActualWidth / 10
        Dim t As Integer
        ' t is Count minus 1 and the loop starts at 1, so sort position 0 is never listed. Combo
        ' index i therefore stands for sort position i+1, the mapping EditStadium relies on. With
        ' a Count of 4, positions 1, 2 and 3 are shown as combo items 0, 1 and 2.
        t = glStadiumsPDB.Count - 1
        If glUserOpt.College Then t = glStadiumsCDB.Count - 1
        For count As Integer = 1 To t
            mDataitem = New ComboBoxItem
            mDataitem.FontSize = GetFontSize(14, False)
            mDataitem.Margin = New Thickness(2, 2, 5, 2)
            mDataitem.Foreground = Brushes.Black
            mDataitem.Background = New SolidColorBrush(glSkin.Back_L)
            Dim addr As Integer = 0
            If glUserOpt.College Then
                addr = glStadiumSortC(count)
            Else
                addr = glStadiumSortP(count)
            End If
            mDataitem.Content = GetStadiumName(addr)
            mDataitem.Tag = addr
            mData.Items.Add(mDataitem)
            ' Keeps the address of the first listed stadium, matching the SelectedIndex of 0 set
            ' below.
            If mStadium = 0 Then mStadium = addr
        Next
        ' SelectedIndex is set before AddHandler, so EditStadium does not run during setup.
        ' mStadium keeps the address recorded in the loop.
        mData.SelectedIndex = 0
        AddHandler mData.SelectionChanged, AddressOf EditStadium

        gstk = New StackPanel
        Grid.SetRow(gstk, 2)
        gstk.Orientation = Orientation.Horizontal
        gstk.HorizontalAlignment = HorizontalAlignment.Center
        g.Children.Add(gstk)
        gstk.Children.Add(AddButton("Edit", "0", title.EditStadium, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
        gstk.Children.Add(AddButton("New", "1", title.NewStadium, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))

        g = AddGridStructureOption("Coach Name", glSeasonW.stk_SeasonTools2, glSeasonW)
        OutputOptions("V9Coach")
        For count As Integer = 0 To 3
            Dim mrowdef As New RowDefinition
            g.RowDefinitions.Add(mrowdef)
        Next
        AddGridTB(g, "When manually controlling a team, you have the option to replace the team's real coach with your own name.", glGlobal.fBrush, 1, 0, "LIW", 15, 1, 1, "", "", 0, 0, 0)
        Dim zgstk As New StackPanel
        zgstk.Orientation = Orientation.Vertical
        zgstk.HorizontalAlignment = HorizontalAlignment.Center
        Grid.SetRow(zgstk, 2)
        g.Children.Add(zgstk)
        AddStkTB(zgstk, "Coach 1st Name", 0, "Y", "")
        Dim mCoachData As TextBox
        mCoachData = GetTextBox()
        mCoachData.HorizontalAlignment = HorizontalAlignment.Center
        mCoachData.Width = glSeasonW.ActualWidth / 5
        mCoachData.Text = glUserOpt.CoachC
        AddHandler mCoachData.TextChanged, AddressOf Coach_CName_Change
        zgstk.Children.Add(mCoachData)
        AddStkTB(zgstk, "Coach Surname", 0, "Y", "")
        mCoachData = GetTextBox()
        mCoachData.HorizontalAlignment = HorizontalAlignment.Center
        mCoachData.Width = glSeasonW.ActualWidth / 5
        mCoachData.Text = glUserOpt.CoachS
        AddHandler mCoachData.TextChanged, AddressOf Coach_SName_Change
        zgstk.Children.Add(mCoachData)

        Dim mcheck As New CheckBox
        mcheck.Foreground = glGlobal.fBrush
        mcheck.VerticalAlignment = VerticalAlignment.Bottom
        mcheck.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
        zgstk.Children.Add(mcheck)
        Dim lbl As New TextBlock
        lbl.TextWrapping = TextWrapping.Wrap
        lbl.FontSize = GetFontSize(16, False)
        lbl.TextWrapping = TextWrapping.Wrap
        lbl.VerticalAlignment = VerticalAlignment.Center
        lbl.TextAlignment = TextAlignment.Left
        lbl.Text = "Change Coach"
        ' IsChecked is set before the Checked and Unchecked handlers are attached, so setup does
        ' not toggle glUserOpt.Coach. After that, each user change fires exactly one of the two
        ' events and flips the flag once, which keeps it equal to the box.
        mcheck.IsChecked = glUserOpt.Coach
        mcheck.Content = lbl
        AddHandler mcheck.Checked, AddressOf EditCoach_Click
        AddHandler mcheck.Unchecked, AddressOf EditCoach_Click
    End Sub
    ''' <summary>
    ''' Both name handlers rebuild CoachN, so it tracks whichever field changed. For a first name
    ''' John and a surname "Smith ", CoachN becomes "J.Smith". sender.text is resolved at run time,
    ''' which Option Strict Off allows.
    ''' </summary>
    Private Sub Coach_CName_Change(sender As Object, e As TextChangedEventArgs)
        e.Handled = True
        glUserOpt.CoachC = sender.text
        glUserOpt.CoachN = Left(glUserOpt.CoachC, 1) & "." & Trim(glUserOpt.CoachS)
    End Sub
    Private Sub Coach_SName_Change(sender As Object, e As TextChangedEventArgs)
        e.Handled = True
        glUserOpt.CoachS = sender.text
        glUserOpt.CoachN = Left(glUserOpt.CoachC, 1) & "." & Trim(glUserOpt.CoachS)
    End Sub
    ''' <summary>
    ''' Checks that the V9 path is set and exists, then copies each known V9 sound and picture
    ''' folder that is present into the matching folder under glUserPath. A status line names the
    ''' folder being copied.
    ''' </summary>
    Public Sub V9Files_Clicked(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        ' glSATV9Path is joined straight to subfolder names with no separator added, so a missing
        ' trailing backslash is added below: a value ending in "V9" gives "V9\Songs\".
        If glSATV9Path = "" Then
            RooMessage("Path Error", "You must enter a path to the Version 9 directory", "", message.dialogueOK, True)
            BrightScreen()
            Exit Sub
        End If
        If IO.Directory.Exists(glSATV9Path) = False Then
            RooMessage("Path Error", "Directory does not exist. Please Check", "", message.dialogueOK, True)
            BrightScreen()
            Exit Sub
        End If
        If Right(glSATV9Path, 1) <> "\" Then glSATV9Path = glSATV9Path & "\"
        ' A new non-modal progress window. It is shown with Show rather than ShowDialog, so this
        ' method keeps running and updates it as it goes.
        msg = New w_message
        With msg.bdr_message
            .Child = Nothing
            SetMsgFormat(msg)
            Dim gAlert As New Grid
            .Child = gAlert
            For count As Integer = 0 To 3
                Dim mrowdef As New RowDefinition
                mrowdef.Height = New GridLength(glSeasonW.ActualHeight / 40)
                gAlert.RowDefinitions.Add(mrowdef)
            Next
            AddGridTB(gAlert, "Copying", glGlobal.hBrush, 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gAlert, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
            ' The last child is the empty row-2 text block just added. Publishing it through
            ' glGlobal.V9Msg lets this method, and any routine that reads that field, write
            ' progress into it.
            glGlobal.V9Msg = gAlert.Children(gAlert.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        msg.Show()
        DimScreen()
        glGlobal.V9Msg.Text = "Songs"
        glGlobal.V9Msg.Refresh()
        ' Each folder is copied only if it exists in the V9 tree. Missing ones are skipped without
        ' a message, and their label is shown only for a moment.
        If IO.Directory.Exists(glSATV9Path & "Songs\") Then
            Dim path1 As String = glSATV9Path & "Songs\"
            ' For Songs and Intros the target names differ from the source: Songs goes under
            ' Sounds\Songs, and Sounds\Intros goes to Sounds\Program_Intros.
            Dim path2 As String = glUserPath & "Sounds\Songs\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        glGlobal.V9Msg.Text = "Program Intros"
        glGlobal.V9Msg.Refresh()
        If IO.Directory.Exists(glSATV9Path & "Sounds\Intros\") Then
            Dim path1 As String = glSATV9Path & "Sounds\Intros\"
            Dim path2 As String = glUserPath & "Sounds\Program_Intros\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        glGlobal.V9Msg.Text = "Touchdown Sounds"
        glGlobal.V9Msg.Refresh()
        If IO.Directory.Exists(glSATV9Path & "Sounds\Touchdown\") Then
            Dim path1 As String = glSATV9Path & "Sounds\Touchdown\"
            Dim path2 As String = glUserPath & "Sounds\Touchdown\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        glGlobal.V9Msg.Text = "Cheerleaders"
        glGlobal.V9Msg.Refresh()
        If IO.Directory.Exists(glSATV9Path & "pictures\Cheer\") Then
            Dim path1 As String = glSATV9Path & "pictures\Cheer\"
            Dim path2 As String = glUserPath & "pictures\Cheer\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        glGlobal.V9Msg.Text = "Coaches"
        glGlobal.V9Msg.Refresh()
        If IO.Directory.Exists(glSATV9Path & "pictures\Coaches\") Then
            Dim path1 As String = glSATV9Path & "pictures\Coaches\"
            Dim path2 As String = glUserPath & "pictures\Coaches\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        glGlobal.V9Msg.Text = "Fields"
        glGlobal.V9Msg.Refresh()
        If IO.Directory.Exists(glSATV9Path & "pictures\Fields\") Then
            Dim path1 As String = glSATV9Path & "pictures\Fields\"
            Dim path2 As String = glUserPath & "pictures\Fields\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        glGlobal.V9Msg.Text = "Players"
        glGlobal.V9Msg.Refresh()
        If IO.Directory.Exists(glSATV9Path & "pictures\players\") Then
            Dim path1 As String = glSATV9Path & "pictures\players\"
            Dim path2 As String = glUserPath & "pictures\players\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        ' The playersC copy reuses the "Players" label, so the status line does not change between
        ' the two player folders.
        glGlobal.V9Msg.Text = "Players"
        glGlobal.V9Msg.Refresh()
        If IO.Directory.Exists(glSATV9Path & "pictures\playersC\") Then
            Dim path1 As String = glSATV9Path & "pictures\playersC\"
            Dim path2 As String = glUserPath & "pictures\playersC\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        glGlobal.V9Msg.Text = "Stadiums"
        glGlobal.V9Msg.Refresh()
        If IO.Directory.Exists(glSATV9Path & "pictures\stadiums\") Then
            Dim path1 As String = glSATV9Path & "pictures\stadiums\"
            Dim path2 As String = glUserPath & "pictures\stadiums\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        glGlobal.V9Msg.Text = "Uniforms"
        glGlobal.V9Msg.Refresh()
        If IO.Directory.Exists(glSATV9Path & "pictures\uniforms\") Then
            Dim path1 As String = glSATV9Path & "pictures\uniforms\"
            Dim path2 As String = glUserPath & "pictures\uniforms\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        glGlobal.V9Msg.Text = "Splash Pictures"
        glGlobal.V9Msg.Refresh()
        If IO.Directory.Exists(glSATV9Path & "pictures\Splash\") Then
            Dim path1 As String = glSATV9Path & "pictures\Splash\"
            Dim path2 As String = glUserPath & "pictures\Splash\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        ' Splashc is copied into the same pictures\Splash target as Splash, so both sets of splash
        ' pictures end up in one folder. No label is set for it, so "Splash Pictures" stays on
        ' screen.
        If IO.Directory.Exists(glSATV9Path & "pictures\Splashc\") Then
            Dim path1 As String = glSATV9Path & "pictures\Splashc\"
            Dim path2 As String = glUserPath & "pictures\Splash\"
            DoEvents()
            CopyDirectory(path1, path2)
        End If
        ' The window is closed and the screen brightened only after the last copy finishes.
        msg.Close()
        BrightScreen()
    End Sub
    ''' <summary>
    ''' Flips the flag instead of reading the box, so it depends on the flag and IsChecked matching
    ''' when the handlers are attached. VB's relaxed delegate conversion lets this parameterless Sub
    ''' serve as the Checked and Unchecked handler.
    ''' </summary>
    Public Sub EditCoach_Click()
        glUserOpt.Coach = Not glUserOpt.Coach
    End Sub
    Public Sub cmdStadiumEdit_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        ' Passes the stored stadium address from the sort table, not the combo position.
        ShowEditStadium(mStadium)
    End Sub
    Public Sub cmdStadiumNew_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        ' Passes 0 instead of any address from the sort tables.
        ShowEditStadium(0)
    End Sub
    Public Sub EditStadium(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        ' The combo index is shifted by one to match the loop in ShowSeasonTools3, which starts at
        ' position 1, and then looked up. In pro mode, the third item (index 2) gives
        ' glStadiumSortP(3).
        mStadium = sender.selectedindex + 1
        If glUserOpt.College Then
            mStadium = glStadiumSortC(mStadium)
        Else
            mStadium = glStadiumSortP(mStadium)
        End If
    End Sub
    ''' <summary>
    ''' Opens a progress window and, in college mode, loads every team file in Import_V9_TeamsC
    ''' through legacyLoadTeam. In pro mode no files are listed, so the window simply opens and
    ''' closes.
    ''' </summary>
    Public Sub ConvertTeams()
        msg = New w_message
        With msg.bdr_message
            .Child = Nothing
            SetMsgFormat(msg)
            Dim gAlert As New Grid
            .Child = gAlert
            For count As Integer = 0 To 4
                Dim mrowdef As New RowDefinition
                gAlert.RowDefinitions.Add(mrowdef)
            Next
            ' Year is cleared so it carries no season name from an earlier conversion while teams
            ' are loaded.
            glGlobal.Year = ""
            AddGridTB(gAlert, "Converting Teams", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gAlert, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.V9Msg = gAlert.Children(gAlert.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        msg.Show()

        Dim mPath As String = glUserPath & "\teams\"
        If glUserOpt.College Then
            mPath = glUserPath & "Import_V9_TeamsC\"
            Dim dir As IO.DirectoryInfo = New IO.DirectoryInfo(mPath)
            Dim filwe As IO.FileInfo() = dir.GetFiles()
            Dim Filez As IO.FileInfo
            For Each Filez In filwe
                Dim mLen As Integer = Len(Filez.Name)
                ' Mid is 1-based and reads the two characters five and four places from the end.
                ' For Bears_Tm.dat (length 12) it reads positions 7 and 8, which are "Tm", and
                ' Left(name, 5) yields Bears. Names of five characters or fewer give Mid a start
                ' below 1, which throws.
                If Mid(Filez.Name, mLen - 5, 2) = "Tm" Then
                    Dim mTeam As String = Left(Filez.Name, mLen - 7)
                    legacyLoadTeam(mTeam)
                End If
            Next
        End If
        msg.Close()
    End Sub
    ''' <summary>
    ''' mSeasons takes pro seasons when not in college mode and non-pro seasons in college mode.
    ''' mSeasonsE applies the same league test and also requires Type below 8 and HTH off. These are
    ''' the seasons ShowSeasonEdit offers.
    ''' </summary>
    Public Sub RedoSeasons()
        mSeasons.Clear()
        For count As Integer = 0 To glSeasons.Count - 1
            If glSeasons(count).Pro And Not glUserOpt.College Then mSeasons.Add(glSeasons(count).Name)
            If Not glSeasons(count).Pro And glUserOpt.College Then mSeasons.Add(glSeasons(count).Name)
        Next
        mSeasonsE.Clear()
        For count As Integer = 0 To glSeasons.Count - 1
            If glSeasons(count).Pro And Not glUserOpt.College And glSeasons(count).Type < 8 And Not glSeasons(count).HTH Then mSeasonsE.Add(glSeasons(count).Name)
            If Not glSeasons(count).Pro And glUserOpt.College And glSeasons(count).Type < 8 And Not glSeasons(count).HTH Then mSeasonsE.Add(glSeasons(count).Name)
        Next
    End Sub
    ''' <summary>
    ''' Adds the Season Copy panel to stk_SeasonTools1 when any season exists. It clears
    ''' stk_SeasonTools3 first; in the ShowSeasonTools order that stack is rebuilt afterwards by
    ''' ShowSeasonTools3.
    ''' </summary>
    Public Sub ShowSeasonCopy()
        Dim g As Grid
        Dim gData As ComboBox
        Dim gDataItem As New ComboBoxItem
        Dim g3 As New StackPanel
        glSeasonW.stk_SeasonTools3.Children.Clear()
        If mSeasons.Count > 0 Then
            g = AddGridStructureOption("Season Copy", glSeasonW.stk_SeasonTools1, glSeasonW)
            For count As Integer = 0 To 6
                Dim mrowdef As New RowDefinition
                g.RowDefinitions.Add(mrowdef)
            Next
            Dim gstk As New StackPanel
            Grid.SetRow(gstk, 1)
            gstk.Orientation = Orientation.Horizontal
            gstk.HorizontalAlignment = HorizontalAlignment.Center
            g.Children.Add(gstk)

            Dim mText As String
            mText = "Select Season to Copy"
            AddGridTB(g, mText, glGlobal.fBrush, 2, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            'mseasonlist
            gData = Display_V9.GetNewComboBox()
            gData.Background = New SolidColorBrush(glSkin.Back_L)
            gData.Margin = New Thickness(2)
            gData.FontSize = GetFontSize(16, False)
            gData.Foreground = Brushes.Black
            gData.MinWidth = glSeasonW.ActualWidth / 10
            For count As Integer = 0 To mSeasons.Count - 1
                gDataItem.FontSize = GetFontSize(16, False)
                gDataItem = New ComboBoxItem
                gDataItem.Margin = New Thickness(2, 2, 5, 2)
                gDataItem.Foreground = Brushes.Black
                gDataItem.Background = New SolidColorBrush(glSkin.Back_L)
                gDataItem.Content = mSeasons(count)
                gData.Tag += mSeasons(count) & "*"            'For dropdown boxes
                gData.Items.Add(gDataItem)
            Next
            ' Set directly here and set again through SeasonCopy_Selection when SelectedIndex
            ' becomes 0 below, so the source is the first season even if the user never touches
            ' the combo.
            mCopySeason = mSeasons(0)
            Grid.SetRow(gData, 3)
            g.Children.Add(gData)
            AddHandler gData.SelectionChanged, AddressOf SeasonCopy_Selection
            gData.SelectedIndex = 0

            gstk = New StackPanel
            Grid.SetRow(gstk, 5)
            Grid.SetRowSpan(gstk, 3)
            gstk.Orientation = Orientation.Vertical
            gstk.HorizontalAlignment = HorizontalAlignment.Center
            g.Children.Add(gstk)
            Dim g_Data As New TextBox
            g_Data.Background = New SolidColorBrush(glSkin.Back_VD)
            g_Data.Foreground = New SolidColorBrush(glSkin.Fore)
            g_Data.VerticalAlignment = VerticalAlignment.Bottom
            g_Data.HorizontalAlignment = HorizontalAlignment.Left
            g_Data.FontSize = GetFontSize(14, False)
            g_Data.HorizontalContentAlignment = HorizontalAlignment.Left
            g_Data.Margin = New Thickness(GetThickness(5))
            g_Data.Width = glSeasonW.ActualWidth / 6
            ' Each rebuild resets the target name to this prompt text. Because Text is set before
            ' TextChanged is attached, the prompt itself is the value Season_Copy sees until the
            ' user types.
            mCopySeasonTo = "Enter New Season Name"
            g_Data.Text = mCopySeasonTo
            gstk.Children.Add(g_Data)
            AddHandler g_Data.TextChanged, AddressOf SeasonCopy_Name_Change
            gstk.Children.Add(AddButton("Copy", "0", title.CopySeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
        End If
    End Sub
    Public Sub ShowSeasonRename()
        Dim g As Grid
        Dim gData As ComboBox
        Dim gDataItem As New ComboBoxItem
        Dim g3 As New StackPanel
        If mSeasons.Count > 0 Then
            g = AddGridStructureOption("Season Rename", glSeasonW.stk_SeasonTools1, glSeasonW)
            For count As Integer = 0 To 6
                Dim mrowdef As New RowDefinition
                g.RowDefinitions.Add(mrowdef)
            Next

            Dim gstk As New StackPanel
            Grid.SetRow(gstk, 1)
            gstk.Orientation = Orientation.Horizontal
            gstk.HorizontalAlignment = HorizontalAlignment.Center
            g.Children.Add(gstk)

            Dim mText As String
            mText = "Select Season to Rename"
            AddGridTB(g, mText, glGlobal.fBrush, 2, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            'mseasonlist
            gData = Display_V9.GetNewComboBox()
            gData.Background = New SolidColorBrush(glSkin.Back_L)
            gData.Margin = New Thickness(2)
            gData.FontSize = GetFontSize(16, False)
            gData.Foreground = Brushes.Black
            gData.MinWidth = glSeasonW.ActualWidth / 10
            For count As Integer = 0 To mSeasons.Count - 1
                gDataItem.FontSize = GetFontSize(16, False)
                gDataItem = New ComboBoxItem
                gDataItem.Margin = New Thickness(2, 2, 5, 2)
                gDataItem.Foreground = Brushes.Black
                gDataItem.Background = New SolidColorBrush(glSkin.Back_L)
                gDataItem.Content = mSeasons(count)
                gData.Tag += mSeasons(count) & "*"            'For dropdown boxes
                gData.Items.Add(gDataItem)
            Next
            ' Same defaulting as in ShowSeasonCopy: the first season is the rename source until
            ' the combo changes.
            mRenameSeason = mSeasons(0)
            Grid.SetRow(gData, 3)
            g.Children.Add(gData)
            AddHandler gData.SelectionChanged, AddressOf SeasonRename_Selection
            gData.SelectedIndex = 0

            gstk = New StackPanel
            Grid.SetRow(gstk, 5)
            Grid.SetRowSpan(gstk, 3)
            gstk.Orientation = Orientation.Vertical
            gstk.HorizontalAlignment = HorizontalAlignment.Center
            g.Children.Add(gstk)
            Dim g_Data As New TextBox
            g_Data.Background = New SolidColorBrush(glSkin.Back_VD)
            g_Data.Foreground = New SolidColorBrush(glSkin.Fore)
            g_Data.VerticalAlignment = VerticalAlignment.Bottom
            g_Data.HorizontalAlignment = HorizontalAlignment.Left
            g_Data.FontSize = GetFontSize(14, False)
            g_Data.HorizontalContentAlignment = HorizontalAlignment.Left
            g_Data.Margin = New Thickness(GetThickness(5))
            g_Data.Width = glSeasonW.ActualWidth / 6
            ' The prompt text becomes mRenameSeasonTo until the user edits the box, for the same
            ' reason as in ShowSeasonCopy.
            mRenameSeasonTo = "Enter Re-named Season Name"
            g_Data.Text = mRenameSeasonTo
            gstk.Children.Add(g_Data)
            AddHandler g_Data.TextChanged, AddressOf SeasonRename_Name_Change
            gstk.Children.Add(AddButton("Rename", "0", title.RenameSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
        End If
    End Sub
    ''' <summary>
    ''' Validates the target name, optionally confirms an overwrite, and removes any existing
    ''' target. It then copies the season folder, renames the box-score files in the copy, and
    ''' refreshes the season list and panels.
    ''' </summary>
    Public Sub Season_Copy(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        ' The comparison ignores case, so copying Alpha to ALPHA is refused, just as a copy to
        ' Alpha is.
        If String.Equals(mCopySeasonTo, mCopySeason, StringComparison.OrdinalIgnoreCase) Then
            RooMessage("Season Copy", "Cannot copy to same name", "Please enter new name", 2, True)
            Exit Sub
        End If
        If mCopySeasonTo = "" Or mCopySeasonTo = "" Then
            RooMessage("Season Copy", "Ensure season name has been entered", "Please enter new name", 2, True)
            Exit Sub
        End If
        If IsInvalidDir(mCopySeasonTo) Then
            RooMessage("Season Copy", "Invalid Season Name (<>:""/\|?*$@)", "Please enter new name", 2, True)
            Exit Sub
        End If
        ' The answer is read from glGlobal.MessageReturn right after RooMessage returns. Only an
        ' explicit No stops the copy; any other result goes on to overwrite.
        If System.IO.Directory.Exists(glUserPath & fGetSeasonDir() & "\" & mCopySeasonTo) Then
            RooMessage("Season Copy", "Season already exists", "Overwrite?", message.dialogueyesno, True)
            If glGlobal.MessageReturn = message.resultno Then
                Exit Sub
            End If
        End If
        msg = New w_message
        With msg.bdr_message
            .Child = Nothing
            SetMsgFormat(msg)
            Dim gAlert As New Grid
            .Child = gAlert
            SetGrid(gAlert, 2, 1, (glSeasonW.ActualHeight / 25), "1")
            AddGridTB(gAlert, "Copying " & mCopySeason, glGlobal.hBrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gAlert, "In Progress.....", glGlobal.fBrush, 1, 0, "CIW", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.V9Msg = gAlert.Children(gAlert.Children.Count - 1)
        End With

        msg.Owner = glSeasonW
        DimScreen()
        msg.Show()
        Dim sTO As String
        Dim sFROM As String
        ' The target's season, HTML, CSV and Text folders are removed first, so an overwrite
        ' replaces the old copy instead of merging into it. If that removal throws, the list is
        ' refreshed and the copy is abandoned.
        DeleteSeason(mCopySeasonTo)
        If mDeleteFailed Then
            GetSeasons()
            ReShowSeasonTools()
            msg.Close()
            BrightScreen()
            Exit Sub
        End If
        sTO = glUserPath & fGetSeasonDir() & "\" & mCopySeasonTo
        sFROM = glUserPath & fGetSeasonDir() & "\" & mCopySeason
        DoEvents()
        ' Only the season folder is copied; the source's HTML, CSV and Text folders are not.
        ' RenameFiles then runs on the new copy's boxscores folder, swapping the old season name
        ' in file names for the new one.
        CopyDirectory(sFROM, sTO)
        RenameFiles(mCopySeason, mCopySeasonTo)
        GetSeasons()
        ReShowSeasonTools()
        msg.Close()
        BrightScreen()
    End Sub
    ''' <summary>
    ''' Follows the same checks and overwrite prompt as Season_Copy. It then moves the season folder
    ''' and the matching HTML, CSV and Text folders to the new name and renames the box-score files
    ''' inside.
    ''' </summary>
    Public Sub Season_Rename(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        If String.Equals(mRenameSeasonTo, mRenameSeason, StringComparison.OrdinalIgnoreCase) Then
            RooMessage("Season Rename", "Cannot rename to same name", "Please enter new name", 2, True)
            Exit Sub
        End If
        If mRenameSeasonTo = "" Or mRenameSeason = "" Then
            RooMessage("Season Rename", "Ensure season name has been entered", "Please enter new name", 2, True)
            Exit Sub
        End If
        If IsInvalidDir(mRenameSeasonTo) Then
            RooMessage("Season Rename", "Invalid Season Name (<>:""/\|?*$@)", "Please enter new name", 2, True)
            Exit Sub
        End If
        If System.IO.Directory.Exists(glUserPath & fGetSeasonDir() & "\" & mRenameSeasonTo) Then
            RooMessage("Season Rename", "Season already exists", "Overwrite?", message.dialogueyesno, True)
            If glGlobal.MessageReturn = message.resultno Then
                Exit Sub
            End If
        End If
        msg = New w_message
        With msg.bdr_message
            .Child = Nothing
            SetMsgFormat(msg)
            Dim gAlert As New Grid
            .Child = gAlert
            SetGrid(gAlert, 2, 1, (glSeasonW.ActualHeight / 25), "1")
            AddGridTB(gAlert, "Renaming " & mRenameSeason, glGlobal.hBrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gAlert, "In Progress.....", glGlobal.fBrush, 1, 0, "CIW", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.V9Msg = gAlert.Children(gAlert.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        DimScreen()
        msg.Show()
        Dim sTO As String
        Dim sFROM As String
        ' DirectoryInfo.MoveTo throws IOException when the destination already exists. Clearing
        ' the target with DeleteSeason first is what lets an approved overwrite go through.
        DeleteSeason(mRenameSeasonTo)
        If mDeleteFailed Then
            GetSeasons()
            ReShowSeasonTools()
            msg.Close()
            BrightScreen()
            Exit Sub
        End If
        sTO = glUserPath & fGetSeasonDir() & "\" & mRenameSeasonTo
        sFROM = glUserPath & fGetSeasonDir() & "\" & mRenameSeason
        DoEvents()
        Dim dir As New IO.DirectoryInfo(sFROM)
        dir.MoveTo(sTO)
        ' The HTML, CSV and Text folders use trimmed names and move only if they exist. The season
        ' folder above is addressed with the untrimmed name.
        sTO = glUserPath & "\HTML\" & Trim(mRenameSeasonTo)
        sFROM = glUserPath & "\HTML\" & Trim(mRenameSeason)
        If My.Computer.FileSystem.DirectoryExists(sFROM) Then
            dir = New IO.DirectoryInfo(sFROM)
            dir.MoveTo(sTO)
        End If
        sTO = glUserPath & "\CSV\" & Trim(mRenameSeasonTo)
        sFROM = glUserPath & "\CSV\" & Trim(mRenameSeason)
        If My.Computer.FileSystem.DirectoryExists(sFROM) Then
            dir = New IO.DirectoryInfo(sFROM)
            dir.MoveTo(sTO)
        End If
        sTO = glUserPath & "\Text\" & Trim(mRenameSeasonTo)
        sFROM = glUserPath & "\Text\" & Trim(mRenameSeason)
        If My.Computer.FileSystem.DirectoryExists(sFROM) Then
            dir = New IO.DirectoryInfo(sFROM)
            dir.MoveTo(sTO)
        End If
        ' By this point the boxscores folder sits under the new name, which is the folder
        ' RenameFiles scans.
        RenameFiles(mRenameSeason, mRenameSeasonTo)
        GetSeasons()
        ReShowSeasonTools()
        msg.Close()
        BrightScreen()
    End Sub
    ''' <summary>
    ''' Recursively deletes a season's folder and its HTML, CSV and Text folders, each only if
    ''' present, so a name with no folders is a harmless no-op. Any exception sets mDeleteFailed and
    ''' shows a message. Folders deleted before the failure stay deleted.
    ''' </summary>
    Public Sub DeleteSeason(ByVal sOLD As String)
        Dim sTO As String
        mDeleteFailed = False
        sTO = glUserPath & fGetSeasonDir() & "\" & sOLD
        DoEvents()
        Try
            Dim dir As New IO.DirectoryInfo(sTO)
            If My.Computer.FileSystem.DirectoryExists(sTO) Then
                dir.Delete(True)
            End If
            sTO = glUserPath & "\HTML\" & Trim(sOLD)
            If My.Computer.FileSystem.DirectoryExists(sTO) Then
                dir = New IO.DirectoryInfo(sTO)
                dir.Delete(True)
            End If
            sTO = glUserPath & "\CSV\" & Trim(sOLD)
            If My.Computer.FileSystem.DirectoryExists(sTO) Then
                dir = New IO.DirectoryInfo(sTO)
                dir.Delete(True)
            End If
            sTO = glUserPath & "\Text\" & Trim(sOLD)
            If My.Computer.FileSystem.DirectoryExists(sTO) Then
                dir = New IO.DirectoryInfo(sTO)
                dir.Delete(True)
            End If
        Catch
            mDeleteFailed = True
            RooMessage("DELETION FAILED", "Unable to Delete the Season", "Please close SAT and manually delete the season.", message.dialogueOK, True)
        End Try

    End Sub
    ''' <summary>
    ''' Returns False for a name that IsInvalidDir rejects, or when the user answers No to
    ''' overwriting an existing season. It returns True otherwise, including after an approved
    ''' overwrite, and removes nothing itself.
    ''' </summary>
    Public Function fSeasonOK(ByVal sName As String) As Boolean
        If IsInvalidDir(sName) Then
            RooMessage("Season Creation", "Invalid Season Name (<>:""/\|?*$@)", "Please enter new name", 2, True)
            fSeasonOK = False
        Else
            If System.IO.Directory.Exists(glUserPath & fGetSeasonDir() & "\" & sName) Then
                RooMessage("Season Creation", "Season game already exists", "Overwrite?", message.dialogueyesno, True)
                If glGlobal.MessageReturn = message.resultno Then
                    fSeasonOK = False
                    Exit Function
                End If
            End If
            fSeasonOK = True
        End If
    End Function
    ''' <summary>
    ''' Closes whatever msg holds, which is the confirm dialog when the delete was confirmed there,
    ''' then reuses the field for a progress window. After that it deletes the chosen season's
    ''' folders.
    ''' </summary>
    Public Sub Season_Delete(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        Dim sTO As String
        msg.Close()
        msg = New w_message
        With msg.bdr_message
            .Child = Nothing
            SetMsgFormat(msg)
            Dim gAlert As New Grid
            .Child = gAlert
            SetGrid(gAlert, 2, 1, (glSeasonW.ActualHeight / 25), "1")
            AddGridTB(gAlert, "Deleting " & mDeleteF, glGlobal.hBrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gAlert, "In Progress.....", glGlobal.fBrush, 1, 0, "CIW", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.V9Msg = gAlert.Children(gAlert.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        DimScreen()
        msg.Show()
        sTO = glUserPath & fGetSeasonDir() & "\" & mDeleteF
        DoEvents()
        Try
            Dim dir As New IO.DirectoryInfo(sTO)
            ' The season folder is deleted without the existence check used for the other three. A
            ' missing folder throws DirectoryNotFoundException and lands in the Catch with the
            ' failure message.
            dir.Delete(True)
            sTO = glUserPath & "\HTML\" & Trim(mDeleteF)
            If My.Computer.FileSystem.DirectoryExists(sTO) Then
                dir = New IO.DirectoryInfo(sTO)
                dir.Delete(True)
            End If
            sTO = glUserPath & "\CSV\" & Trim(mDeleteF)
            If My.Computer.FileSystem.DirectoryExists(sTO) Then
                dir = New IO.DirectoryInfo(sTO)
                dir.Delete(True)
            End If
            sTO = glUserPath & "\Text\" & Trim(mDeleteF)
            If My.Computer.FileSystem.DirectoryExists(sTO) Then
                dir = New IO.DirectoryInfo(sTO)
                dir.Delete(True)
            End If

            ' GetSeasons runs only when every deletion succeeded. ReShowSeasonTools below runs
            ' either way, using whatever glSeasons then holds.
            GetSeasons()
        Catch
            RooMessage("DELETION FAILED", "Unable to Delete the Season", "Please close SAT and manually delete the season.", message.dialogueOK, True)
        End Try
        ReShowSeasonTools()
        msg.Close()
        BrightScreen()
    End Sub
    Public Sub Season_Delete_Cancel(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        msg.Close()
        BrightScreen()
    End Sub
    ''' <summary>
    ''' Builds a DELETE and Cancel prompt and shows it with ShowDialog, which blocks here until the
    ''' window closes. BrightScreen then restores the screen.
    ''' </summary>
    Public Sub Season_Delete_Confirm(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        msg = New w_message
        With msg.bdr_message
            .Child = Nothing
            SetMsgFormat(msg)
            Dim gAlert As New Grid
            .Child = gAlert
            SetGrid(gAlert, 4, 1, (glSeasonW.ActualHeight / 25), "1")
            AddGridTB(gAlert, "Deleting " & mDeleteF, glGlobal.hBrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
            Dim g As New StackPanel
            Grid.SetRow(g, 1)
            Grid.SetRowSpan(g, 3)
            g.Orientation = Orientation.Vertical
            g.HorizontalAlignment = HorizontalAlignment.Center
            gAlert.Children.Add(g)
            g.Children.Add(AddButton("DELETE", "0", title.ConfirmDelete, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, True, True, False, 1, ""))
            g.Children.Add(AddButton("Cancel", "0", title.CancelDelete, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, True, False, 1, ""))
        End With
        msg.Owner = glSeasonW
        DimScreen()
        msg.ShowDialog()
        BrightScreen()
    End Sub
    ''' <summary>
    ''' Renames box-score files in the target season whose names contain sFrom by cutting Len(sFrom)
    ''' characters from the front and prefixing the trimmed sTo. With sFrom 2020 and sTo 2021,
    ''' 2020_wk1.htm becomes 2021_wk1.htm. The target must have a boxscores folder, or GetFiles
    ''' throws DirectoryNotFoundException.
    ''' </summary>
    Public Sub RenameFiles(ByVal sFrom As String, ByVal sTo As String)
        Dim srun As String
        Dim dir As New IO.DirectoryInfo(glUserPath & fGetSeasonDir() & "\" & sTo & "\boxscores")
        Dim filwe As IO.FileInfo() = dir.GetFiles
        Dim file As IO.FileInfo
        For Each file In filwe
            Dim sText As String = file.Name
            Dim sAFile As String = ""
            If InStr(sText, sFrom) > 0 Then
                ' InStr matches sFrom anywhere in the name, but the cut always takes characters
                ' from the front. The result is the intended one only when the name begins with
                ' sFrom.
                srun = Right(sText, Len(sText) - Len(sFrom))
                srun = Trim(sTo) & srun
                file.MoveTo(glUserPath & fGetSeasonDir() & "\" & sTo & "\boxscores\" & srun)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds stk_SeasonTools1 in this order: backup, master restore, season restore, copy,
    ''' rename and delete. Each panel is added only when its list has entries.
    ''' </summary>
    Public Sub ShowSeasonTools1()
        glSeasonW.stk_SeasonTools1.Children.Clear()
        Dim g As Grid
        Dim gData As ComboBox
        Dim gDataItem As New ComboBoxItem
        Dim gStk As New StackPanel

        OutputOptions("ToolsBackup")
        If mSeasons.Count > 0 Then
            g = AddGridStructureOption("Season Backup", glSeasonW.stk_SeasonTools1, glSeasonW)
            For count As Integer = 0 To 4
                Dim mrowdef As New RowDefinition
                g.RowDefinitions.Add(mrowdef)
            Next
            gStk = New StackPanel
            Grid.SetRow(gStk, 2)
            gStk.Orientation = Orientation.Horizontal
            gStk.HorizontalAlignment = HorizontalAlignment.Center
            g.Children.Add(gStk)
            Dim mText As String
            mText = "Select Season to Backup"
            AddGridTB(g, mText, glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            'mseasonlist
            gData = Display_V9.GetNewComboBox()
            gData.Background = New SolidColorBrush(glSkin.Back_L)
            gData.Margin = New Thickness(2)
            gData.FontSize = GetFontSize(16, False)
            gData.Foreground = Brushes.Black
            gData.MinWidth = glSeasonW.ActualWidth / 10
            For count As Integer = 0 To mSeasons.Count - 1
                gDataItem.FontSize = GetFontSize(16, False)
                gDataItem = New ComboBoxItem
                gDataItem.Margin = New Thickness(2, 2, 5, 2)
                gDataItem.Foreground = Brushes.Black
                gDataItem.Background = New SolidColorBrush(glSkin.Back_L)
                gDataItem.Content = mSeasons(count)
                gData.Tag += mSeasons(count) & "*"            'For dropdown boxes
                gData.Items.Add(gDataItem)
            Next
            ' The first season is the backup target until File_backup records another choice.
            mBackupF = mSeasons(0)
            Grid.SetRow(gData, 3)
            gStk.Children.Add(gData)
            AddHandler gData.SelectionChanged, AddressOf File_backup
            gData.SelectedIndex = 0
            gStk.Children.Add(AddButton("Backup", "0", title.SingleBackup, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
        End If
        OutputOptions("ToolsMaster Restore")
        ' The master restore panel and its Update With Master Seasons button appear only when the
        ' Master or Master_C folder held at least one .saz file at the last ShowSeasonTools.
        If mRestoreM.Count > 0 Then
            g = AddGridStructureOption("Master Restore", glSeasonW.stk_SeasonTools1, glSeasonW)
            For count As Integer = 0 To 6
                Dim mrowdef As New RowDefinition
                g.RowDefinitions.Add(mrowdef)
            Next
            gStk = New StackPanel
            Grid.SetRow(gStk, 2)
            gStk.Orientation = Orientation.Horizontal
            gStk.HorizontalAlignment = HorizontalAlignment.Center
            g.Children.Add(gStk)
            Dim mText As String
            mText = "Select Season to Restore"
            AddGridTB(g, mText, glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            'mseasonlist
            gData = Display_V9.GetNewComboBox()
            gData.Background = New SolidColorBrush(glSkin.Back_L)
            gData.Margin = New Thickness(2)
            gData.FontSize = GetFontSize(16, False)
            gData.Foreground = Brushes.Black
            gData.MinWidth = glSeasonW.ActualWidth / 10
            For count As Integer = 0 To mRestoreM.Count - 1
                gDataItem.FontSize = GetFontSize(16, False)
                gDataItem = New ComboBoxItem
                gDataItem.Margin = New Thickness(2, 2, 5, 2)
                gDataItem.Foreground = Brushes.Black
                gDataItem.Background = New SolidColorBrush(glSkin.Back_L)
                gDataItem.Content = mRestoreM(count)
                gData.Tag += mRestoreM(count) & "*"            'For dropdown boxes
                gData.Items.Add(gDataItem)
            Next
            ' The first master archive is the default, matching SelectedIndex 0 below.
            mRestoreMF = mRestoreM(0)
            Grid.SetRow(gData, 3)
            gStk.Children.Add(gData)
            AddHandler gData.SelectionChanged, AddressOf File_RestoreM
            gData.SelectedIndex = 0
            gStk.Children.Add(AddButton("Restore", "0", title.RestoreMaster, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
            gStk = New StackPanel
            Grid.SetRow(gStk, 3)
            gStk.Margin = New Thickness(GetThickness(2))
            gStk.Orientation = Orientation.Horizontal
            gStk.HorizontalAlignment = HorizontalAlignment.Center
            g.Children.Add(gStk)
            gStk.Children.Add(AddButton("Update With Master Seasons", "0", title.UpdateMaster, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 6, 1, False, False, False, False, 1, ""))
        End If
        OutputOptions("ToolsRestore")
        If mRestore.Count > 0 Then
            g = AddGridStructureOption("Season Restore", glSeasonW.stk_SeasonTools1, glSeasonW)
            For count As Integer = 0 To 4
                Dim mrowdef As New RowDefinition
                g.RowDefinitions.Add(mrowdef)
            Next
            gStk = New StackPanel
            Grid.SetRow(gStk, 2)
            gStk.Orientation = Orientation.Horizontal
            gStk.HorizontalAlignment = HorizontalAlignment.Center
            g.Children.Add(gStk)
            Dim mText As String
            mText = "Select Season to Restore"
            AddGridTB(g, mText, glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            'mseasonlist
            gData = Display_V9.GetNewComboBox()
            gData.Background = New SolidColorBrush(glSkin.Back_L)
            gData.Margin = New Thickness(2)
            gData.FontSize = GetFontSize(16, False)
            gData.Foreground = Brushes.Black
            gData.MinWidth = glSeasonW.ActualWidth / 10
            For count As Integer = 0 To mRestore.Count - 1
                gDataItem.FontSize = GetFontSize(16, False)
                gDataItem = New ComboBoxItem
                gDataItem.Margin = New Thickness(2, 2, 5, 2)
                gDataItem.Foreground = Brushes.Black
                gDataItem.Background = New SolidColorBrush(glSkin.Back_L)
                gDataItem.Content = mRestore(count)
                gData.Tag += mRestore(count) & "*"            'For dropdown boxes
                gData.Items.Add(gDataItem)
            Next
            ' The first backup archive is the default restore choice until File_Restore changes
            ' it.
            mRestoreF = mRestore(0)
            Grid.SetRow(gData, 3)
            gStk.Children.Add(gData)
            AddHandler gData.SelectionChanged, AddressOf File_Restore
            gData.SelectedIndex = 0
            gStk.Children.Add(AddButton("Restore", "0", title.RestoreSingle, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
        End If

        OutputOptions("ShowSeasonCopy")
        If mSeasons.Count > 0 Then
            ShowSeasonCopy()
        End If
        OutputOptions("ShowSeasonRename")
        If mSeasons.Count > 0 Then
            ShowSeasonRename()
        End If
        OutputOptions("ShowSeasonDelete")
        ' ShowSeasonDelete reads mSeasons(0) without a check of its own. This guard keeps it from
        ' throwing ArgumentOutOfRangeException when the league has no seasons.
        If mSeasons.Count > 0 Then
            ShowSeasonDelete()
        End If
    End Sub
    ''' <summary>
    ''' Clears stk_SeasonTools2 and adds the Season Creation panel: format buttons, World Cup
    ''' buttons and a template combo with its button. It then adds Season Edit when there are
    ''' editable seasons.
    ''' </summary>
    Public Sub ShowSeasonTools2()
        glSeasonW.stk_SeasonTools2.Children.Clear()
        Dim g As Grid
        Dim gData As ComboBox
        Dim gDataItem As New ComboBoxItem
        Dim g3 As New StackPanel

        OutputOptions("SeasonCreation")
        g = AddGridStructureOption("Season Creation", glSeasonW.stk_SeasonTools2, glSeasonW)
        For count As Integer = 0 To 4
            Dim mrowdef As New RowDefinition
            g.RowDefinitions.Add(mrowdef)
        Next

        Dim g2 As New Grid
        SetGrid(g2, 10, 2, 0, "11")
        Grid.SetRow(g2, 1)
        g.Children.Add(g2)

        Dim gStk As New StackPanel
        Grid.SetRow(gStk, 1)
        gStk.HorizontalAlignment = HorizontalAlignment.Center
        g2.Children.Add(gStk)
        gStk.Orientation = Orientation.Vertical
        ' Each button's tag is the season type handed to CreateSeason through
        ' Season_Creation_Click. 0, 1, 2, 12, 3 and 4 are on the left; the World Cup sizes use 5
        ' to 10 on the right; the template button uses 11.
        gStk.Children.Add(AddButton("Free Format", "0", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))
        gStk.Children.Add(AddButton("League Format", "1", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))
        gStk.Children.Add(AddButton("Single Team", "2", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))
        gStk.Children.Add(AddButton("Head to Head", "12", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))
        gStk.Children.Add(AddButton("Tournament", "3", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))
        gStk.Children.Add(AddButton("Playoff", "4", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))

        gStk = New StackPanel
        Grid.SetRow(gStk, 1)
        Grid.SetColumn(gStk, 1)
        gStk.HorizontalAlignment = HorizontalAlignment.Center
        g2.Children.Add(gStk)
        gStk.Orientation = Orientation.Vertical
        gStk.Children.Add(AddButton("8 Team World Cup x1", "5", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))
        gStk.Children.Add(AddButton("8 Team World Cup x2", "6", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))
        gStk.Children.Add(AddButton("16 Team World Cup x1", "7", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))
        gStk.Children.Add(AddButton("16 Team World Cup x2", "8", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))
        gStk.Children.Add(AddButton("32 Team World Cup x1", "9", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))
        gStk.Children.Add(AddButton("32 Team World Cup x2", "10", title.CreateSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 1, ""))
        OutputOptions("SeasonTemplate")
        Dim g_Rahm As New Border
        g_Rahm.BorderBrush = glGlobal.hBrush
        g_Rahm.BorderThickness = New Thickness(GetThickness(1))
        Grid.SetRow(g_Rahm, 2)
        Grid.SetColumnSpan(g_Rahm, 2)
        Dim ggg As New Grid
        SetGrid(ggg, 2, 2, 0, "11")
        g_Rahm.Child = ggg
        g2.Children.Add(g_Rahm)
        Dim mText As String
        mText = "Season Template"
        AddGridTB(ggg, mText, glGlobal.fBrush, 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        'mseasonlist
        gData = Display_V9.GetNewComboBox()
        gData.Background = New SolidColorBrush(glSkin.Back_L)
        gData.Margin = New Thickness(2)
        gData.FontSize = GetFontSize(16, False)
        gData.Foreground = Brushes.Black
        gData.MinWidth = glSeasonW.ActualWidth / 10

        Grid.SetRow(gData, 1)
        ggg.Children.Add(gData)
        For count As Integer = 0 To glSeasons.Count - 1
            Dim mName As String = Globals.glSeasons(count).Name
            ' Comparing Pro with Not College keeps seasons of the current league: in pro mode Pro
            ' must be True, in college mode False.
            If Globals.glSeasons(count).Pro = Not glUserOpt.College Then
                ' Templates exclude single-team (FreeTeams 1), playoff and tournament seasons,
                ' along with those of Type 8 or above.
                If Globals.glSeasons(count).Type < 8 And Not Globals.glSeasons(count).FreeTeams = 1 And Not Globals.glSeasons(count).Playoff And Not Globals.glSeasons(count).Tourney Then
                    gDataItem.FontSize = GetFontSize(16, False)
                    gDataItem = New ComboBoxItem
                    gDataItem.Margin = New Thickness(2, 2, 5, 2)
                    gDataItem.Foreground = Brushes.Black
                    gDataItem.Background = New SolidColorBrush(glSkin.Back_L)
                    gDataItem.Content = Globals.glSeasons(count).Name
                    gData.Tag += (Globals.glSeasons(count).Name & "*")            'For dropdown boxes
                    gData.Items.Add(gDataItem)
                    ' This runs inside the loop, so the handler is attached once per listed
                    ' template. Each attachment stores the same selected name.
                    AddHandler gData.SelectionChanged, AddressOf Season_Template
                End If
            End If
        Next
        ' Selecting index 0 fires Season_Template, so glSeasonCreation.Template starts as the
        ' first listed template.
        gData.SelectedIndex = 0

        ggg.Children.Add(AddButton("Create From Template", "11", title.CreateSeason, 0, 1, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, True, False, 2, ""))
        OutputOptions("ShowSeasonEdit")
        If mSeasonsE.Count > 0 Then
            ShowSeasonEdit()
        End If
    End Sub
    Private Sub Season_Template(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        ' The tag holds names each followed by "*". "A*B*" splits into A, B and an empty last
        ' entry, so SelectedIndex 1 picks B.
        Dim testArray() As String = Split(sender.tag, "*")
        glSeasonCreation.Template = testArray(sender.selectedindex)
    End Sub
    Public Sub Season_Creation_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        ' Val turns the button tag into the season type, for example "12" into 12 for Head to
        ' Head.
        CreateSeason(Val(sender.tag))
    End Sub
    ''' <summary>
    ''' Adds the deletion panel. The DELETE button here leads to the confirmation step, and the
    ''' chosen name waits in mDeleteF.
    ''' </summary>
    Public Sub ShowSeasonDelete()
        Dim g As Grid
        Dim gData As ComboBox
        Dim gDataItem As New ComboBoxItem
        Dim gStk As New StackPanel

        g = AddGridStructureOption("Season Deletion", glSeasonW.stk_SeasonTools1, glSeasonW)
        For count As Integer = 0 To 4
            Dim mrowdef As New RowDefinition
            g.RowDefinitions.Add(mrowdef)
        Next
        gStk = New StackPanel
        Grid.SetRow(gStk, 2)
        gStk.Orientation = Orientation.Horizontal
        gStk.HorizontalAlignment = HorizontalAlignment.Center
        g.Children.Add(gStk)

        Dim mText As String
        mText = "Select Season to DELETE"
        AddGridTB(g, mText, glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        'mseasonlist
        gData = Display_V9.GetNewComboBox()
        gData.Background = New SolidColorBrush(glSkin.Back_L)
        gData.Margin = New Thickness(2)
        gData.FontSize = GetFontSize(16, False)
        gData.Foreground = Brushes.Black
        gData.MinWidth = glSeasonW.ActualWidth / 10
        For count As Integer = 0 To mSeasons.Count - 1
            gDataItem.FontSize = GetFontSize(16, False)
            gDataItem = New ComboBoxItem
            gDataItem.Margin = New Thickness(2, 2, 5, 2)
            gDataItem.Foreground = Brushes.Black
            gDataItem.Background = New SolidColorBrush(glSkin.Back_L)
            gDataItem.Content = mSeasons(count)
            gData.Tag += mSeasons(count) & "*"            'For dropdown boxes
            gData.Items.Add(gDataItem)
        Next
        ' The first season is the deletion target until File_Delete records another.
        mDeleteF = mSeasons(0)
        Grid.SetRow(gData, 3)
        gStk.Children.Add(gData)
        AddHandler gData.SelectionChanged, AddressOf File_Delete
        gData.SelectedIndex = 0
        gStk.Children.Add(AddButton("DELETE", "0", title.DeleteSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, True, False, False, 1, ""))
    End Sub
    ''' <summary>
    ''' Lists the editable seasons from mSeasonsE and warns that editing resets the season and loses
    ''' its replay data.
    ''' </summary>
    Public Sub ShowSeasonEdit()
        Dim g As Grid
        Dim gData As ComboBox
        Dim gDataItem As New ComboBoxItem
        Dim gStk As New StackPanel

        g = AddGridStructureOption("Season Edit", glSeasonW.stk_SeasonTools2, glSeasonW)
        For count As Integer = 0 To 3
            Dim mrowdef As New RowDefinition
            g.RowDefinitions.Add(mrowdef)
        Next
        gStk = New StackPanel
        Grid.SetRow(gStk, 1)
        gStk.Orientation = Orientation.Horizontal
        gStk.HorizontalAlignment = HorizontalAlignment.Center
        g.Children.Add(gStk)

        Dim mText As String
        mText = "Select Season to Edit"
        'mseasonlist
        gData = Display_V9.GetNewComboBox()
        gData.Background = New SolidColorBrush(glSkin.Back_L)
        gData.Margin = New Thickness(2)
        gData.FontSize = GetFontSize(16, False)
        gData.Foreground = Brushes.Black
        gData.MinWidth = glSeasonW.ActualWidth / 10
        For count As Integer = 0 To mSeasonsE.Count - 1
            gDataItem.FontSize = GetFontSize(16, False)
            gDataItem = New ComboBoxItem
            gDataItem.Margin = New Thickness(2, 2, 5, 2)
            gDataItem.Foreground = Brushes.Black
            gDataItem.Background = New SolidColorBrush(glSkin.Back_L)
            gDataItem.Content = mSeasonsE(count)
            gData.Tag += mSeasonsE(count) & "*"            'For dropdown boxes
            gData.Items.Add(gDataItem)
        Next
        ' Cleared and then set only when the list has entries, so a stale name from an earlier
        ' rebuild is not carried over.
        mEditF = ""
        If mSeasonsE.Count > 0 Then
            mEditF = mSeasonsE(0)
        End If
        Grid.SetRow(gData, 3)
        gStk.Children.Add(gData)
        AddHandler gData.SelectionChanged, AddressOf File_Edit
        gData.SelectedIndex = 0
        AddGridTB(g, "Editing a season will reset the season and all replay data will be lost", glGlobal.hBrush, 3, 0, "CIW", 14, 1, 1, "", "", 0, 0, 0)
        gStk.Children.Add(AddButton("Edit", "0", title.EditSeason, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, True, False, False, 1, ""))
    End Sub
    ''' <summary>
    ''' Loads the chosen season's options and team file, works out its creation type, and reopens
    ''' CreateSeason on it in edit mode.
    ''' </summary>
    Public Sub Season_Edit_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        glSeasonCreation = New c_SeasonCreation
        glSeasonCreation.Edit = True            'regardless of what type is about to be created, this is an edit game.
        'I create a new sc because otherwise I won't be able to create free format games.
        Mouse.OverrideCursor = Cursors.Wait
        DimScreen()
        DoEvents()
        glSeasonCreation.Template = mEditF
        ' The path is built with fSeasonDir, and the folder is named by the template, which is the
        ' season being edited.
        Dim sDir As String = glUserPath & fSeasonDir() & "\" & glSeasonCreation.Template
        LSBinary(glSeasonOpt, sDir & "\options.s10", True)            'loads the options file for the template file
        ' The checks run in this order, so a season flagged both Tourney and Playoff is treated as
        ' type 3. The numbers match the creation button tags: 3 Tournament, 12 Head to Head, 4
        ' Playoff, 2 Single Team, and 11 for template-style seasons.
        If glSeasonOpt.Tourney Then
            glSeasonCreation.Type = 3
        ElseIf glSeasonOpt.HTH Then
            glSeasonCreation.Type = 12
        ElseIf glSeasonOpt.Playoff Then
            glSeasonCreation.Type = 4
        ElseIf glSeasonOpt.FreeTeams = 1 Then
            glSeasonCreation.Type = 2
        Else
            glSeasonCreation.Type = 11
        End If
        glSeasonCreation.FreeTeams = glSeasonOpt.FreeTeams

        ' Name is set equal to the template, so the edited season is rebuilt under its existing
        ' name.
        glSeasonCreation.Name = glSeasonCreation.Template
        ' glTeamDB must hold this season's team data before CreateSeason runs, so it is loaded
        ' before the call.
        LSBinary(glTeamDB, sDir & "\team.s10", True) 'TEAM INFO       'This loads the file that will be edited
        CreateSeason(glSeasonCreation.Type)
    End Sub
    ''' <summary>
    ''' Shows a progress window and runs BackupFile on the selected season. It does not refresh the
    ''' restore list, which is read from disk only in ShowSeasonTools.
    ''' </summary>
    Public Sub backup(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        msg = New w_message
        With msg.bdr_message
            .Child = Nothing
            SetMsgFormat(msg)
            Dim gAlert As New Grid
            .Child = gAlert
            SetGrid(gAlert, 2, 1, (glSeasonW.ActualHeight / 25), "1")
            AddGridTB(gAlert, "Backing Up " & mBackupF, glGlobal.hBrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
            ' The progress line starts as a bare carriage return and is exposed through
            ' glGlobal.V9Msg for status text during the backup.
            AddGridTB(gAlert, vbCr, glGlobal.fBrush, 1, 0, "CIW", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.V9Msg = gAlert.Children(gAlert.Children.Count - 1)
        End With
        DimScreen()
        msg.Owner = glSeasonW
        msg.Show()
        BackupFile(mBackupF)
        msg.Close()
        BrightScreen()
    End Sub
    ''' <summary>
    ''' Restores the chosen backup archive with the second argument False, then re-reads the seasons
    ''' so the restored one shows in the panels.
    ''' </summary>
    Public Sub Restore(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        msg = New w_message
        With msg.bdr_message
            .Child = Nothing
            SetMsgFormat(msg)
            Dim gAlert As New Grid
            .Child = gAlert
            SetGrid(gAlert, 2, 1, (glSeasonW.ActualHeight / 25), "1")
            AddGridTB(gAlert, "Restoring " & mRestoreF, glGlobal.hBrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gAlert, vbCr, glGlobal.fBrush, 1, 0, "CIW", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.V9Msg = gAlert.Children(gAlert.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        DimScreen()
        msg.Show()
        RestoreSeason(mRestoreF, False)
        GetSeasons()
        ReShowSeasonTools()
        msg.Close()
        BrightScreen()
    End Sub
    ''' <summary>
    ''' Identical to Restore except that it passes True and uses the master archive list. In college
    ''' mode it also calls SetDemo before the season list is refreshed.
    ''' </summary>
    Public Sub MasterRestore(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        msg = New w_message
        With msg.bdr_message
            .Child = Nothing
            SetMsgFormat(msg)
            Dim gAlert As New Grid
            .Child = gAlert
            SetGrid(gAlert, 2, 1, (glSeasonW.ActualHeight / 25), "1")
            AddGridTB(gAlert, "Restoring " & mRestoreMF, glGlobal.hBrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gAlert, vbCr, glGlobal.fBrush, 1, 0, "CIW", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.V9Msg = gAlert.Children(gAlert.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        DimScreen()
        msg.Show()
        RestoreSeason(mRestoreMF, True)
        If glUserOpt.College Then
            SetDemo()
        End If
        GetSeasons()
        ReShowSeasonTools()
        msg.Close()
        BrightScreen()
    End Sub
    ''' <summary>
    ''' Each selection handler here uses the same tag split as Season_Template and stores only the
    ''' chosen name. The later button click does the work.
    ''' </summary>
    Private Sub File_Edit(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim testArray() As String = Split(sender.tag, "*")
        mEditF = testArray(sender.selectedindex)
    End Sub
    Private Sub SeasonCopy_Selection(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim testArray() As String = Split(sender.tag, "*")
        mCopySeason = testArray(sender.selectedindex)
    End Sub
    Private Sub SeasonRename_Selection(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim testArray() As String = Split(sender.tag, "*")
        mRenameSeason = testArray(sender.selectedindex)
    End Sub
    ''' <summary>
    ''' The copy target tracks each keystroke. Empty or invalid names are caught only when
    ''' Season_Copy runs.
    ''' </summary>
    Private Sub SeasonCopy_Name_Change(sender As Object, e As TextChangedEventArgs)
        e.Handled = True
        mCopySeasonTo = sender.text
    End Sub
    Private Sub SeasonRename_Name_Change(sender As Object, e As TextChangedEventArgs)
        e.Handled = True
        mRenameSeasonTo = sender.text
    End Sub
    ''' <summary>
    ''' Updates glSATV9Path on each keystroke. V9Files_Clicked may later append a trailing backslash
    ''' to the stored value without changing the box.
    ''' </summary>
    Private Sub V9Path_Change(sender As Object, e As TextChangedEventArgs)
        e.Handled = True
        glSATV9Path = sender.text
    End Sub
    Private Sub File_backup(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim testArray() As String = Split(sender.tag, "*")
        mBackupF = testArray(sender.selectedindex)
    End Sub
    Private Sub File_Delete(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim testArray() As String = Split(sender.tag, "*")
        mDeleteF = testArray(sender.selectedindex)
    End Sub
    Private Sub File_Restore(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim testArray() As String = Split(sender.tag, "*")
        mRestoreF = testArray(sender.selectedindex)
    End Sub
    Private Sub File_RestoreM(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim testArray() As String = Split(sender.tag, "*")
        mRestoreMF = testArray(sender.selectedindex)
    End Sub
    Private Sub V9_convert(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim testArray() As String = Split(sender.tag, "*")
        mConvert = testArray(sender.selectedindex)
    End Sub
    ''' <summary>
    ''' Imports the single V9 folder in mConvert. The empty-name check comes before fBlocked, so its
    ''' message shows even when other actions would be blocked.
    ''' </summary>
    Public Sub ActuallyConvertV9_New(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If mConvert = "" Then
            RooMessage("FILE ERROR", "No season selected", "", message.dialogueOK, True)
            Exit Sub
        End If
        If fBlocked() Then Exit Sub
        msg = New w_message
        With msg.bdr_message
            .Child = Nothing
            SetMsgFormat(msg)
            Dim gAlert As New Grid
            .Child = gAlert
            For count As Integer = 0 To 4
                Dim mrowdef As New RowDefinition
                gAlert.RowDefinitions.Add(mrowdef)
            Next
            ' glGlobal.Year holds the folder name for the length of LegacyLoad and is cleared once
            ' the import and refresh are done.
            glGlobal.Year = mConvert
            AddGridTB(gAlert, "Converting " & mConvert, glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gAlert, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.V9Msg = gAlert.Children(gAlert.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        DimScreen()
        msg.Show()
        ' Once LegacyLoad returns, GetSeasons and ReShowSeasonTools put the imported season into
        ' the lists. That rebuild also resets mConvert to the first V9 folder.
        LegacyLoad()
        GetSeasons()
        ReShowSeasonTools()
        msg.Close()
        BrightScreen()
        glGlobal.Year = ""
    End Sub
    ''' <summary>
    ''' Gives the message window a transparent background and a rounded border, with a skin brush
    ''' fill and a border in the skin foreground colour. The sizes are scaled through GetThickness.
    ''' </summary>
    Public Sub SetMsgFormat(msg As w_message)
        With msg
            .Background = New SolidColorBrush(Colors.Transparent)
            .bdr_message.CornerRadius = New CornerRadius(GetThickness(4), GetThickness(4), GetThickness(4), GetThickness(4))
            .bdr_message.Background = GetSkinBrushTB()
            .bdr_message.BorderBrush = New SolidColorBrush(glSkin.Fore)
            .bdr_message.BorderThickness = New Thickness(GetThickness(3))
        End With
    End Sub
    ''' <summary>
    ''' Imports every V9 folder in turn, opening a progress window and refreshing the panels after
    ''' each. UBound minus 1 skips the empty entry after the last "*": "A*B*" splits into three
    ''' entries, UBound is 2, and the loop runs for 0 and 1.
    ''' </summary>
    Public Sub ActuallyConvertAll_New(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        ' The name list is split once before the loop. The ReShowSeasonTools call inside the loop
        ' rebuilds mAllFiles and resets mConvert, but that does not change which folders are
        ' imported.
        Dim testArray() As String = Split(mAllFiles, "*")
        Dim tTotal As Integer = UBound(testArray) - 1
        For count As Integer = 0 To tTotal
            mConvert = testArray(count)

            msg = New w_message
            With msg.bdr_message
                .Child = Nothing
                SetMsgFormat(msg)
                Dim gAlert As New Grid
                .Child = gAlert
                For temp As Integer = 0 To 4
                    Dim mrowdef As New RowDefinition
                    gAlert.RowDefinitions.Add(mrowdef)
                Next
                glGlobal.Year = mConvert
                AddGridTB(gAlert, "Converting " & mConvert, glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(gAlert, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
                glGlobal.V9Msg = gAlert.Children(gAlert.Children.Count - 1)
            End With
            msg.Owner = glSeasonW
            DimScreen()
            msg.Show()
            LegacyLoad()
            GetSeasons()
            ReShowSeasonTools()
            msg.Close()
            BrightScreen()
        Next
        ' Year is cleared only after the last import. Between imports it always holds the name of
        ' the folder being converted.
        glGlobal.Year = ""
    End Sub
End Module
