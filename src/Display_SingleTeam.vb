' Builds and runs a dialog that gathers what a single-team draft needs, then creates that one-team
' season and hands it to the draft setup. DisplaySingleTeam lays out five text boxes, colour
' buttons, a colour preview, a stadium list and a draft-pool list. The change handlers store their
' choices in module fields, and each one calls ShowSTButton, which reveals Start Draft only when
' every field is filled. STDRaft_Template can fill the colours and names from a data file.
' ST_Start_Click then closes the dialog, and StartSingleTeamDraft resets the season globals,
' builds the team from the stored fields, creates its folders and calls SetupDraft with the chosen
' pool.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_SingleTeam
    ''' <summary>
    ''' The window currently open: the setup dialog first, then the progress window that
    ''' StartSingleTeamDraft shows.
    ''' </summary>
    Dim msg As New w_message
    ''' <summary>
    ''' Slots 1 to 5 hold Year, Name, Nickname, Display Name and Short Name in that order; slot 0 is
    ''' never filled.
    ''' </summary>
    Dim mTB(5) As TextBox
    ''' <summary>
    ''' Packed colours: 0 for the text, 1 for the background and 2 for the border of the Team Colors
    ''' preview, and later the team's F, B and H colours.
    ''' </summary>
    Dim TC(2) As Long
    ''' <summary>
    ''' Pool file name without its ".spp" extension; ShowSTButton treats an empty value as no pool
    ''' chosen.
    ''' </summary>
    Dim mPool As String
    Dim mBorderColor As Border
    Dim mButton As Border
    ''' <summary>
    ''' Stadium number taken from the sort table, with 0 meaning none. It keeps its value between
    ''' calls to DisplaySingleTeam.
    ''' </summary>
    Dim mStadium As Integer

    Public Sub DisplaySingleTeam()
        ' Each row is one thirty-fifth of the season window's height, so the dialog is 19 such
        ' rows tall; a 700 px window gives 20 px rows and a 380 px dialog.
        Dim iRows As Integer = 19

        msg = New w_message

        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            .Width = glSeasonW.ActualWidth / 3
            .Height = glSeasonW.ActualHeight / 35 * iRows

            Dim myGrid As New Grid
            .bdr_message.Child = myGrid

            For rowNum = 1 To iRows
                Dim mRow As New RowDefinition
                mRow.Height = New GridLength(glSeasonW.ActualHeight / 35)
                myGrid.RowDefinitions.Add(mRow)
            Next

            myGrid.ColumnDefinitions.Add(New ColumnDefinition)
            myGrid.ColumnDefinitions.Add(New ColumnDefinition)

            AddGridTB(myGrid, "Single Team Draft", glGlobal.hbrush, 0, 0, "CB",, 1, 2)

            Dim myStack As New StackPanel

            ' Row 17 holds Start Draft and Cancel. Their tags "0" and "1" are the cases that
            ' ST_Start_Click selects on.
            Grid.SetRow(myStack, 17)
            Grid.SetColumnSpan(myStack, 2)
            myStack.Orientation = Orientation.Horizontal
            myStack.HorizontalAlignment = Windows.HorizontalAlignment.Center
            myGrid.Children.Add(myStack)

            myStack.Children.Add(AddButton("Start Draft", "0", 97, 0, 0, True, , , , , , _
                                           glSeasonW.ActualWidth / 15, , True))
            ' Start Draft is kept so ShowSTButton can toggle it; it stays hidden until every field
            ' is valid.
            mButton = myStack.Children(myStack.Children.Count - 1)
            mButton.Visibility = Visibility.Hidden

            myStack.Children.Add(AddButton("Cancel", "1", 97, 0, 0, True, , , , , , _
                                           glSeasonW.ActualWidth / 15, , True))

            For TbNo = 1 To 5
                Dim sLabels() As String = Split("Year*Name*Nickname*Display Name*Short Name", "*")
                ' Labels and boxes go in rows 2 to 6, so TbNo 1 ("Year") lands in row 2.
                AddGridTB(myGrid, "     " & sLabels(TbNo - 1) & ":", glGlobal.fBrush, 1 + TbNo, 0, "L",, 1)

                mTB(TbNo) = GetTextBox()
                With mTB(TbNo)
                    .HorizontalAlignment = Windows.HorizontalAlignment.Center
                    .Width = glSeasonW.ActualWidth / 8
                    .Text = ""
                    ' The tag is the slot number as text, which STTB_Change reads back to find the
                    ' box that changed.
                    .Tag = Format(TbNo)
                    Grid.SetRow(mTB(TbNo), 1 + TbNo)
                    Grid.SetColumn(mTB(TbNo), 1)
                    myGrid.Children.Add(mTB(TbNo))
                    AddHandler mTB(TbNo).TextChanged, AddressOf STTB_Change
                End With
            Next

            Dim mStack As New StackPanel
            mStack.Orientation = Orientation.Horizontal
            mStack.HorizontalAlignment = Windows.HorizontalAlignment.Center
            Grid.SetRow(mStack, 8)
            Grid.SetColumnSpan(mStack, 2)

            ' Buttons F, B and H carry tags 0 to 2, which ST_Colors_Click uses directly as the TC
            ' index.
            mStack.Children.Add(AddButton(" F ", "0", 96))
            mStack.Children.Add(AddButton(" B ", "1", 96))
            mStack.Children.Add(AddButton(" H ", "2", 96))
            mStack.Children.Add(AddButton(" Template ", "3", 129))

            myGrid.Children.Add(mStack)

            AddGridTB(myGrid, "When you have entered the team name (and nickname in the Pro version), " & _
                      "you can click the template button and if a record is found, the colors, " & _
                      "short name and AKA will be automatically populated.", glGlobal.fBrush, iRows - 10, 0, "CIW", 14, 3, iRows - 9)

            ' Packs the skin colour as bytes R,G,B,0 read little-endian, so the value is R + G*256
            ' + B*65536. Pure red gives 255 and pure blue gives 16711680. ST_Colors_Click packs
            ' picked colours the same way.
            TC(0) = BitConverter.ToInt32(New Byte() {glSkin.Fore.R, glSkin.Fore.G, glSkin.Fore.B, 0}, 0)
            TC(1) = BitConverter.ToInt32(New Byte() {glSkin.Back_D.R, glSkin.Back_D.G, glSkin.Back_D.B, 0}, 0)
            TC(2) = BitConverter.ToInt32(New Byte() {glSkin.Yellow.R, glSkin.Yellow.G, glSkin.Yellow.B, 0}, 0)

            mBorderColor = New Border
            ' The preview border shows TC(2) as its border, TC(0) as its text and TC(1) as its
            ' fill, the same mapping used each time it is repainted.
            mBorderColor.BorderBrush = New SolidColorBrush(GetSTColor(2))
            mBorderColor.BorderThickness = New Thickness(GetThickness(3))

            AddBorderTB(mBorderColor, " Team Colors ", New SolidColorBrush(GetSTColor(0)))
            mBorderColor.Background = New SolidColorBrush(GetSTColor(1))
            Grid.SetRow(mBorderColor, iRows - 7)
            mBorderColor.HorizontalAlignment = Windows.HorizontalAlignment.Center
            Grid.SetColumnSpan(mBorderColor, 2)

            myGrid.Children.Add(mBorderColor)

            AddGridTB(myGrid, "Select Stadium", glGlobal.fBrush, iRows - 6, 0, "CB",, 1, 2)

            Dim cbx As ComboBox = GetNewComboBox()
            cbx.Background = New SolidColorBrush(glSkin.Back_L)
            cbx.Margin = New Thickness(2)
            cbx.FontSize = GetFontSize()
            cbx.Foreground = Brushes.Black

            myGrid.Children.Add(cbx)
            Grid.SetRow(cbx, iRows - 5)
            Grid.SetColumnSpan(cbx, 2)

            Dim cbxItem As New ComboBoxItem
            cbx.Width = glSeasonW.ActualWidth / 3.2
            Dim iEnd As Integer
            iEnd = glStadiumsPDB.Count - 1
            If glUserOpt.College Then iEnd = glStadiumsCDB.Count - 1
            ' The loop starts at 1 because the sort tables are read from index 1, so combo item k
            ' maps to sort entry k+1, the same offset that STStadium applies.
            For cbxNo = 1 To iEnd
                cbxItem = New ComboBoxItem
                cbxItem.FontSize = GetFontSize()
                cbxItem.Margin = New Thickness(2, 2, 5, 2)
                cbxItem.Foreground = Brushes.Black
                cbxItem.Background = New SolidColorBrush(glSkin.Back_L)

                Dim iStadium As Integer = 0
                If glUserOpt.College Then
                    iStadium = glStadiumSortC(cbxNo)
                Else
                    iStadium = glStadiumSortP(cbxNo)
                End If
                cbxItem.Content = GetStadiumName(iStadium)
                cbxItem.Tag = iStadium
                cbx.Items.Add(cbxItem)
                ' SelectedIndex is set below before the handler is attached, so STStadium never
                ' runs for the default item; this line instead seeds mStadium with the first
                ' listed stadium.
                If mStadium = 0 Then mStadium = iStadium
            Next

            cbx.SelectedIndex = 0
            AddHandler cbx.SelectionChanged, AddressOf STStadium

            ' Pools come from DraftPool, or DraftPool_C in college mode, and only *.spp files are
            ' listed.
            Dim pdir As String = glUserPath & "DraftPool"
            If glUserOpt.College Then pdir &= "_C"
            Dim di1 As New IO.DirectoryInfo(pdir)
            Dim aryFi As IO.FileInfo() = di1.GetFiles("*.spp")
            Dim fi1 As IO.FileInfo

            AddGridTB(myGrid, "Select Player Pool", glGlobal.fBrush, iRows - 4, 0, "CB",, 1, 2)
            cbx = GetNewComboBox()
            cbx.Background = New SolidColorBrush(glSkin.Back_L)
            cbx.Width = glSeasonW.ActualWidth / 4
            cbx.Margin = New Thickness(2)
            cbx.FontSize = GetFontSize()
            cbx.Foreground = Brushes.Black
            Grid.SetRow(cbx, iRows - 3)
            Grid.SetColumnSpan(cbx, 2)

            For Each fi1 In aryFi
                cbxItem = New ComboBoxItem
                cbxItem.FontSize = GetFontSize()
                cbxItem.Margin = New Thickness(2, 2, 5, 2)
                cbxItem.Foreground = Brushes.Black
                cbxItem.Background = New SolidColorBrush(glSkin.Back_L)
                Dim sName As String = Replace(fi1.Name, "_", " ")
                ' Shows the name with underscores as spaces and the 4-character ".spp" removed;
                ' "Big_Pool.spp" appears as "Big Pool".
                sName = Microsoft.VisualBasic.Left(sName, Len(sName) - 4)
                cbxItem.Content = sName
                cbx.FontSize = GetFontSize()
                ' The real file names are kept in the combo's Tag, each followed by "#", in the
                ' same order as the items, so STPlayerPool_Change can find a file by its index.
                cbx.Tag &= fi1.Name & "#"
                cbx.Items.Add(cbxItem)
            Next
            myGrid.Children.Add(cbx)

            ' The handler is attached before SelectedIndex is set, so the first pool is stored in
            ' mPool at once.
            AddHandler cbx.SelectionChanged, AddressOf STPlayerPool_Change
            cbx.SelectedIndex = 0
        End With

        ' The screen is dimmed while the modal dialog is open; both branches of ST_Start_Click
        ' restore it.
        DimScreen()
        msg.Owner = glSeasonW
        msg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Looks up the entered team in ColorsNewPro.dat or ColorsNewCollege.dat, a comma-separated
    ''' file whose column 0 is the team name, and copies colours and names from the first matching
    ''' line. FileMode.Open throws if the file does not exist.
    ''' </summary>
    Public Sub STDRaft_Template()
        Dim sFile As String = "ColorsNewPro.dat"
        If glUserOpt.College Then sFile = "ColorsNewCollege.dat"

        Dim fs As New IO.FileStream(glPath & "data\Updates\" & sFile, IO.FileMode.Open, IO.FileAccess.Read)
        Dim iFound As Boolean = False

        Dim sr As New IO.StreamReader(fs)

        ' The loop stops after the first match, so later duplicate names are ignored.
        Do Until sr.EndOfStream Or iFound
            Dim TxtLine = Split(sr.ReadLine, ",")
            If glUserOpt.College Then
                ' College lines are matched on Name alone, ignoring case.
                If LCase(TxtLine(0)) = LCase(mTB(2).Text) Then iFound = True
            Else
                ' Pro lines are matched on "Name Nickname", so "Chicago" and "Bears" match a line
                ' starting "chicago bears".
                If LCase(TxtLine(0)) = LCase(mTB(2).Text & " " & mTB(3).Text) Then iFound = True
            End If

            If iFound Then
                TC(0) = Val(TxtLine(1))
                TC(1) = Val(TxtLine(2))
                TC(2) = Val(TxtLine(2))
                TC(0) = Val(TxtLine(1))
                ' Setting Text raises TextChanged, so STTB_Change runs and the Start Draft button
                ' is re-checked.
                mTB(5).Text = TxtLine(3)
                If Not glUserOpt.College Then
                    mTB(4).Text = TxtLine(4)
                Else
                    ' College lines supply no display name column, so Name is reused.
                    mTB(4).Text = mTB(2).Text
                End If
                mBorderColor.BorderBrush = New SolidColorBrush(GetSTColor(2))

                CType(mBorderColor.Child, TextBlock).Foreground = New SolidColorBrush(GetSTColor(0))
                mBorderColor.Background = New SolidColorBrush(GetSTColor(1))
            End If
        Loop

        sr.Close()
        fs.Close()
    End Sub

    Private Sub STPlayerPool_Change(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        e.Handled = True
        If sender.selectedindex < 0 Then Exit Sub

        ' The Tag ends with "#", so the split leaves an empty last element; each real item still
        ' lines up with its selected index.
        Dim TestText() As String = Split(CType(sender, FrameworkElement).Tag, "#")

        mPool = TestText(sender.selectedindex)
        ' Drops ".spp" but keeps any underscores, so "Big_Pool.spp" gives "Big_Pool".
        mPool = Microsoft.VisualBasic.Left(mPool, Len(mPool) - 4)
        ShowSTButton()
    End Sub

    Public Sub STStadium(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        ' Adds 1 to undo the offset used when the list was filled, then maps the position to the
        ' stadium number through the college or pro sort table.
        mStadium = sender.selectedindex + 1
        If glUserOpt.College Then
            mStadium = glStadiumSortC(mStadium)
        Else
            mStadium = glStadiumSortP(mStadium)
        End If
        ShowSTButton()
    End Sub

    Public Sub ShowSTButton()

        ' A stadium, all five text boxes and a pool name are each required; any missing one hides
        ' Start Draft.
        Dim bShow As Boolean = mStadium > 0
        For sbNo = 1 To 5
            If mTB(sbNo).Text = "" Then bShow = False
        Next

        If mPool = "" Then bShow = False

        If bShow Then
            mButton.Visibility = Visibility.Visible
        Else
            mButton.Visibility = Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Unpacks TC(iWhich) into its red, green and blue parts, using the layout described where TC
    ''' is first filled.
    ''' </summary>
    Public Function GetSTColor(ByVal iWhich As Integer) As System.Windows.Media.Color
        Dim iColor As Long
        iColor = TC(iWhich)
        GetSTColor = System.Windows.Media.Color.FromRgb(fRGB_R(iColor), fRGB_G(iColor), fRGB_B(iColor))
    End Function

    Public Sub STTB_Change(ByVal sender As Object, e As TextChangedEventArgs)
        e.Handled = True
        ' The Tag gives the text box's slot, 1 to 5.
        Dim iTB As Integer = Val(CType(sender, FrameworkElement).Tag)
        mTB(iTB).Text = sender.text
        ShowSTButton()
    End Sub

    Public Sub ST_Colors_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        ' The button's Tag selects the colour slot: 0 is F, 1 is B and 2 is H.
        Dim iBox As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim ColorDialog As New ColorPickerControls.Dialogs.ColorPickerStandardDialog
        ColorDialog.InitialColor = GetSTColor(iBox)
        ColorDialog.WindowStartupLocation = WindowStartupLocation.CenterScreen
        If ColorDialog.ShowDialog Then
            ' R=10, G=20, B=30 packs to 30*65536 + 20*256 + 10 = 1971210. The preview is then
            ' repainted in full, because each of its three brushes reads a different slot.
            TC(iBox) = CType((ColorDialog.SelectedColor.B * 256 * 256) + (ColorDialog.SelectedColor.G * 256) + ColorDialog.SelectedColor.R, Long)
            mBorderColor.BorderBrush = New SolidColorBrush(GetSTColor(2))
            CType(mBorderColor.Child, TextBlock).Foreground = New SolidColorBrush(GetSTColor(0))
            mBorderColor.Background = New SolidColorBrush(GetSTColor(1))
        End If
    End Sub

    Public Sub ST_Start_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True
        Dim iButton As Integer = Val(CType(sender, FrameworkElement).Tag)
        ' Tag 0 is Start Draft, which also clears MainToOpt before building the season; tag 1 is
        ' Cancel, which only closes the dialog.
        Select Case iButton
            Case 0
                BrightScreen()
                msg.Close()
                glGlobal.MainToOpt = False
                StartSingleTeamDraft()
            Case 1
                BrightScreen()
                msg.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Replaces the current season with one made of a single team, then prepares its folders and
    ''' state and runs the draft.
    ''' </summary>
    Public Sub StartSingleTeamDraft()
        ClearSeason()

        glSeasonCreation.NoTeams = 1

        glConfDB.Add(New c_ConfDB)
        glConfDB(glConfDB.Count - 1).Name = "Single Team Season"
        glConfDB(glConfDB.Count - 1).sName = "ST"

        glDivDB.Add(New c_DivDB)
        glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1)
        glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1)
        glDivDB(glDivDB.Count - 1).Conf = 1

        glTeamDB.Add(New c_TeamDB)
        glTeamDB(glTeamDB.Count - 1).PlayCalling = New c_PlayCalling
        ' The team is written at index 1, so the entry added just above must land there;
        ' ClearSeason has to leave exactly one entry at index 0, just as the division's Conf = 1
        ' relies on the new conference being at index 1.
        With glTeamDB(1)
            ' Val returns 0 for text with no leading number and reads "1985x" as 1985.
            .Year = Val(mTB(1).Text)
            .Name = mTB(2).Text
            .Nickname = mTB(3).Text
            .AKA = mTB(4).Text
            .sName = mTB(5).Text
            .Stadium = mStadium
            ' Both slots of each colour pair get the same packed value.
            .FColour(0) = TC(0) : .FColour(1) = TC(0)
            .BColour(0) = TC(1) : .BColour(1) = TC(1)
            .HColour(0) = TC(2) : .HColour(1) = TC(2)
        End With

        glSeasonW.stk_SeasonTools1.Children.Clear()
        glSeasonW.stk_SeasonTools2.Children.Clear()
        glSeasonW.stk_SeasonTools3.Children.Clear()

        msg.Close()

        msg = New w_message

        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)

            Dim myGrid As New Grid
            .bdr_message.Child = myGrid

            For rowNum = 0 To 4
                Dim mRow As New RowDefinition
                myGrid.RowDefinitions.Add(mRow)
            Next

            AddGridTB(myGrid, "Setting up Draft", glGlobal.fBrush, 1)
            AddGridTB(myGrid, "", glGlobal.fBrush, 2, , "CI")
            ' The empty italic text block is kept in glGlobal.V9Msg, where code elsewhere can
            ' reach it while the draft is set up.
            glGlobal.V9Msg = myGrid.Children(myGrid.Children.Count - 1)
        End With

        msg.Owner = glSeasonW
        ' Show, not ShowDialog, so the setup below carries on while the progress window is open.
        msg.Show()

        ' The season folder name is built as Year_Name_Nickname, so 1985, "Chicago" and "Bears"
        ' give "1985_Chicago_Bears".
        Dim dirname As String = glTeamDB(1).Year & "_" & glTeamDB(1).Name & "_" & _
                glTeamDB(1).Nickname

        ' Any earlier season folder with this name is deleted first, so creating it again starts
        ' from empty.
        If IO.Directory.Exists(glUserPath & fGetSeasonDir() & "\" & dirname) Then _
                DeleteDirectory(glUserPath & fGetSeasonDir() & "\" & dirname)

        glGlobal.Year = dirname

        CreateDir(glUserPath & fSeasonDir() & "\" & glGlobal.Year)
        CreateDir(glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\stats")

        glUIDDB.Clear()
        glScheduleNos.Clear()
        glWeekDB.Clear()

        ResetStandings()
        ResetBest()
        ResetStats()

        glStandingsConfDB.Clear()

        ' Resizes the college poll to bounds 1 by 20 and the poll to bound 1, dropping any earlier
        ' contents.
        ReDim glCollPoll(1, 20)
        ReDim glPoll(1)

        LoadSaveSeason()

        ' The draft is set up only after the folders, cleared lists and saved season are in place,
        ' and it uses the pool name stored by STPlayerPool_Change.
        SetupDraft(dirname, mPool)

        ' Closes the progress window and clears msg; DisplaySingleTeam creates a new window the
        ' next time it runs.
        msg.Close()
        msg = Nothing

    End Sub
End Module
