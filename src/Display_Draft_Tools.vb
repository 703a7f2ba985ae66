' Builds the Draft Tools screen of the season window and carries out what its controls ask for:
' starting, continuing and supplementing a draft, rolling a season, creating, editing and deleting
' draft player pools, and creating, amending and viewing team files. ShowDraftTools is the entry
' point. It resets the selection fields, then ShowDraftTools1, 2 and 3 fill the three tool columns
' with panels whose combo boxes keep, in their Tag, a '#'-separated list of the values behind the
' items. Selection handlers decode that Tag into module fields and reveal the matching action
' button, and the action methods later read those fields, so a choice must be made before its
' action runs. Team file actions load or save one team into slot 1 of the shared glTeamDB,
' glPlayersDB and glDefDB collections, each of which keeps an empty record at index 0.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Module Display_Draft_Tools
    'Draft
    Private mDraftIP As New Collection(Of String)
    ''' <summary>
    ''' Second combo of the Amend Team File panel. ShowTeamTeam refills it with the team files of
    ''' the folder picked in the first combo, and its Tag holds their full paths in item order.
    ''' </summary>
    Private TeamAmendCB As ComboBox
    ''' <summary>
    ''' Plays the same part as TeamAmendCB for the View Team File panel and is filled by
    ''' ShowTeamTeamV.
    ''' </summary>
    Private TeamViewCB As ComboBox
    ''' <summary>
    ''' Full path of the team file picked for amending, read by TeamFile_Amend. mViewTeam below
    ''' holds the path for TeamFile_View in the same way.
    ''' </summary>
    Private mAmendTeam As String
    Private mViewTeam As String
    ''' <summary>
    ''' The Border fields of this kind hold action buttons that start hidden. Each is made visible
    ''' by its selection handler only once a real item is picked, so the button cannot be reached
    ''' while its combo shows the placeholder.
    ''' </summary>
    Private mAmendButton As Border
    Private mViewButton As Border
    Private mPool As New Collection(Of String)
    ''' <summary>
    ''' One progress window shared by the long-running actions. Each action replaces it with a fresh
    ''' w_message, shows it owned by the season window and closes it when done. glGlobal.V9Msg
    ''' points at its second text line so that later steps can write status text.
    ''' </summary>
    Private msg As New w_message
    Private mSupplementalSeason As String
    Private mSDButton As Border
    ''' <summary>
    ''' Full path of the temp team file picked in the Edit Temp Team File panel. ShowTeamStuff
    ''' empties it each time the panel is rebuilt.
    ''' </summary>
    Private mTempTeam As String = ""
    Private mTTButton As Border
    ''' <summary>
    ''' Track the two 'Include Future Year PVs' check boxes, one in Start Draft and one in
    ''' Supplemental Draft. ShowDraftTools resets both to False because the boxes are rebuilt
    ''' unchecked, and each click handler flips its own flag.
    ''' </summary>
    Private mFYPV As Boolean
    Private mFYPVS As Boolean
    ''' <summary>
    ''' Pool names here are kept without their four-character '.spp' extension. Delete_Pool adds the
    ''' extension back to build a path, and DisplayDraftPool receives the bare name.
    ''' </summary>
    Private mPoolEdit As String
    Private mPEButton As Border
    Private mDSButton As Border
    Private mDraftSeason As String
    Private mDraftPool As String
    Private mDraftEdit As String
    ''' <summary>
    ''' The three Roll Season choices: base, new and player season. RollSeason_Change keeps them
    ''' distinct and shows the Roll Season button only when all three are non-empty.
    ''' </summary>
    Private mBaseSeason As String
    Private mPlayerSeason As String
    Private mNewSeason As String
    Private mRSButton As Border
    Private mPoolDelete As String
    Private mPDButton As Border

    ''' <summary>
    ''' Rebuilds the whole Draft Tools screen. It first empties the Start Draft, Roll Season and
    ''' check-box fields, so no choice from an earlier visit can reach an action whose combo now
    ''' shows its placeholder. It then sets up the header, lists the subfolders of the draft folder
    ''' into mDraftIP, and builds the three columns. Delete_Pool calls it again so every pool list
    ''' reflects the removed file.
    ''' </summary>
    Public Sub ShowDraftTools()
        Dim Offset1 As New Point
        Offset1.X = 0
        Offset1.Y = 0

        Dim Offset2 As New Point
        Offset2.X = 1
        Offset2.Y = 0

        mDraftSeason = ""
        mDraftPool = ""
        mBaseSeason = ""
        mPlayerSeason = ""
        mNewSeason = ""
        mFYPV = False
        mFYPVS = False
        glSeasonW.lblOptionsName.FontSize = GetFontSize(20)
        Dim Pro As String = "Pro"
        If glUserOpt.College Then Pro = "College"
        ' A new c_SeasonCreation is stored in the global on every visit, replacing whatever object
        ' an earlier visit left there.
        glSeasonCreation = New c_SeasonCreation
        glSeasonW.lblSeasonToolsName.Content = Pro & " Draft Tools"

        Dim BaseFolder As String
        SetHeader(glSeasonW.bdrSeasonTools, True, glSeasonW.imgSeasonToolsLogo)
        glSeasonW.imgSeasonToolsLogo.Tag = "010201"
        glSeasonW.imgSeasonToolsLogo.Cursor = Cursors.Hand

        mDraftIP.Clear()
        ' Panel for the header's Close button. It sits in grid column 2, the column the loop below
        ' empties first.
        Dim stk As New StackPanel
        Grid.SetColumn(stk, 2)
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center

        ' Takes out the Close panel an earlier visit left in column 2, so only one stays.
        For k As Integer = glSeasonW.g_SeasonTools_Header.Children.Count - 1 To 0 Step -1
            If Grid.GetColumn(glSeasonW.g_SeasonTools_Header.Children(k)) = 2 Then glSeasonW.g_SeasonTools_Header.Children.RemoveAt(k)
        Next
        glSeasonW.g_SeasonTools_Header.Children.Add(stk)
        stk.Children.Add(AddButton("Close", "0", 21, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 20))

        ' College mode reads Draft_C instead of Draft under glUserPath.
        ' DirectoryInfo.GetDirectories throws when the folder does not exist, so that folder has
        ' to be present before this screen opens.
        BaseFolder = glUserPath & "Draft\"
        If glUserOpt.College Then BaseFolder = glUserPath & "Draft_C\"
        Dim dirInfo = New IO.DirectoryInfo(BaseFolder)
        Dim dirs = dirInfo.GetDirectories
        For Each di As IO.DirectoryInfo In dirs
            mDraftIP.Add(di.Name)
        Next
        ' The order fixes the layout. Column 1 gets start, continue and single-team draft plus the
        ' pool tools, column 2 the team file panels, and column 3 roll season and supplemental
        ' draft. Each of the three routines clears its own column before adding to it, so calling
        ' one alone refreshes just that column.
        ShowDraftTools1()
        ShowDraftTools2()
        ShowDraftTools3()
    End Sub

    ''' <summary>
    ''' Clears column 2 and rebuilds only the team file panels, leaving the other two columns as
    ''' they are.
    ''' </summary>
    Public Sub ShowDraftTools2()
        glSeasonW.stk_SeasonTools2.Children.Clear()
        ShowTeamStuff()
    End Sub

    ''' <summary>
    ''' Builds the team file panels in column 2. Create Team File is always shown, and Edit Temp
    ''' Team File only when the temp team folder holds .T10 files. Amend Team File and View Team
    ''' File use a two-stage choice: a team folder first, then a file inside it in a second combo.
    ''' mTempTeam is emptied so the Edit button cannot act on a file chosen on an earlier visit.
    ''' </summary>
    Public Sub ShowTeamStuff()
        mTempTeam = ""
        Dim g As Grid
        Dim Title As String = "Create Team File"

        g = AddGridStructureOption(Title, glSeasonW.stk_SeasonTools2, glSeasonW)

        Dim i As Integer
        For i = 0 To 1
            Dim row As New RowDefinition
            g.RowDefinitions.Add(row)
        Next

        Dim stk As New StackPanel
        Grid.SetRow(stk, 1)
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(stk)
        stk.Children.Add(AddButton("Create", "0", 74, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
        ' The temp team folder is 'tempteam', or 'tempteam_C' in college mode.
        ' DirectoryInfo.GetFiles throws if it is missing, so the folder must exist before the
        ' panel is built.
        Dim BaseFolder = glUserPath & "tempteam"
        If glUserOpt.College Then BaseFolder &= "_C"
        Dim dirInfo = New IO.DirectoryInfo(BaseFolder)
        Dim dirFiles = dirInfo.GetFiles("*.T10")
        ' CB and CBI are reused for each panel below. A new combo is fetched before each panel, so
        ' handlers and Tag strings never end up shared between panels.
        Dim CB As ComboBox = GetNewComboBox()
        Dim CBI As New ComboBoxItem, Count As Integer = 0
        If dirFiles.Length > 0 Then
            Dim file As System.IO.FileInfo
            g = AddGridStructureOption("Edit Temp Team File", glSeasonW.stk_SeasonTools2, glSeasonW)
            Dim j As Integer
            For j = 0 To 3
                Dim row As New RowDefinition
                g.RowDefinitions.Add(row)
            Next
            AddGridTB(g, "Select Temp Team File", glGlobal.fBrush, 1, 0, "CB", 14, 1, 1, "", "", 0, 0, 0)
            stk = New StackPanel
            stk.Orientation = Orientation.Horizontal
            stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
            CB = GetNewComboBox()
            CB.Background = New SolidColorBrush(glskin.Back_L)
            CB.Margin = New Thickness(2)
            CB.FontSize = GetFontSize(14)
            CB.Foreground = Brushes.Black

            CBI = New ComboBoxItem
            CBI.FontSize = GetFontSize(14)
            CBI.Margin = New Thickness(2, 2, 5, 2)
            CBI.Foreground = Brushes.Black
            CBI.Background = New SolidColorBrush(glskin.Back_L)
            CBI.Content = "Select Team"
            CB.Width = glSeasonW.ActualWidth / 8
            CBI.Visibility = Windows.Visibility.Visible
            ' The placeholder at index 0 has zero height, so it shows as the starting text but
            ' takes no room in the opened list. It has no Tag entry, which is why the handlers
            ' subtract one from the selected index.
            CBI.Height = 0
            CB.Items.Add(CBI)
            For Each file In dirFiles
                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glskin.Back_L)
                ' Display names turn underscores into spaces and cut the last four characters, the
                ' '.T10' extension. 'Year_Name_Nick.T10' shows as 'Year Name Nick', the reverse of
                ' the name SaveTempTeamFile builds.
                Dim n As String = Replace(file.Name, "_", " ")
                n = Left(n, Len(n) - 4)
                CBI.Content = n
                CB.FontSize = GetFontSize(14)
                ' Tag gets each file's full path followed by '#', in item order, so item k (k at
                ' least 1) maps to Tag entry k - 1. Example: two files give 'pathA#pathB#', and
                ' item 2 selects pathB.
                CB.Tag &= file.FullName & "#"
                CB.Items.Add(CBI)
            Next
            CB.SelectedIndex = 0
            stk.Children.Add(CB)
            ' Attached after SelectedIndex was set to 0 above, so filling the list does not raise
            ' TempTeam_Change.
            AddHandler CB.SelectionChanged, AddressOf TempTeam_Change
            g.Children.Add(stk)
            stk.Children.Add(AddButton("Edit", "", 73, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
            Grid.SetRow(stk, 2)
            ' The Edit button is the last child just added. It is captured so TempTeam_Change can
            ' reveal it after a file is picked.
            mTTButton = stk.Children(stk.Children.Count - 1)
            mTTButton.Visibility = Windows.Visibility.Hidden
        End If

        Title = "Amend Team File"
        g = AddGridStructureOption(Title, glSeasonW.stk_SeasonTools2, glSeasonW)

        Dim k As Integer
        For k = 0 To 2
            Dim row As New RowDefinition
            g.RowDefinitions.Add(row)
        Next

        stk = New StackPanel
        Grid.SetRow(stk, 1)
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(stk)

        CB = GetNewComboBox()

        CBI = New ComboBoxItem
        Count = 0

        CB.Background = New SolidColorBrush(glskin.Back_L)
        CB.Margin = New Thickness(2)
        CB.FontSize = GetFontSize(14)
        CB.Foreground = Brushes.Black

        CBI = New ComboBoxItem
        CBI.FontSize = GetFontSize(14)
        CBI.Margin = New Thickness(2, 2, 5, 2)
        CBI.Foreground = Brushes.Black
        CBI.Background = New SolidColorBrush(glskin.Back_L)
        CBI.Content = "Select Year"
        CB.Width = glSeasonW.ActualWidth / 8
        CBI.Visibility = Windows.Visibility.Visible
        CBI.Height = 0
        CB.Items.Add(CBI)
        CB.Tag = ""

        Dim i1 As Integer

        ' Scans the 34 team folders named by TeamDir(1) to TeamDir(34) and lists only those that
        ' hold at least one .T10 file. Each folder must exist, since GetFiles throws otherwise.
        ' Tag stores the folder number, not its name. Example: if only folders 3 and 7 hold files,
        ' Tag is '3#7#', and picking item 2 reads entry 1, giving folder 7.
        For i1 = 1 To 34
            BaseFolder = glUserPath & "teams"
            If glUserOpt.College Then BaseFolder &= "_C"
            BaseFolder &= "\" & TeamDir(i1)
            dirInfo = New IO.DirectoryInfo(BaseFolder)
            dirFiles = dirInfo.GetFiles("*.T10")
            If dirFiles.Length > 0 Then
                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glskin.Back_L)
                CBI.Content = "Team - " & TeamDir(i1)

                CB.FontSize = GetFontSize(14)
                CB.Tag &= Format(i1, "") & "#"
                CB.Items.Add(CBI)
            End If
        Next
        CB.SelectedIndex = 0
        Grid.SetRow(CB, 2)
        stk.Children.Add(CB)
        ' Attached after SelectedIndex = 0, so the starting placeholder selection does not call
        ' ShowTeamTeam.
        AddHandler CB.SelectionChanged, AddressOf AmendTeamFileSeasonChange
        ' The file combo starts hidden and empty. ShowTeamTeam fills it and makes it visible once
        ' a folder is picked in the combo to its left.
        TeamAmendCB = GetNewComboBox()
        With TeamAmendCB
            .Background = New SolidColorBrush(glskin.Back_L)
            .Margin = New Thickness(2)
            .FontSize = GetFontSize(14)
            .Width = glSeasonW.ActualWidth / 8
            .Foreground = Brushes.Black
            .Visibility = Windows.Visibility.Hidden
            Grid.SetRow(TeamAmendCB, 3)
            stk.Children.Add(TeamAmendCB)
            AddHandler TeamAmendCB.SelectionChanged, AddressOf AmendTeamFileTeamChange
        End With

        stk = New StackPanel
        Grid.SetRow(stk, 2)
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(stk)
        ' The Amend button stays hidden until AmendTeamFileTeamChange records a file path in
        ' mAmendTeam.
        stk.Children.Add(AddButton("Amend", "", 75, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
        mAmendButton = stk.Children(stk.Children.Count - 1)
        mAmendButton.Visibility = Windows.Visibility.Hidden


        ' Same two-stage layout as Amend Team File, built with 12-point text.
        ' ViewTeamFileSeasonChange and ShowTeamTeamV fill TeamViewCB, and ViewTeamFileTeamChange
        ' reveals the View button.
        Title = "View Team File"
        g = AddGridStructureOption(Title, glSeasonW.stk_SeasonTools2, glSeasonW)

        Dim k2 As Integer
        For k2 = 0 To 4
            Dim row As New RowDefinition
            g.RowDefinitions.Add(row)
        Next

        stk = New StackPanel
        Grid.SetRow(stk, 1)
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(stk)

        CB = GetNewComboBox()

        CBI = New ComboBoxItem
        Count = 0

        CB.Background = New SolidColorBrush(glskin.Back_L)
        CB.Margin = New Thickness(2)
        CB.FontSize = GetFontSize(12)
        CB.Foreground = Brushes.Black

        CBI = New ComboBoxItem
        CBI.FontSize = GetFontSize(12)
        CBI.Margin = New Thickness(2, 2, 5, 2)
        CBI.Foreground = Brushes.Black
        CBI.Background = New SolidColorBrush(glskin.Back_L)
        CBI.Content = "Select Year"
        CB.Width = glSeasonW.ActualWidth / 8
        CBI.Visibility = Windows.Visibility.Visible
        CBI.Height = 0
        CB.Items.Add(CBI)
        CB.Tag = ""

        Dim i2 As Integer

        ' Same folder scan as the Amend panel, with Tag again holding folder numbers rather than
        ' names.
        For i2 = 1 To 34
            BaseFolder = glUserPath & "teams"
            If glUserOpt.College Then BaseFolder &= "_C"
            BaseFolder &= "\" & TeamDir(i2)
            dirInfo = New IO.DirectoryInfo(BaseFolder)
            dirFiles = dirInfo.GetFiles("*.T10")
            If dirFiles.Length > 0 Then
                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(12)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glskin.Back_L)
                CBI.Content = "Team - " & TeamDir(i2)

                CB.FontSize = GetFontSize(12)
                CB.Tag &= Format(i2, "") & "#"
                CB.Items.Add(CBI)
            End If
        Next
        CB.SelectedIndex = 0
        Grid.SetRow(CB, 2)
        stk.Children.Add(CB)
        AddHandler CB.SelectionChanged, AddressOf ViewTeamFileSeasonChange
        TeamViewCB = GetNewComboBox()
        With TeamViewCB
            .Background = New SolidColorBrush(glskin.Back_L)
            .Margin = New Thickness(2)
            .FontSize = GetFontSize(12)
            .Width = glSeasonW.ActualWidth / 8
            .Foreground = Brushes.Black
            .Visibility = Windows.Visibility.Hidden
            Grid.SetRow(TeamViewCB, 3)
            stk.Children.Add(TeamViewCB)
            AddHandler TeamViewCB.SelectionChanged, AddressOf ViewTeamFileTeamChange
        End With

        stk = New StackPanel
        Grid.SetRow(stk, 2)
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(stk)
        stk.Children.Add(AddButton("View", "", 76, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
        mViewButton = stk.Children(stk.Children.Count - 1)
        mViewButton.Visibility = Windows.Visibility.Hidden
    End Sub


    ''' <summary>
    ''' Builds a panel whose only control is a Create button, placed in column 1 below the draft
    ''' panels.
    ''' </summary>
    Public Sub ShowCreatePool()
        Dim g As Grid
        Dim Title As String = "Create Draft Player Pool"

        g = AddGridStructureOption(Title, glSeasonW.stk_SeasonTools1, glSeasonW)

        For i As Integer = 0 To 1
            Dim row As New RowDefinition
            g.RowDefinitions.Add(row)
        Next

        Dim stk As New StackPanel
        Grid.SetRow(stk, 1)
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(stk)
        stk.Children.Add(AddButton("Create", "0", 78, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
    End Sub

    ''' <summary>
    ''' Builds the edit panel only when the DraftPool folder (DraftPool_C in college mode) holds
    ''' .spp files. Tag stores each file name with its extension, which PlayerPoolEdit_Change trims
    ''' off. As with the other folders, GetFiles throws if the folder is missing.
    ''' </summary>
    Public Sub ShowEditPool()
        Dim BaseFolder = glUserPath & "DraftPool"
        If glUserOpt.College Then BaseFolder &= "_C"
        Dim dirInfo = New IO.DirectoryInfo(BaseFolder)
        Dim dirFiles = dirInfo.GetFiles("*.spp")
        Dim CB As ComboBox = GetNewComboBox()
        Dim CBI As New ComboBoxItem, Count As Integer = 0
        Dim g As New Grid
        If dirFiles.Length > 0 Then
            Dim file As System.IO.FileInfo
            g = AddGridStructureOption("Edit Draft Player Pool", glSeasonW.stk_SeasonTools1, glSeasonW)
            Dim j As Integer
            For j = 0 To 3
                Dim row As New RowDefinition
                g.RowDefinitions.Add(row)
            Next
            AddGridTB(g, "Select Pool to Edit", glGlobal.fBrush, 1, 0, "CB", 14, 1, 1, "", "", 0, 0, 0)
            Dim stk As New StackPanel
            stk.Orientation = Orientation.Horizontal
            stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
            CB = GetNewComboBox()
            CB.Background = New SolidColorBrush(glskin.Back_L)
            CB.Margin = New Thickness(2)
            CB.FontSize = GetFontSize(14)
            CB.Foreground = Brushes.Black

            CBI = New ComboBoxItem
            CBI.FontSize = GetFontSize(14)
            CBI.Margin = New Thickness(2, 2, 5, 2)
            CBI.Foreground = Brushes.Black
            CBI.Background = New SolidColorBrush(glskin.Back_L)
            CBI.Content = "Select Pool"
            CB.Width = glSeasonW.ActualWidth / 8
            CBI.Visibility = Windows.Visibility.Visible
            CBI.Height = 0
            CB.Items.Add(CBI)
            For Each file In dirFiles
                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glskin.Back_L)
                Dim n As String = Replace(file.Name, "_", " ")
                n = Left(n, Len(n) - 4)
                CBI.Content = n
                CB.FontSize = GetFontSize(14)
                CB.Tag &= file.Name & "#"
                CB.Items.Add(CBI)
            Next
            CB.SelectedIndex = 0
            stk.Children.Add(CB)
            AddHandler CB.SelectionChanged, AddressOf PlayerPoolEdit_Change
            g.Children.Add(stk)
            stk.Children.Add(AddButton("Edit", "", 77, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
            Grid.SetRow(stk, 2)
            mPEButton = stk.Children(stk.Children.Count - 1)
            mPEButton.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Same listing as ShowEditPool but wired to PlayerPoolDelete_Change. Its Delete button stays
    ''' hidden until a pool is picked.
    ''' </summary>
    Public Sub ShowDeletePool()
        Dim BaseFolder = glUserPath & "DraftPool"
        If glUserOpt.College Then BaseFolder &= "_C"
        Dim dirInfo = New IO.DirectoryInfo(BaseFolder)
        Dim dirFiles = dirInfo.GetFiles("*.spp")
        Dim CB As ComboBox = GetNewComboBox()
        Dim CBI As New ComboBoxItem, Count As Integer = 0
        Dim g As New Grid
        If dirFiles.Length > 0 Then
            Dim file As System.IO.FileInfo
            g = AddGridStructureOption("Delete Draft Player Pool", glSeasonW.stk_SeasonTools1, glSeasonW)
            Dim j As Integer
            For j = 0 To 3
                Dim row As New RowDefinition
                g.RowDefinitions.Add(row)
            Next
            AddGridTB(g, "Select Pool to Delete", glGlobal.fBrush, 1, 0, "CB", 14, 1, 1, "", "", 0, 0, 0)
            Dim stk As New StackPanel
            stk.Orientation = Orientation.Horizontal
            stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
            CB = GetNewComboBox()
            CB.Background = New SolidColorBrush(glskin.Back_L)
            CB.Margin = New Thickness(2)
            CB.FontSize = GetFontSize(14)
            CB.Foreground = Brushes.Black

            CBI = New ComboBoxItem
            CBI.FontSize = GetFontSize(14)
            CBI.Margin = New Thickness(2, 2, 5, 2)
            CBI.Foreground = Brushes.Black
            CBI.Background = New SolidColorBrush(glskin.Back_L)
            CBI.Content = "Select Pool"
            CB.Width = glSeasonW.ActualWidth / 8
            CBI.Visibility = Windows.Visibility.Visible
            CBI.Height = 0
            CB.Items.Add(CBI)
            For Each file In dirFiles
                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glskin.Back_L)
                Dim n As String = Replace(file.Name, "_", " ")
                n = Left(n, Len(n) - 4)
                CBI.Content = n
                CB.FontSize = GetFontSize(14)
                CB.Tag &= file.Name & "#"
                CB.Items.Add(CBI)
            Next
            CB.SelectedIndex = 0
            stk.Children.Add(CB)
            AddHandler CB.SelectionChanged, AddressOf PlayerPoolDelete_Change
            g.Children.Add(stk)
            stk.Children.Add(AddButton("Delete", "", 120, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, True))
            Grid.SetRow(stk, 2)
            mPDButton = stk.Children(stk.Children.Count - 1)
            mPDButton.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Builds Continue Existing Draft only when some season passes the filter used for its list.
    ''' When none does, the sub returns before anything is added to column 1.
    ''' </summary>
    Public Sub ShowEditDraft()
        Dim g As New Grid
        Dim Ex As Boolean = False
        For i As Integer = 0 To glSeasons.Count - 1
            If glSeasons(i).Pro = Not glUserOpt.College And glSeasons(i).playoff = False And glSeasons(i).Type = 9 Then 'Only Pro seasons
                Ex = True
                Exit For
            End If
        Next
        If Not Ex Then Exit Sub

        Dim CB As ComboBox
        Dim CBI As ComboBoxItem
        g = AddGridStructureOption("Continue Existing Draft", glSeasonW.stk_SeasonTools1, glSeasonW)

        AddGridRow(g)
        AddGridRow(g)
        AddGridRow(g)
        AddGridRow(g)

        AddGridTB(g, "Select Draft Season", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        CB = GetNewComboBox()
        CB.Background = New SolidColorBrush(glskin.Back_L)
        CB.Margin = New Thickness(2)
        CB.FontSize = GetFontSize(16)
        CB.Foreground = Brushes.Black
        CB.MinWidth = glSeasonW.ActualWidth / 10
        Grid.SetRow(CB, 2)
        g.Children.Add(CB)

        ' This list has no placeholder item, so Tag entry i matches combo index i directly. That
        ' is why DraftEdit_Change does not subtract one.
        For i As Integer = 0 To glSeasons.Count - 1
            If glSeasons(i).Pro = Not glUserOpt.College And glSeasons(i).playoff = False And glSeasons(i).Type = 9 Then 'Only Pro seasons
                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glskin.Back_L)
                CBI.Content = glSeasons(i).Name
                CB.Tag &= glSeasons(i).Name & "#"
                CB.Items.Add(CBI)
            End If
        Next

        ' Attached before SelectedIndex = 0, so setting the index raises DraftEdit_Change and
        ' mDraftEdit already holds the first listed season without any user choice.
        AddHandler CB.SelectionChanged, AddressOf DraftEdit_Change

        CB.SelectedIndex = 0

        Dim stk As New StackPanel
        stk.Margin = New Thickness(GetThickness(6))
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(stk)
        stk.Children.Add(AddButton("Continue", "", 90, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
        Grid.SetRow(stk, 3)
    End Sub

    ''' <summary>
    ''' Reopens an existing draft season. It clears all three columns, shows the progress window,
    ''' loads the season chosen in Continue Existing Draft and reads its draft.s10 into glDraft. It
    ''' then marks drafting active and opens either the draft options or the main draft, depending
    ''' on whether setup was completed.
    ''' </summary>
    Public Sub Draft_Edit_Start()
        ' Must come first, because the draft.s10 path below is built from glGlobal.Year.
        glGlobal.Year = mDraftEdit

        glSeasonW.stk_SeasonTools1.Children.Clear()
        glSeasonW.stk_SeasonTools2.Children.Clear()
        glSeasonW.stk_SeasonTools3.Children.Clear()
        DoEvents()

        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            Dim g As New Grid
            .bdr_message.Child = g
            For i As Integer = 0 To 4
                Dim row As New RowDefinition
                g.RowDefinitions.Add(row)
            Next
            AddGridTB(g, "Setting up Draft", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            ' The empty second line becomes glGlobal.V9Msg, the status line that reads 'Loading
            ' Season' below.
            AddGridTB(g, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)

            glGlobal.V9Msg = g.Children(g.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        msg.Show()
        glGlobal.V9Msg.Text = "Loading Season"
        glGlobal.V9Msg.Refresh()
        LoadSaveSeason(True)
        LSBinary(glDraft, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\draft.s10", True)
        glGlobal.Drafting = True
        glGlobal.MainToOpt = False

        ' A draft whose setup was never finished goes back to its options screen. Otherwise
        ' drafting resumes in the main draft view.
        If glDraft.PastSetup = False Then
            ShowDraftOptions()
        Else
            ShowMainDraft()
        End If
        msg.Close()
    End Sub

    ''' <summary>
    ''' Index 0 is the selectable 'No Pool' item, which leaves mDraftPool empty. Any other index
    ''' maps to Tag entry index - 1 with the '.spp' cut off. Example: Tag 'A.spp#B.spp#' with index
    ''' 2 gives 'B.spp', then 'B'. The field is cleared first, so picking 'No Pool' after a pool
    ''' undoes that choice.
    ''' </summary>
    Private Sub DraftPool_Change(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        mDraftPool = ""
        If sender.selectedindex < 1 Then Exit Sub
        Dim Pool As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        mDraftPool = Pool(sender.selectedindex - 1)
        mDraftPool = Left(mDraftPool, Len(mDraftPool) - 4)
    End Sub

    ''' <summary>
    ''' Clears the season first, so picking the placeholder leaves it empty. Tag holds plain season
    ''' names, so nothing is trimmed before the Start button is shown.
    ''' </summary>
    Private Sub SupplementalSeason_Change(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        mSupplementalSeason = ""
        If sender.selectedindex < 1 Then Exit Sub
        Dim Pool As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        mSupplementalSeason = Pool(sender.selectedindex - 1)
        mSDButton.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Index 0 returns early, leaving mDraftSeason and the Start button as they were. A real pick
    ''' stores the season name from Tag entry index - 1 and shows Start.
    ''' </summary>
    Private Sub DraftSeason_Change(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        If sender.selectedindex < 1 Then Exit Sub
        Dim Pool As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        mDraftSeason = Pool(sender.selectedindex - 1)
        mDSButton.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' No placeholder in this list, so only -1 (no selection) is skipped and the index reads the
    ''' Tag entry directly.
    ''' </summary>
    Private Sub DraftEdit_Change(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        If sender.selectedindex < 0 Then Exit Sub
        Dim Pool As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        mDraftEdit = Pool(sender.selectedindex)
    End Sub


    ''' <summary>
    ''' Stores the bare pool name for Delete_Pool. Example: Tag 'A.spp#B.spp#' with index 1 gives
    ''' 'A.spp', stored as 'A'. The Delete button appears only after such a pick.
    ''' </summary>
    Private Sub PlayerPoolDelete_Change(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        If sender.selectedindex < 1 Then Exit Sub
        Dim Pool As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        mPoolDelete = Pool(sender.selectedindex - 1)
        mPoolDelete = Left(mPoolDelete, Len(mPoolDelete) - 4)
        mPDButton.Visibility = Windows.Visibility.Visible
    End Sub
    ''' <summary>
    ''' Same decoding as PlayerPoolDelete_Change, storing the bare name in mPoolEdit and revealing
    ''' the Edit button.
    ''' </summary>
    Private Sub PlayerPoolEdit_Change(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        If sender.selectedindex < 1 Then Exit Sub
        Dim Pool As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        mPoolEdit = Pool(sender.selectedindex - 1)
        mPoolEdit = Left(mPoolEdit, Len(mPoolEdit) - 4)
        mPEButton.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Fills column 1. Start Draft is built only outside college mode. The panels from
    ''' ShowEditDraft onward are added in both modes, in the order they are called.
    ''' </summary>
    Public Sub ShowDraftTools1()
        glSeasonW.stk_SeasonTools1.Children.Clear()

        If Not glUserOpt.College Then
            Dim g As New Grid
            Dim CB As ComboBox
            Dim CBI As ComboBoxItem
            g = AddGridStructureOption("Start Draft", glSeasonW.stk_SeasonTools1, glSeasonW)

            ' Row plan of Start Draft: season label row 2, season combo row 3, pool label row 4,
            ' pool combo row 5, Start button row 6, check box row 7.
            AddGridTB(g, "Select Draft Season", glGlobal.fBrush, 2, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            CB = GetNewComboBox()
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)
            CB.Background = New SolidColorBrush(glskin.Back_L)
            CB.Margin = New Thickness(2)
            CB.FontSize = GetFontSize(16)
            CB.Foreground = Brushes.Black
            CB.MinWidth = glSeasonW.ActualWidth / 10
            Grid.SetRow(CB, 3)
            g.Children.Add(CB)
            CBI = New ComboBoxItem
            CBI.FontSize = GetFontSize(14)
            CBI.Margin = New Thickness(2, 2, 5, 2)
            CBI.Foreground = Brushes.Black
            CBI.Background = New SolidColorBrush(glskin.Back_L)
            CBI.Content = "Select Season"
            CB.Width = glSeasonW.ActualWidth / 8
            CBI.Visibility = Windows.Visibility.Visible
            CBI.Height = 0
            CB.Items.Add(CBI)
            For i As Integer = 0 To glSeasons.Count - 1
                ' Lists non-playoff seasons with Type below 8, while Continue Existing Draft lists
                ' Type 9. Tag collects the names in item order behind the placeholder.
                If glSeasons(i).Pro = Not glUserOpt.College And glSeasons(i).playoff = False And glSeasons(i).Type < 8 Then 'Only Pro seasons
                    CBI = New ComboBoxItem
                    CBI.FontSize = GetFontSize(14)
                    CBI.Margin = New Thickness(2, 2, 5, 2)
                    CBI.Foreground = Brushes.Black
                    CBI.Background = New SolidColorBrush(glskin.Back_L)
                    CBI.Content = glSeasons(i).Name
                    CB.Tag &= glSeasons(i).Name & "#"
                    CB.Items.Add(CBI)
                End If
            Next
            ' Attached before SelectedIndex = 0, so DraftSeason_Change runs once for the
            ' placeholder and returns at once.
            AddHandler CB.SelectionChanged, AddressOf DraftSeason_Change
            CB.SelectedIndex = 0

            Dim BaseFolder = glUserPath & "DraftPool"
            If glUserOpt.College Then BaseFolder &= "_C"
            Dim dirInfo = New IO.DirectoryInfo(BaseFolder)
            Dim dirFiles = dirInfo.GetFiles("*.spp")
            ' A fresh combo is fetched even when no pool files exist. In that case it is never
            ' placed in the grid, mDraftPool keeps the empty value set by ShowDraftTools, and the
            ' draft starts without a pool.
            CB = GetNewComboBox()
            Dim Count As Integer = 0
            If dirFiles.Length > 0 Then
                AddGridTB(g, "Select Draft Pool", glGlobal.fBrush, 4, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                Dim file As System.IO.FileInfo
                Dim j As Integer
                For j = 0 To 3
                    Dim row As New RowDefinition
                    g.RowDefinitions.Add(row)
                Next

                CB = GetNewComboBox()
                CB.Background = New SolidColorBrush(glskin.Back_L)
                CB.Margin = New Thickness(2)
                CB.FontSize = GetFontSize(14)
                CB.Foreground = Brushes.Black

                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glskin.Back_L)
                ' Unlike the other placeholders, 'No Pool' keeps its normal height, so it can be
                ' picked again to go back to drafting without a pool.
                CBI.Content = "No Pool"
                CB.Width = glSeasonW.ActualWidth / 8
                CBI.Visibility = Windows.Visibility.Visible
                CB.Items.Add(CBI)
                For Each file In dirFiles
                    CBI = New ComboBoxItem
                    CBI.FontSize = GetFontSize(14)
                    CBI.Margin = New Thickness(2, 2, 5, 2)
                    CBI.Foreground = Brushes.Black
                    CBI.Background = New SolidColorBrush(glskin.Back_L)
                    Dim n As String = Replace(file.Name, "_", " ")
                    n = Left(n, Len(n) - 4)
                    CBI.Content = n
                    CB.FontSize = GetFontSize(14)
                    CB.Tag &= file.Name & "#"
                    CB.Items.Add(CBI)
                Next
                CB.SelectedIndex = 0
                Grid.SetRow(CB, 5)
                g.Children.Add(CB)
            End If

            Dim stk As New StackPanel
            stk.Margin = New Thickness(GetThickness(6))
            stk.Orientation = Orientation.Horizontal
            stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
            ' Attached after the pool combo's SelectedIndex was set, so no change event fires
            ' while the list is built.
            AddHandler CB.SelectionChanged, AddressOf DraftPool_Change
            g.Children.Add(stk)
            stk.Children.Add(AddButton("Start", "", 81, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
            Grid.SetRow(stk, 6)
            ' Start stays hidden until DraftSeason_Change records a real season, so SetupDraft is
            ' not reached with an empty season name from this panel.
            mDSButton = stk.Children(stk.Children.Count - 1)
            mDSButton.Visibility = Windows.Visibility.Hidden

            stk = New StackPanel
            stk.Margin = New Thickness(GetThickness(6))
            stk.Orientation = Orientation.Horizontal
            stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
            g.Children.Add(stk)
            Dim cbW As New CheckBox
            cbW.Foreground = glGlobal.fBrush
            cbW.VerticalAlignment = Windows.VerticalAlignment.Bottom
            cbW.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
            Dim TBC As New TextBlock
            TBC.TextWrapping = Windows.TextWrapping.Wrap
            TBC.FontSize = GetFontSize(16)
            TBC.TextWrapping = TextWrapping.Wrap
            TBC.VerticalAlignment = VerticalAlignment.Center
            TBC.TextAlignment = TextAlignment.Left
            TBC.Text = "Include Future Year PVs"
            cbW.IsChecked = False
            cbW.Content = TBC
            ' Both Checked and Unchecked go to FYPV_Click, which flips mFYPV. Because the box
            ' starts unchecked and mFYPV was reset to False, the flag stays in step with the box.
            AddHandler cbW.Checked, AddressOf FYPV_Click
            AddHandler cbW.Unchecked, AddressOf FYPV_Click
            stk.Children.Add(cbW)
            Grid.SetRow(stk, 7)
        End If

        ShowEditDraft()

        ShowSingleTeamDraft()

        ShowCreatePool()

        ShowEditPool()
        ShowDeletePool()
    End Sub

    Public Sub FYPV_Click(sender As Object, e As RoutedEventArgs)
        Dim Value As Integer = Val(CType(sender, FrameworkElement).Tag)
        mFYPV = Not mFYPV
    End Sub

    Public Sub FYPVS_Click(sender As Object, e As RoutedEventArgs)
        Dim Value As Integer = Val(CType(sender, FrameworkElement).Tag)
        mFYPVS = Not mFYPVS
    End Sub

    ''' <summary>
    ''' Asks for confirmation first, and a return of 2 leaves the file in place. The '.spp' trimmed
    ''' by PlayerPoolDelete_Change is added back to build the path. ShowDraftTools then rebuilds the
    ''' screen so the pool disappears from the start, edit and delete lists.
    ''' </summary>
    Public Sub Delete_Pool()
        RooMessage("Player Pool Deletion", "You are about to delete", mPoolDelete, 2, True)
        If glGlobal.MessageReturn = 2 Then Exit Sub
        Dim BaseFolder = glUserPath & "DraftPool"
        If glUserOpt.College Then BaseFolder &= "_C"
        KillFile(BaseFolder & "\" & mPoolDelete & ".spp")
        ShowDraftTools()
    End Sub

    ''' <summary>
    ''' Starts a new draft for the season chosen in Start Draft. The columns are cleared before the
    ''' question is asked, which is why the cancel branch has to rebuild the tools screen.
    ''' </summary>
    Public Sub Setup_Draft(sender As Object, e As System.Windows.RoutedEventArgs)
        e.Handled = True
        glSeasonW.stk_SeasonTools1.Children.Clear()
        glSeasonW.stk_SeasonTools2.Children.Clear()
        glSeasonW.stk_SeasonTools3.Children.Clear()
        DoEvents()

        RooMessage("Draft Season", "Starting the draft will mean the existing season will be modified", "If you want to keep the existing season, click Rename and the draft season will have 'Draft' added to the end.", 3, True)
        ' glGlobal.MessageReturn gives a three-way choice. 3 copies the season under a new name
        ' and drafts on the copy, 2 cancels, and any other value drafts on the chosen season
        ' itself.
        Select Case glGlobal.MessageReturn
            Case 3
                Dim sSeason As String = mDraftSeason
                Dim NewSeason As String = mDraftSeason & " Draft"
                Dim Count As Integer
                ' Finds a free folder name. If 'S Draft' exists, a '0' is appended and then
                ' replaced by 1, 2 and so on until no folder has that name: 'S Draft1', then 'S
                ' Draft2'.
                If IO.Directory.Exists(glUserPath & fGetSeasonDir() & "\" & NewSeason) Then
                    Count = 0 : NewSeason &= "0"
                    Do
                        Count += 1
                        NewSeason = Left(NewSeason, Len(NewSeason) - 1) & Format(Count)
                    Loop While IO.Directory.Exists(glUserPath & fGetSeasonDir() & "\" & NewSeason)
                End If

                msg = New w_message
                With msg
                    .bdr_message.Child = Nothing
                    SetMsgFormat(msg)
                    Dim g As New Grid
                    .bdr_message.Child = g
                    SetGrid(g, 2, 1, CSng(glSeasonW.ActualHeight / 25))
                    AddGridTB(g, "Copying " & sSeason, glGlobal.hbrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
                    AddGridTB(g, "In Progress.....", glGlobal.fBrush, 1, 0, "CIW", 16, 1, 1, "", "", 0, 0, 0)
                    glGlobal.V9Msg = g.Children(g.Children.Count - 1)
                End With
                msg.Owner = glSeasonW
                msg.Show()

                Dim OutputDir As String = glUserPath & fGetSeasonDir() & "\" & NewSeason
                Dim InputDir As String = glUserPath & fGetSeasonDir() & "\" & sSeason
                DoEvents()
                ' Copy first, then RenameFiles, then GetSeasons, so the refreshed season list
                ' includes the copy. mDraftSeason is switched to the copy only after that, so
                ' SetupDraft receives the new name.
                CopyDirectory(InputDir, OutputDir)
                RenameFiles(sSeason, NewSeason)
                Call GetSeasons()
                msg.Close()
                mDraftSeason = NewSeason
            Case 2
                ShowDraftTools()
                Exit Sub
        End Select


        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            Dim g As New Grid
            .bdr_message.Child = g
            For i As Integer = 0 To 4
                Dim row As New RowDefinition
                g.RowDefinitions.Add(row)
            Next
            AddGridTB(g, "Setting up Draft", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)

            glGlobal.V9Msg = g.Children(g.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        msg.Show()
        glGlobal.MainToOpt = False
        ' Passes the chosen season, the pool (empty for 'No Pool'), False, and the Start Draft
        ' check-box flag. Supplemental_Draft_Click instead passes an empty pool, True and the
        ' other flag.
        SetupDraft(mDraftSeason, mDraftPool, False, mFYPV)
        msg.Close()
        msg = Nothing
    End Sub

    ''' <summary>
    ''' Fills column 3, but only outside college mode. Roll Season comes first and the Supplemental
    ''' Draft panel is appended after it.
    ''' </summary>
    Public Sub ShowDraftTools3()
        glSeasonW.stk_SeasonTools3.Children.Clear()

        If Not glUserOpt.College Then
            Dim g As New Grid
            g = AddGridStructureOption("Roll Season", glSeasonW.stk_SeasonTools3, glSeasonW)
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)
            AddGridRow(g)

            Dim stk As New StackPanel
            stk.Margin = New Thickness(GetThickness(6))
            stk.Orientation = Orientation.Horizontal
            stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
            g.Children.Add(stk)
            stk.Children.Add(AddButton("Roll Season", "", 94, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
            Grid.SetRow(stk, 7)
            mRSButton = stk.Children(stk.Children.Count - 1)
            mRSButton.Visibility = Windows.Visibility.Hidden

            Dim CB As ComboBox
            Dim CBI As ComboBoxItem
            ' One loop builds all three combos. Label row is 1 + (i - 1) * 2 and combo row is 2 +
            ' (i - 1) * 2, giving rows 1 and 2, 3 and 4, and 5 and 6, with the button in row 7.
            For i As Integer = 1 To 3
                Select Case i
                    Case 1 : AddGridTB(g, "Select Base Season", glGlobal.fBrush, 1 + (i - 1) * 2, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                    Case 2 : AddGridTB(g, "Select New Season", glGlobal.fBrush, 1 + (i - 1) * 2, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                    Case 3 : AddGridTB(g, "Select Player Season", glGlobal.fBrush, 1 + (i - 1) * 2, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                End Select
                CB = GetNewComboBox()
                CB.Background = New SolidColorBrush(glskin.Back_L)
                CB.Margin = New Thickness(2)
                CB.FontSize = GetFontSize(16)
                CB.Foreground = Brushes.Black
                CB.MinWidth = glSeasonW.ActualWidth / 10
                Grid.SetRow(CB, 2 + (i - 1) * 2)
                g.Children.Add(CB)
                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glskin.Back_L)
                CBI.Content = "Select Season"
                CB.Width = glSeasonW.ActualWidth / 8
                CBI.Visibility = Windows.Visibility.Visible
                CBI.Height = 0
                CB.Items.Add(CBI)
                ' Tag starts with the combo's role number (1 base, 2 new, 3 player). That entry
                ' fills the slot a placeholder would otherwise need, so the season sits at the Tag
                ' entry equal to the selected index. Example: Tag '2#S1#S2#' with index 2 gives
                ' 'S2', and Val('2') = 2 sends it to mNewSeason.
                CB.Tag = Format(i, "") & "#"
                For j As Integer = 0 To glSeasons.Count - 1
                    If glSeasons(j).Pro = Not glUserOpt.College And glSeasons(j).playoff = False And glSeasons(j).Type < 8 Then 'Only Pro seasons
                        CBI = New ComboBoxItem
                        CBI.FontSize = GetFontSize(14)
                        CBI.Margin = New Thickness(2, 2, 5, 2)
                        CBI.Foreground = Brushes.Black
                        CBI.Background = New SolidColorBrush(glskin.Back_L)
                        CBI.Content = glSeasons(j).Name
                        CB.Tag &= glSeasons(j).Name & "#"
                        CB.Items.Add(CBI)
                    End If
                Next
                ' Attached before SelectedIndex = 0, so as each combo is built its role field is
                ' cleared and the button hidden.
                AddHandler CB.SelectionChanged, AddressOf RollSeason_Change
                CB.SelectedIndex = 0
            Next
            ShowSupplementalDraft()
        End If
    End Sub

    ''' <summary>
    ''' Offers a Start button only when at least one draft pool file exists. Otherwise the panel
    ''' shows text asking for a pool to be created first.
    ''' </summary>
    Public Sub ShowSingleTeamDraft()
        Dim g As New Grid

        g = AddGridStructureOption("Single Team Draft", glSeasonW.stk_SeasonTools1, glSeasonW)
        AddGridRow(g)
        Dim BaseFolder = glUserPath & "DraftPool"
        If glUserOpt.College Then BaseFolder &= "_C"
        Dim dirInfo = New IO.DirectoryInfo(BaseFolder)
        Dim dirFiles = dirInfo.GetFiles("*.spp")
        Dim CB As ComboBox = GetNewComboBox()
        Dim CBI As New ComboBoxItem, Count As Integer = 0
        If dirFiles.Length > 0 Then
            Dim stk1 As New StackPanel
            stk1.Margin = New Thickness(GetThickness(6))
            stk1.Orientation = Orientation.Horizontal
            stk1.HorizontalAlignment = Windows.HorizontalAlignment.Center
            g.Children.Add(stk1)

            stk1.Children.Add(AddButton("Start", "", 99, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
            Grid.SetRow(stk1, 1)
        Else
            AddGridTB(g, "You need to create a player pool before starting a single team draft", glGlobal.fBrush, 1, 0, "ILW", 16, 1, 1, "", "", 0, 0, 0)
        End If
    End Sub

    Public Sub ST_Begin()
        ' Hands over directly to DisplaySingleTeam, which is not given any of this module's
        ' selections.
        DisplaySingleTeam()
    End Sub

    ''' <summary>
    ''' Row plan: label row 2, season combo row 3, check box row 4, Start button row 5. The season
    ''' list uses the same filter as Start Draft.
    ''' </summary>
    Public Sub ShowSupplementalDraft()
        Dim g As New Grid
        Dim CB As ComboBox
        Dim CBI As ComboBoxItem
        g = AddGridStructureOption("Supplemental Draft", glSeasonW.stk_SeasonTools3, glSeasonW)

        AddGridTB(g, "Select Season", glGlobal.fBrush, 2, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        CB = GetNewComboBox()
        AddGridRow(g)
        AddGridRow(g)
        AddGridRow(g)
        AddGridRow(g)
        AddGridRow(g)
        CB.Background = New SolidColorBrush(glskin.Back_L)
        CB.Margin = New Thickness(2)
        CB.FontSize = GetFontSize(16)
        CB.Foreground = Brushes.Black
        CB.MinWidth = glSeasonW.ActualWidth / 10
        Grid.SetRow(CB, 3)
        g.Children.Add(CB)
        CBI = New ComboBoxItem
        CBI.FontSize = GetFontSize(14)
        CBI.Margin = New Thickness(2, 2, 5, 2)
        CBI.Foreground = Brushes.Black
        CBI.Background = New SolidColorBrush(glskin.Back_L)
        CBI.Content = "Select Season"
        CB.Width = glSeasonW.ActualWidth / 8
        CBI.Visibility = Windows.Visibility.Visible
        CBI.Height = 0
        CB.Items.Add(CBI)
        For i As Integer = 0 To glSeasons.Count - 1
            If glSeasons(i).Pro = Not glUserOpt.College And glSeasons(i).playoff = False And glSeasons(i).Type < 8 Then 'Only Pro seasons
                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glskin.Back_L)
                CBI.Content = glSeasons(i).Name
                CB.Tag &= glSeasons(i).Name & "#"
                CB.Items.Add(CBI)
            End If
        Next
        AddHandler CB.SelectionChanged, AddressOf SupplementalSeason_Change
        CB.SelectedIndex = 0
        Dim stk As New StackPanel
        stk.Margin = New Thickness(GetThickness(6))
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(stk)
        Dim cbW As New CheckBox
        cbW.Foreground = glGlobal.fBrush
        cbW.VerticalAlignment = Windows.VerticalAlignment.Bottom
        cbW.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
        Dim TBC As New TextBlock
        TBC.TextWrapping = Windows.TextWrapping.Wrap
        TBC.FontSize = GetFontSize(16)
        TBC.TextWrapping = TextWrapping.Wrap
        TBC.VerticalAlignment = VerticalAlignment.Center
        TBC.TextAlignment = TextAlignment.Left
        TBC.Text = "Include Future Year PVs"
        cbW.IsChecked = False
        cbW.Content = TBC
        ' Checked and Unchecked both flip mFYPVS, which stays in step with the box because both
        ' start unchecked and False.
        AddHandler cbW.Checked, AddressOf FYPVS_Click
        AddHandler cbW.Unchecked, AddressOf FYPVS_Click
        stk.Children.Add(cbW)
        Grid.SetRow(stk, 4)

        stk = New StackPanel
        stk.Margin = New Thickness(GetThickness(6))
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(stk)
        stk.Children.Add(AddButton("Start", "", 95, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
        Grid.SetRow(stk, 5)
        ' Start stays hidden until SupplementalSeason_Change records a season.
        mSDButton = stk.Children(stk.Children.Count - 1)
        mSDButton.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Clears the columns, shows the progress window and runs SetupDraft on the chosen season with
    ''' no pool and the supplemental check-box flag. Unlike Setup_Draft, it asks nothing and makes
    ''' no copy of the season.
    ''' </summary>
    Public Sub Supplemental_Draft_Click()
        glSeasonW.stk_SeasonTools1.Children.Clear()
        glSeasonW.stk_SeasonTools2.Children.Clear()
        glSeasonW.stk_SeasonTools3.Children.Clear()
        DoEvents()

        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            Dim g As New Grid
            .bdr_message.Child = g
            For i As Integer = 0 To 4
                Dim row As New RowDefinition
                g.RowDefinitions.Add(row)
            Next
            AddGridTB(g, "Setting up Draft", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)

            glGlobal.V9Msg = g.Children(g.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        msg.Show()
        SetupDraft(mSupplementalSeason, "", True, mFYPVS)
        msg.Close()
        msg = Nothing
    End Sub

    ''' <summary>
    ''' Leaves the three columns in place and passes the base, new and player seasons straight to
    ''' RollSeason while the progress window is shown.
    ''' </summary>
    Public Sub Roll_Season_Click()
        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            Dim g As New Grid
            .bdr_message.Child = g
            For i As Integer = 0 To 4
                Dim row As New RowDefinition
                g.RowDefinitions.Add(row)
            Next
            AddGridTB(g, "Setting up Draft", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)

            glGlobal.V9Msg = g.Children(g.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        msg.Show()
        RollSeason(mBaseSeason, mNewSeason, mPlayerSeason)
        msg.Close()
        msg = Nothing
    End Sub

    ''' <summary>
    ''' A season already held by any of the three roles is refused by resetting this combo to 0.
    ''' That reset raises the handler again with index 0, which clears this combo's role and hides
    ''' the button. An accepted pick sets the role's field, and the button shows only when all three
    ''' fields are filled.
    ''' </summary>
    Private Sub RollSeason_Change(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        ' Pool(0) is the role number written first into Tag, so the season entries start at
        ' Pool(1).
        Dim Pool As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        If sender.selectedindex = -1 Then Exit Sub
        Dim Season As String
        If sender.selectedindex = 0 Then
            Select Case Val(Pool(0))
                Case 1 : mBaseSeason = ""
                Case 2 : mNewSeason = ""
                Case 3 : mPlayerSeason = ""
            End Select
            mRSButton.Visibility = Windows.Visibility.Hidden
        Else
            Season = Pool(sender.selectedindex)
            If Season = mBaseSeason Or Season = mNewSeason Or mPlayerSeason = Season Then
                sender.selectedindex = 0
            Else
                Select Case Val(Pool(0))
                    Case 1 : mBaseSeason = Season
                    Case 2 : mNewSeason = Season
                    Case 3 : mPlayerSeason = Season
                End Select
                If mBaseSeason <> "" And mNewSeason <> "" And mPlayerSeason <> "" Then
                    mRSButton.Visibility = Windows.Visibility.Visible
                Else
                    mRSButton.Visibility = Windows.Visibility.Hidden
                End If
            End If
        End If
    End Sub

    Public Sub DraftPool_Edit()
        ' Passes the bare pool name, without '.spp', to DisplayDraftPool. DraftPool_Create below
        ' passes an empty name instead.
        DisplayDraftPool(mPoolEdit)
    End Sub

    Public Sub DraftPool_Create()
        DisplayDraftPool("")
    End Sub

    ''' <summary>
    ''' The Tag of TeamAmendCB holds full paths written by ShowTeamTeam. Item k past the placeholder
    ''' maps to entry k - 1, and the path is what LoadUpTeamFile later opens.
    ''' </summary>
    Public Sub AmendTeamFileTeamChange(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim s As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        If sender.selectedindex < 1 Then Exit Sub
        mAmendTeam = s(sender.selectedindex - 1)
        mAmendButton.Visibility = Windows.Visibility.Visible
    End Sub

    Public Sub ViewTeamFileTeamChange(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim s As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        If sender.selectedindex < 1 Then Exit Sub
        mViewTeam = s(sender.selectedindex - 1)
        mViewButton.Visibility = Windows.Visibility.Visible
    End Sub


    Public Sub TeamFile_Edit()
        ' Loads the chosen temp team file into slot 1 and opens the team screen. SingleTeamDoing
        ' is set to 2 here as in Amend and Create, while View sets 1.
        LoadUpTeamFile(mTempTeam)
        glGlobal.SingleTeamDoing = 2
        glGlobal.Team = 1
        DisplayTeam(4)
        HideShow(3)
    End Sub

    Public Sub LoadTempTeamFile()
        ' Works only when slot 1 has a year, name and nickname, which form the file name
        ' Year_Name_Nickname.T10 in TempTeam or TempTeam_C. The team file object is first filled
        ' from the current collections, skipping their index 0 records, and then overwritten by
        ' the file if it exists. Only the team record is written back to slot 1, and its stadium
        ' is mapped back to an ID.
        If glTeamDB(1).Year <> "" And glTeamDB(1).Name <> "" And glTeamDB(1).Nickname <> "" Then
            Dim f As String = glTeamDB(1).Year & "_" & glTeamDB(1).Name & "_" & glTeamDB(1).Nickname
            If glUserOpt.College Then
                f = glUserPath & "TempTeam_C\" & f & ".T10"
            Else
                f = glUserPath & "TempTeam\" & f & ".T10"
            End If
            Dim Team As New c_TeamFile
            Team.Team = glTeamDB(1)
            For i As Integer = 1 To glPlayersDB.Count - 1
                Team.Players.Add(glPlayersDB(i))
            Next
            For i As Integer = 1 To glDefDB.Count - 1
                Team.Def.Add(glDefDB(i))
            Next
            If System.IO.File.Exists(f) Then
                LSBinary(Team, f, True)
            End If
            Team.Team.Stadium = FindStadiumID(Team.Stadium)
            glTeamDB(1) = Team.Team
        End If
    End Sub

    Public Sub SaveTempTeamFile()
        ' Uses the same naming rule as LoadTempTeamFile. Without a year, name and nickname nothing
        ' is written.
        If glTeamDB(1).Year <> "" And glTeamDB(1).Name <> "" And glTeamDB(1).Nickname <> "" Then
            Dim f As String = glTeamDB(1).Year & "_" & glTeamDB(1).Name & "_" & glTeamDB(1).Nickname
            If glUserOpt.College Then
                f = glUserPath & "TempTeam_C\" & f & ".T10"
            Else
                f = glUserPath & "TempTeam\" & f & ".T10"
            End If
            Dim Team As New c_TeamFile
            Team.Team = glTeamDB(1)
            ' The record comes from StatsO entries 37, 38 and 39. Every player and defender then
            ' gets Games equal to their sum, for example 9 + 6 + 1 = 16.
            glTeamDB(1).win = glTeamDB(1).StatsO(37)
            glTeamDB(1).Loss = glTeamDB(1).StatsO(38)
            glTeamDB(1).Tie = glTeamDB(1).StatsO(39)

            For i As Integer = 1 To glPlayersDB.Count - 1
                glPlayersDB(i).Games = glTeamDB(1).win + glTeamDB(1).Loss + glTeamDB(1).Tie
                Team.Players.Add(glPlayersDB(i))
            Next
            For i As Integer = 1 To glDefDB.Count - 1
                glDefDB(i).Games = glTeamDB(1).win + glTeamDB(1).Loss + glTeamDB(1).Tie
                Team.Def.Add(glDefDB(i))
            Next
            ' The file stores the stadium record itself, looked up by the team's stadium index in
            ' the college or pro table. LoadUpTeamFile and LoadTempTeamFile turn it back into an
            ' index with FindStadiumID.
            If glUserOpt.College Then
                Team.Stadium = glStadiumsCDB(Team.Team.Stadium)
            Else
                Team.Stadium = glStadiumsPDB(Team.Team.Stadium)
            End If
            LSBinary(Team, f, False)
        End If
    End Sub

    Private Sub TempTeam_Change(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        Dim Pool As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        ' Tag holds full paths of the temp team files, and the item index past the placeholder
        ' maps to entry index - 1.
        mTempTeam = Pool(sender.selectedindex - 1)
        mTTButton.Visibility = Windows.Visibility.Visible
    End Sub

    Public Sub TeamFile_Create()
        ' Starts a blank team. Each collection gets its index 0 record, and glTeamDB also gets a
        ' slot 1, so code reading team 1 finds a record. SetSingleTeamSeason then resets the
        ' season data around that team before the team screen opens.
        glTeamDB.Clear()
        glTeamDB.Add(New c_TeamDB)
        glTeamDB.Add(New c_TeamDB)
        glPlayersDB.Clear()
        glPlayersDB.Add(New c_PlayersDB)
        glDefDB.Clear()
        glDefDB.Add(New c_PlayersDefDB)
        glGlobal.SingleTeamDoing = 2
        glGlobal.Team = 1
        SetSingleTeamSeason()
        DisplayTeam(4)
        HideShow(3)
    End Sub

    ''' <summary>
    ''' Prepares season-wide data for a one-team session. After ClearSeason it adds a conference, a
    ''' division and a team with a new play-calling object, sets the colours and stadium of team 1,
    ''' and clears the UID, schedule, week, standings, best and stats tables. It also resizes the
    ''' polls, then rebuilds and shows the UID data before the defenders' cross skills are filled.
    ''' </summary>
    Public Sub SetSingleTeamSeason()
        ClearSeason()
        glConfDB.Add(New c_ConfDB)
        glDivDB.Add(New c_DivDB)
        glTeamDB.Add(New c_TeamDB)
        glTeamDB(glTeamDB.Count - 1).PlayCalling = New c_PlayCalling
        With glTeamDB(1)
            ' Colours are packed from the bytes R, G, B, 0 into an Int32. On a little-endian
            ' machine that gives R + G*256 + B*65536 (0x00BBGGRR), the packing fRGB_R, fRGB_G and
            ' fRGB_B read back. Both colour sets start with the skin colours.
            .FColour(0) = BitConverter.ToInt32(New Byte() {glSkin.Fore.R, glSkin.Fore.G, glSkin.Fore.B, 0}, 0)
            .BColour(0) = BitConverter.ToInt32(New Byte() {glSkin.Back_D.R, glSkin.Back_D.G, glSkin.Back_D.B, 0}, 0)
            .HColour(0) = BitConverter.ToInt32(New Byte() {glSkin.Yellow.R, glSkin.Yellow.G, glSkin.Yellow.B, 0}, 0)
            .FColour(1) = BitConverter.ToInt32(New Byte() {glSkin.Fore.R, glSkin.Fore.G, glSkin.Fore.B, 0}, 0)
            .BColour(1) = BitConverter.ToInt32(New Byte() {glSkin.Back_D.R, glSkin.Back_D.G, glSkin.Back_D.B, 0}, 0)
            .HColour(1) = BitConverter.ToInt32(New Byte() {glSkin.Yellow.R, glSkin.Yellow.G, glSkin.Yellow.B, 0}, 0)
            .Stadium = 1
        End With
        glUIDDB.Clear() : glScheduleNos.Clear() : glWeekDB.Clear()
        ResetStandings() : ResetBest(False) : ResetStats() : glStandingsConfDB.Clear()
        ReDim glCollPoll(1, 20)
        ReDim glPoll(1)
        ResetUIDFull()
        CrossUID()
        DisplayUID()
        ' Starts at 1 so the index 0 record is skipped, and gives each defender the CrossSkill
        ' value for its own index.
        For i As Integer = 1 To glDefDB.Count - 1
            glDefDB(i).CrossSkill = CrossSkill(i)
        Next
    End Sub

    Public Sub TeamFile_View()
        ' Loads the chosen file into slot 1 for viewing. SingleTeamDoing is 1 here, and
        ' TeamFromGame is also set, which the other team file actions do not do.
        LoadUpTeamFile(mViewTeam)
        glGlobal.SingleTeamDoing = 1
        glGlobal.TeamFromGame = True
        glGlobal.Team = 1
        DisplayTeam(4)
        HideShow(3)
    End Sub

    ''' <summary>
    ''' Reads a .T10 team file from the given full path and rebuilds the three collections around
    ''' it. Index 0 of each gets an empty record, the team goes into slot 1, and every player and
    ''' defender is bound to team 1. The UID data and the team's real stats totals are rebuilt only
    ''' after all three collections are complete.
    ''' </summary>
    Public Sub LoadUpTeamFile(sTeam As String)
        Dim Team As New c_TeamFile
        LSBinary(Team, sTeam, True)
        Team.Team.Stadium = FindStadiumID(Team.Stadium)

        glTeamDB.Clear()
        glTeamDB.Add(New c_TeamDB)
        glTeamDB.Add(Team.Team)

        glPlayersDB.Clear()
        glPlayersDB.Add(New c_PlayersDB)

        For i As Integer = 0 To Team.Players.Count - 1
            glPlayersDB.Add(Team.Players(i))
            glPlayersDB(glPlayersDB.Count - 1).Team = 1
            If glUserOpt.College Then
                With glPlayersDB(glPlayersDB.Count - 1)
                    Dim val(4) As Single
                    ' College mode derives entry 11 from ratios over entry 2, using the same
                    ' formula for the S and T stats. Example: entries 2, 3, 5, 7 and 8 of 100, 60,
                    ' 700, 5 and 2 give 60, 7, 5 and 2, and 60 + 5 * 3.3 - 2 * 2 + 8.4 * 7 =
                    ' 131.3.
                    If .RealStatsS(2) > 0 Then
                        val(1) = .RealStatsS(3) / .RealStatsS(2) * 100
                        val(4) = .RealStatsS(5) / .RealStatsS(2)
                        val(2) = .RealStatsS(7) / .RealStatsS(2) * 100
                        val(3) = .RealStatsS(8) * 100 / .RealStatsS(2)
                        .RealStatsS(11) = CSng(System.Math.Round(val(1) + val(2) * 3.3 - 2 * val(3) + 8.4 * val(4), 1))
                        val(1) = .RealStatsT(3) / .RealStatsT(2) * 100
                        val(4) = .RealStatsT(5) / .RealStatsT(2)
                        val(2) = .RealStatsT(7) / .RealStatsT(2) * 100
                        val(3) = .RealStatsT(8) * 100 / .RealStatsT(2)
                        .RealStatsT(11) = CSng(System.Math.Round(val(1) + val(2) * 3.3 - 2 * val(3) + 8.4 * val(4), 1))
                    End If
                End With
            End If
        Next

        glDefDB.Clear()
        glDefDB.Add(New c_PlayersDefDB)
        For i As Integer = 0 To Team.Def.Count - 1
            glDefDB.Add(Team.Def(i))
            glDefDB(glDefDB.Count - 1).Team = 1
        Next
        ' Run last, because both depend on the rebuilt player, defender and team collections.
        ResetUIDFull()
        Call SetTeamRealStatsTotals()
    End Sub

    Public Sub TeamFile_Amend()
        ' Loads the file chosen in Amend Team File into slot 1 and opens the team screen with
        ' SingleTeamDoing 2, as Edit and Create do.
        LoadUpTeamFile(mAmendTeam)
        glGlobal.SingleTeamDoing = 2
        glGlobal.Team = 1
        DisplayTeam(4)
        HideShow(3)
    End Sub

    Public Sub AmendTeamFileSeasonChange(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim s As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        If sender.selectedindex < 1 Then Exit Sub
        ' The Tag entry is a team folder number, which ShowTeamTeam passes back to TeamDir to find
        ' the folder to list.
        ShowTeamTeam(Val(s(sender.selectedindex - 1)))
    End Sub

    Public Sub ViewTeamFileSeasonChange(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim s As String() = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        If sender.selectedindex < 1 Then Exit Sub
        ' Same as AmendTeamFileSeasonChange, but fills TeamViewCB through ShowTeamTeamV.
        ShowTeamTeamV(Val(s(sender.selectedindex - 1)))
    End Sub

    ''' <summary>
    ''' Items and Tag are emptied first because Tag is built by appending. Without that, paths from
    ''' the previous folder would stay in front and shift the index mapping. Setting SelectedIndex
    ''' to 0 at the end leaves ViewTeamFileTeamChange returning early for the placeholder, and the
    ''' folder must exist or GetFiles throws.
    ''' </summary>
    Public Sub ShowTeamTeamV(iW As Integer)
        With TeamViewCB
            .Visibility = Windows.Visibility.Visible
            .Items.Clear() : .Tag = ""
            Dim BaseFolder = glUserPath & "teams"
            If glUserOpt.College Then BaseFolder &= "_C"
            BaseFolder &= "\" & TeamDir(iW)
            Dim dirInfo = New IO.DirectoryInfo(BaseFolder)
            Dim dirFiles = dirInfo.GetFiles("*.T10"), file As System.IO.FileInfo
            Dim CBI As ComboBoxItem
            CBI = New ComboBoxItem
            CBI.FontSize = GetFontSize(14)
            CBI.Margin = New Thickness(2, 2, 5, 2)
            CBI.Foreground = Brushes.Black
            CBI.Background = New SolidColorBrush(glskin.Back_L)
            CBI.Content = "Select Team"
            CBI.Visibility = Windows.Visibility.Visible
            CBI.Height = 0
            .Items.Add(CBI)
            For Each file In dirFiles
                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glskin.Back_L)
                Dim n As String = Replace(file.Name, "_", " ")
                n = Left(n, Len(n) - 4)
                CBI.Content = n
                .FontSize = GetFontSize(14)
                .Tag &= file.FullName & "#"
                .Items.Add(CBI)
            Next
            .SelectedIndex = 0
        End With
    End Sub

    ''' <summary>
    ''' Same as ShowTeamTeamV but fills TeamAmendCB. Its Tag of full paths is what
    ''' AmendTeamFileTeamChange reads to set mAmendTeam.
    ''' </summary>
    Public Sub ShowTeamTeam(iW As Integer)
        With TeamAmendCB
            .Visibility = Windows.Visibility.Visible
            .Items.Clear() : .Tag = ""
            Dim BaseFolder = glUserPath & "teams"
            If glUserOpt.College Then BaseFolder &= "_C"
            BaseFolder &= "\" & TeamDir(iW)
            Dim dirInfo = New IO.DirectoryInfo(BaseFolder)
            Dim dirFiles = dirInfo.GetFiles("*.T10"), file As System.IO.FileInfo
            Dim CBI As ComboBoxItem
            CBI = New ComboBoxItem
            CBI.FontSize = GetFontSize(14)
            CBI.Margin = New Thickness(2, 2, 5, 2)
            CBI.Foreground = Brushes.Black
            CBI.Background = New SolidColorBrush(glskin.Back_L)
            CBI.Content = "Select Team"
            CBI.Visibility = Windows.Visibility.Visible
            CBI.Height = 0
            .Items.Add(CBI)
            For Each file In dirFiles
                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glskin.Back_L)
                Dim n As String = Replace(file.Name, "_", " ")
                n = Left(n, Len(n) - 4)
                CBI.Content = n
                .FontSize = GetFontSize(14)
                .Tag &= file.FullName & "#"
                .Items.Add(CBI)
            Next
            .SelectedIndex = 0
        End With
    End Sub
End Module
