' Builds and drives the draft-pool editor: a four-column grid in the season window where the user
' picks seasons, franchises, decade filters and per-position Min/Max values, then names and saves
' the pool. DisplayDraftPool starts a new pool or loads a saved one into the module-level mPool
' and fills the franchise list. It then calls the panel builders in order. Each event handler
' writes straight back into mPool. The bLock flag mutes the list-box selection handlers while
' lists are rebuilt. The lblPlayer labels let the button handler refresh the per-position counts
' after a check.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Draft_DisplayPool

    ''' <summary>
    ''' Set to True while a list box is being filled, so that selecting items in code does not
    ''' rewrite the pool's Seasons or Franchises.
    ''' </summary>
    Private bLock As Boolean
    ''' <summary>
    ''' Franchise names shown in the franchise list. Index 0 is always a blank placeholder, so
    ''' readers start at 1.
    ''' </summary>
    Private mFranchiseF As New Collections.ObjectModel.Collection(Of String)
    ''' <summary>
    ''' Count labels for positions 1–10 plus the total at 11. They are captured in AddPoolPlayers
    ''' and are only valid after that has run.
    ''' </summary>
    Private lblPlayer(11) As TextBlock
    ''' <summary>
    ''' The pool being edited. Its Seasons and Franchises collections keep a blank entry at index 0,
    ''' so every loop over them starts at 1.
    ''' </summary>
    Private mPool As New c_DraftPool

    ''' <summary>
    ''' Entry point for the screen. An empty PoolName starts a fresh pool; any other name loads that
    ''' pool's .spp file before the panels are built from mPool.
    ''' </summary>
    Public Sub DisplayDraftPool(ByVal PoolName As String)
        bLock = False
        HideShow(13)

        Dim pPt As New Windows.Point
        pPt.X = 0
        pPt.Y = 0

        Dim mPt As New Windows.Point
        mPt.X = 1
        mPt.Y = 0

        ' A new pool gets the index-0 placeholder season and default Min/Max values per position.
        ' The Max defaults to 250 in every row.
        If PoolName = "" Then
            mPool = New c_DraftPool
            mPool.Seasons.Clear()
            mPool.Seasons.Add("")
            ' Values in position order QB, RB, WR, TE, K, P, KR, PR, OL, Def, matching the rows
            ' built in AddPoolPlayers. For example, QB gets Min 140 and Max 250.
            Dim PV() As String = Split("140*90*90*80*40*55*70*70*100*100", "*")
            Dim Nos() As String = Split("250*250*250*250*250*250*250*250*250*250", "*")

            For i As Integer = 1 To 10
                mPool.PV(i, 1) = Val(PV(i - 1))
                mPool.PV(i, 2) = Val(Nos(i - 1))
            Next
        Else
            ' College mode uses a separate DraftPool_C folder, mirroring the save path in
            ' DraftPool_Stuff.
            Dim sPoolPath As String = glUserPath & "DraftPool"
            If glUserOpt.College Then sPoolPath = sPoolPath & "_C"

            ' Same helper and path as the save in DraftPool_Stuff, called with True here and False
            ' there.
            LSBinary(mPool, sPoolPath & "\" & PoolName & ".spp", True)
        End If



        glSeasonW.lblDraftPoolName.Content = "Draft Player Pool Screen"
        SetHeader(glSeasonW.bdrDraftPool, True, glSeasonW.imgDraftPoolLogo)
        glSeasonW.imgDraftPoolLogo.Tag = "150400"
        glSeasonW.imgDraftPoolLogo.Cursor = Cursors.Hand

        mFranchiseF.Clear()
        mFranchiseF.Add("")
        ' The name passed in replaces any name stored in the loaded file. A new pool shows a
        ' prompt text until the user types a name.
        mPool.Name = PoolName
        With mPool
            If .Name = "" Then .Name = "Enter Pool name"
        End With

        If Not glUserOpt.College Then
            Dim sPoolFile As String = glPath & "data\Draft\ProFranchises.dat"
            ' A user-supplied Pool.txt overrides the shipped franchise file; each line becomes one
            ' franchise entry after the blank placeholder.
            If IO.File.Exists(glUserPath & "data\Pool.txt") Then sPoolFile = glUserPath & "data\Pool.txt"
            Dim fs As New IO.FileStream(sPoolFile, IO.FileMode.Open, IO.FileAccess.Read)
            Dim sr As New IO.StreamReader(fs)
            Do While Not sr.EndOfStream
                mFranchiseF.Add(sr.ReadLine)
            Loop
            sr.Close()
            fs.Close()
        Else
            SetCollegeFranchise()
        End If

        With glSeasonW.g_DraftPool
            .Background = GetSkinBrushTB()
            .VerticalAlignment = VerticalAlignment.Top
            .Background.Opacity = 0.75
            .Children.Clear()
            .Margin = New Thickness(4)

            .ColumnDefinitions.Clear()
            .RowDefinitions.Clear()
            .ColumnDefinitions.Add(New ColumnDefinition)
            .ColumnDefinitions.Add(New ColumnDefinition)
            .ColumnDefinitions.Add(New ColumnDefinition)
            .ColumnDefinitions.Add(New ColumnDefinition)

            ' Column 0 is rebuilt again later by SetDecade, so its builder removes the old
            ' column-0 panel itself. The other panels are only built here.
            AddPoolList1()
            AddPoolList2()
            AddPoolStuff()
            AddPoolSelection()
        End With

    End Sub

    ''' <summary>
    ''' Builds the position grid: row 0 holds headers, rows 1–10 hold positions with Min and Max
    ''' text boxes in columns 1 and 2 and the count in column 3, and row 11 holds the total count.
    ''' </summary>
    Public Sub AddPoolPlayers(ByVal stk As Object)
        AddStkTB(stk, "Filter Players", 0, "CH", "")

        Dim grd As New Grid
        stk.children.add(grd)
        SetGrid(grd, 12, 4, 0, "11111")
        grd.Width = glSeasonW.ActualWidth / 30 * 4
        grd.HorizontalAlignment = HorizontalAlignment.Left
        AddGridTB(grd, "Min", glGlobal.hbrush, 0, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(grd, "Max", glGlobal.hbrush, 0, 2, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(grd, "#P", glGlobal.hbrush, 0, 3, "RB", 16, 1, 1, "", "", 0, 0, 0)
        Dim px() As String = Split("QB*RB*WR*TE*K*P*KR*PR*OL*Def", "*")
        Dim n As Integer = 0

        For i As Integer = 1 To 10
            n = n + mPool.Nos(i)
            AddGridTB(grd, px(i - 1), glGlobal.hbrush, i, 0, "LB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(grd, Format(mPool.Nos(i), ""), glGlobal.fBrush, i, 3, "RB", 16, 1, 1, "", "", 0, 0, 0)
            ' The count label was just added, so it is the last child; this reference is what
            ' DraftPool_Stuff updates.
            lblPlayer(i) = grd.Children(grd.Children.Count - 1)

            For j As Integer = 1 To 2
                Dim txtb As New TextBox
                txtb.Background = New SolidColorBrush(glSkin.Back_VD)
                txtb.Foreground = New SolidColorBrush(glSkin.Fore)
                txtb.VerticalAlignment = VerticalAlignment.Bottom
                txtb.HorizontalAlignment = HorizontalAlignment.Center
                txtb.FontSize = GetFontSize(14, False)
                txtb.HorizontalContentAlignment = Windows.HorizontalAlignment.Right
                txtb.Margin = New Windows.Thickness(GetThickness(5))
                txtb.Width = glSeasonW.ActualWidth / 40
                txtb.Text = mPool.PV(i, j)
                ' Tag encodes position and column, e.g. "3:2" is WR Max; PoolPV_Changed splits it
                ' to index PV.
                txtb.Tag = Format(i, "") & ":" & Format(j, "")
                AddHandler txtb.TextChanged, AddressOf PoolPV_Changed
                txtb.MinWidth = glSeasonW.ActualWidth / 40
                txtb.FontWeight = FontWeights.Bold
                txtb.SelectAll()
                Grid.SetRow(txtb, i)
                Grid.SetColumn(txtb, j)
                grd.Children.Add(txtb)

            Next


        Next
        ' Total is the sum of the ten Nos values at build time, e.g. ten positions of 25 give 250.
        AddGridTB(grd, Format(n, ""), glGlobal.fBrush, 11, 3, "RB", 16, 1, 1, "", "", 0, 0, 0)
        lblPlayer(11) = grd.Children(grd.Children.Count - 1)

    End Sub

    ''' <summary>
    ''' Stores the typed value into PV at the tag's position and column. Val turns non-numeric text
    ''' into 0 and keeps a leading number, so "12x" stores 12.
    ''' </summary>
    Public Sub PoolPV_Changed(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        e.Handled = True
        Dim sx() As String = Split(sender.tag, ":")
        mPool.PV(Val(sx(0)), Val(sx(1))) = Val(sender.text)
    End Sub

    ''' <summary>
    ''' Builds the decade checkboxes in column 2, then appends the position grid to the same panel.
    ''' </summary>
    Public Sub AddPoolSelection()
        Dim stk As New StackPanel
        Grid.SetColumn(stk, 2)
        AddStkTB(stk, "Filter Years", 0, "CH", "")

        For i As Integer = 2 To 11
            Dim chk As New CheckBox
            chk.Foreground = glGlobal.fBrush
            chk.VerticalAlignment = VerticalAlignment.Bottom
            chk.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
            stk.Children.Add(chk)

            Dim stx As New TextBlock
            stx.TextWrapping = TextWrapping.Wrap
            stx.FontSize = GetFontSize(16, False)
            stx.TextWrapping = TextWrapping.Wrap
            stx.VerticalAlignment = VerticalAlignment.Center
            stx.TextAlignment = TextAlignment.Left
            ' Entry 0 ("All Years") is never shown because i starts at 2. Checkbox i shows label
            ' i-1, so i=2 is the earliest decade and i=11 is 2010s.
            Dim s() As String = Split("All Years*1930s*1940s*1950s*1960s NFL*1960s AFL*1970s*1980s*1990s*2000s*2010s", "*")

            If glUserOpt.College Then
                s = Split("All Years*1920s*1930s*1940s*1950s*1960s*1970s*1980s*1990s*2000s*2010s", "*")
            End If

            stx.Text = s(i - 1)
            ' IsChecked is set before the handlers are attached, so building the panel does not
            ' trigger SetDecade.
            chk.IsChecked = mPool.Decade(i)
            chk.Content = stx
            chk.Tag = Format(i, "")

            AddHandler chk.Checked, AddressOf PoolDecade_Click
            AddHandler chk.Unchecked, AddressOf PoolDecade_Click

        Next

        glSeasonW.g_DraftPool.Children.Add(stk)
        AddPoolPlayers(stk)


    End Sub

    ''' <summary>
    ''' Flips the stored flag instead of reading IsChecked, relying on each Checked or Unchecked
    ''' event matching one state change.
    ''' </summary>
    Public Sub PoolDecade_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim n As Integer = Val(sender.tag)
        mPool.Decade(n) = Not mPool.Decade(n)
        SetDecade(n)
    End Sub

    ''' <summary>
    ''' Adds or removes every season of the toggled decade in mPool.Seasons, then rebuilds the
    ''' season list so its selection matches.
    ''' </summary>
    Public Sub SetDecade(ByVal Decade As Integer)
        If glUserOpt.College Then
            ' College: Decade 2 gives 1920–1929 and Decade 11 gives 2010–2019. Years are added
            ' without checking they exist as seasons.
            Dim Start As Integer = 1900 + (Decade * 10)
            For i As Integer = Start To Start + 9
                If mPool.Decade(Decade) Then
                    AddSeason(Format(i, ""))
                Else
                    RemoveSeason(Format(i, ""))
                End If
            Next
        Else
            Select Case Decade
                Case 2 To 4, 7 To 11
                    ' Pro: Decade 2 gives 1930, Decade 4 gives 1950, and Decade 7 gives
                    ' 1980−10=1970, skipping the two 1960s entries. Only years that exist in
                    ' glSeasons are added.
                    Dim Start As Integer = 1910 + (Decade * 10)
                    If Decade > 6 Then Start = Start - 10
                    For i As Integer = Start To Start + 9
                        If mPool.Decade(Decade) Then
                            If fISSeason(Format(i, "")) Then AddSeason(Format(i, ""))
                        Else
                            RemoveSeason(Format(i, ""))
                        End If
                    Next

                Case 5 To 6
                    ' The 1960s are split by league suffix: Decade 5 adds names such as "1965N"
                    ' and Decade 6 names such as "1965A".
                    Dim sx As String = "N"
                    If Decade = 6 Then sx = "A"
                    For i As Integer = 1960 To 1969
                        If mPool.Decade(Decade) Then
                            If fISSeason(Format(i, "") & sx) Then AddSeason(Format(i, "") & sx)
                        Else
                            RemoveSeason(Format(i, "") & sx)
                        End If
                    Next
            End Select
        End If

        AddPoolList1()
    End Sub

    ''' <summary>
    ''' True when glSeasons holds a season with exactly this name whose Pro flag differs from the
    ''' college option, i.e. a season of the current mode.
    ''' </summary>
    Public Function fISSeason(ByVal sSeason As String) As Boolean
        For i As Integer = 0 To glSeasons.Count - 1

            If glSeasons(i).Pro <> glUserOpt.College Then
                If glSeasons(i).Name = sSeason Then
                    Return True
                End If
            End If

        Next
        Return False
    End Function

    ''' <summary>
    ''' Removes the first matching season, skipping the index-0 placeholder; a missing name is
    ''' ignored.
    ''' </summary>
    Public Sub RemoveSeason(ByVal sSeason As String)
        Dim bFound As Boolean = False
        For i As Integer = 1 To mPool.Seasons.Count - 1
            If mPool.Seasons(i) = sSeason Then
                mPool.Seasons.RemoveAt(i)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Appends the season only if it is not already listed after the placeholder, so repeated
    ''' decade toggles create no duplicates.
    ''' </summary>
    Public Sub AddSeason(ByVal sSeason As String)
        Dim bFound As Boolean = False
        For i As Integer = 1 To mPool.Seasons.Count - 1
            If mPool.Seasons(i) = sSeason Then
                bFound = True
                Exit For
            End If
        Next
        If Not bFound Then mPool.Seasons.Add(sSeason)
    End Sub

    ''' <summary>
    ''' Rebuilds the column-0 season list and preselects the entries already in mPool.Seasons.
    ''' </summary>
    Public Sub AddPoolList1()

        Dim stk As New StackPanel
        If glUserOpt.College Then
            AddStkTB(stk, "Select Individual Year(s)", 0, "CH", "")
        Else
            AddStkTB(stk, "Select Full Season(s)", 0, "CH", "")
        End If
        Dim lb As New ListBox

        Grid.SetColumn(stk, 0)
        ' Walks backwards so RemoveAt does not shift children still to be checked.
        For k As Integer = glSeasonW.g_DraftPool.Children.Count - 1 To 0 Step -1
            If Grid.GetColumn(glSeasonW.g_DraftPool.Children(k)) = 0 Then glSeasonW.g_DraftPool.Children.RemoveAt(k)
        Next
        glSeasonW.g_DraftPool.Children.Add(stk)
        stk.Children.Add(lb)
        lb.Margin = New Thickness(GetThickness(8))
        lb.Width = glSeasonW.ActualWidth / 6
        lb.HorizontalAlignment = HorizontalAlignment.Center
        lb.SelectionMode = SelectionMode.Multiple
        lb.MaxHeight = glSeasonW.ActualHeight * 0.8
        AddHandler lb.SelectionChanged, AddressOf PoolSeasonChanged
        ' Blocks PoolSeasonChanged while items are added already selected, so the pool's season
        ' list is not rewritten during the rebuild.
        bLock = True

        If glUserOpt.College Then
            For i As Integer = 1920 To 2030
                ' Years before 2000 are always listed; later years appear only if a matching
                ' Teams_C folder exists.
                Dim bAddYear As Boolean = (i < 2000)
                If i > 1999 Then
                    If IO.Directory.Exists(glUserPath & "Teams_C\" & i) Then bAddYear = True
                End If

                If bAddYear Then
                    Dim lix As New ListBoxItem
                    lix.Content = Format(i, "")
                    lix.Tag = Format(i, "")
                    lix.FontSize = GetFontSize(14, False)

                    For j As Integer = 1 To mPool.Seasons.Count - 1
                        If Format(i, "") = mPool.Seasons(j) Then
                            lix.IsSelected = True
                            Exit For
                        End If
                    Next
                    lb.Items.Add(lix)
                End If
            Next
        Else

            For i As Integer = 0 To glSeasons.Count - 1

                ' Lists seasons from glSeasons filtered by the Pro flag against the college option
                ' and by Type below 8.
                If glSeasons(i).Pro = Not glUserOpt.College And glSeasons(i).Type < 8 Then
                    Dim lix As New ListBoxItem
                    lix.Content = Trim(glSeasons(i).Name)
                    lix.Tag = Trim(glSeasons(i).Name)
                    lix.FontSize = GetFontSize(14, False)

                    For j As Integer = 1 To mPool.Seasons.Count - 1
                        If glSeasons(i).Name = mPool.Seasons(j) Then
                            lix.IsSelected = True
                            Exit For
                        End If
                    Next
                    lb.Items.Add(lix)
                End If
            Next
        End If
        bLock = False
    End Sub

    ''' <summary>
    ''' Collects college franchise keys from the .T10 team files of 34 division folders. It removes
    ''' duplicates, sorts the keys case-insensitively and stores them after the placeholder. Each
    ''' division folder must exist for GetFiles.
    ''' </summary>
    Public Sub SetCollegeFranchise()
        mFranchiseF.Clear()
        mFranchiseF.Add("")
        Dim sFranchise As String = ""
        For l As Integer = 1 To 34

            Dim sDivision As String = TeamDir(l)
            Dim dirPath As String = glUserPath & "teams_c\" & sDivision
            Dim rootDirectory As New System.IO.DirectoryInfo(dirPath)

            Dim files() As System.IO.FileInfo
            files = rootDirectory.GetFiles("*.T10")
            If files.Length > 0 Then
                For Each FInfo As System.IO.FileInfo In files
                    ' Drops the four-character extension and splits on underscores, e.g.
                    ' "a_b_c.T10" gives key "b_c". Names need at least two underscores.
                    Dim ss() As String = Split(Left(FInfo.Name, Len(FInfo.Name) - 4), "_")
                    ' Keys are kept colon-terminated, so wrapping the search in colons matches
                    ' whole keys only.
                    If InStr(":" & sFranchise, ":" & ss(1) & "_" & ss(2) & ":") = 0 Then
                        sFranchise = sFranchise & ss(1) & "_" & ss(2) & ":"
                    End If
                Next
            End If
        Next

        Dim p() As String
        ' The trailing colon leaves an empty last element. The sort and copy loops stop before it,
        ' and with no files nothing is added.
        p = Split(sFranchise, ":")
        Dim bSorted As Boolean = False
        Do Until bSorted = True
            bSorted = True
            ' Bubble sort that repeats full passes until one pass makes no swap.
            For i As Integer = 0 To UBound(p) - 2
                Dim bItemsReversed As Boolean = False
                If LCase(p(i)) > LCase(p(i + 1)) Then
                    Dim s As String = p(i)
                    p(i) = p(i + 1)
                    p(i + 1) = s
                    bSorted = False
                End If
            Next
        Loop
        For i As Integer = 0 To UBound(p) - 1
            mFranchiseF.Add(p(i))
        Next
    End Sub

    ''' <summary>
    ''' Builds the column-1 franchise list from mFranchiseF and preselects those already in
    ''' mPool.Franchises.
    ''' </summary>
    Public Sub AddPoolList2()
        Dim stk As New StackPanel
        bLock = True
        AddStkTB(stk, "Select Franchise(s)", 0, "CH", "")
        Dim lb As New ListBox

        Grid.SetColumn(stk, 1)
        glSeasonW.g_DraftPool.Children.Add(stk)
        stk.Children.Add(lb)
        lb.Margin = New Thickness(GetThickness(8))
        lb.Width = glSeasonW.ActualWidth / 6
        lb.HorizontalAlignment = HorizontalAlignment.Center
        lb.SelectionMode = SelectionMode.Multiple
        lb.MaxHeight = glSeasonW.ActualHeight * 0.8
        AddHandler lb.SelectionChanged, AddressOf PoolFranchiseChanged

        ' Starts at 1 to skip the blank placeholder in both collections.
        For i As Integer = 1 To mFranchiseF.Count - 1
            Dim lix As New ListBoxItem
            lix.Content = Trim(mFranchiseF(i))
            lix.Tag = Trim(mFranchiseF(i))
            lix.FontSize = GetFontSize(14, False)

            For j As Integer = 1 To mPool.Franchises.Count - 1
                If mFranchiseF(i) = mPool.Franchises(j) Then
                    lix.IsSelected = True
                    Exit For
                End If
            Next
            lb.Items.Add(lix)
        Next
        bLock = False
    End Sub

    ''' <summary>
    ''' Builds the pool-name box and the Check, Create and Cancel buttons; the text box writes to
    ''' mPool.Name through PoolName_Changed.
    ''' </summary>
    Public Sub AddPoolStuff()
        Dim grd As New Grid
        Dim stk As New StackPanel
        Grid.SetColumn(stk, 4)
        glSeasonW.g_DraftPool.Children.Add(stk)
        grd = AddGridStructureOption("Pool Name", stk, glSeasonW)

        AddGridRow(grd, 1)
        Dim txtb As New TextBox
        txtb.Background = New SolidColorBrush(glSkin.Back_VD)
        txtb.Foreground = New SolidColorBrush(glSkin.Fore)
        txtb.VerticalAlignment = VerticalAlignment.Bottom
        txtb.HorizontalAlignment = HorizontalAlignment.Left
        txtb.FontSize = GetFontSize(14, False)
        txtb.HorizontalContentAlignment = Windows.HorizontalAlignment.Left
        txtb.Margin = New Windows.Thickness(GetThickness(5))
        txtb.Width = glSeasonW.ActualWidth / 6
        txtb.Text = mPool.Name
        AddHandler txtb.TextChanged, AddressOf PoolName_Changed
        txtb.MinWidth = glSeasonW.ActualWidth / 6
        txtb.FontWeight = FontWeights.Bold
        txtb.SelectAll()
        Grid.SetRow(txtb, 1)
        grd.Children.Add(txtb)


        grd = AddGridStructureOption("Pool Creation", stk, glSeasonW)
        AddGridRow(grd, 0)
        AddGridRow(grd, glSeasonW.ActualHeight / 25)
        AddGridRow(grd, glSeasonW.ActualHeight / 25)
        AddGridRow(grd, glSeasonW.ActualHeight / 25)
        ' The second arguments "2", "1" and "3" are the values DraftPool_Stuff switches on.
        grd.Children.Add(AddButton("Check Numbers", "2", 79, 2, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, False, False, 1, ""))
        grd.Children.Add(AddButton("Create Pool", "1", 79, 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, False, False, 1, ""))
        grd.Children.Add(AddButton("Cancel + Close", "3", 79, 3, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, True, False, False, 1, ""))
    End Sub

    ''' <summary>
    ''' Handles the three pool buttons by their tag: create and save, check numbers only, or leave
    ''' without saving.
    ''' </summary>
    Public Sub DraftPool_Stuff(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True
        Dim sTag As Object = sender.tag

        Select Case sTag
            Case "1"
                If fCheckNumbers(mPool) = True Then

                    Dim sPoolPath As String = glUserPath & "DraftPool"
                    If glUserOpt.College Then sPoolPath = sPoolPath & "_C"
                    Dim sPath As String = sPoolPath & "\" & mPool.Name

                    ' The name becomes a file name, so characters that are not allowed in paths
                    ' stop the save with a message.
                    If IsInvalidDir(mPool.Name) Then
                        RooMessage("Pool Creation", "Invalid Pool Name (<>:" & Chr(34) & "/\|?*$@)", "Please enter new name", 2, True)
                        Exit Sub
                    End If

                    ' Any existing file of the same name is deleted before writing, so saving
                    ' overwrites an earlier pool.
                    KillFile(sPoolPath & "\" & mPool.Name & ".spp")
                    LSBinary(mPool, sPoolPath & "\" & mPool.Name & ".spp", False)
                    If glUserOpt.College Then
                        Draft_Tools_College()
                    Else
                        Draft_Tools_Pro()
                    End If
                Else
                    ' On a failed check, nothing is saved and the labels show mPool.Nos after the
                    ' check, with the total in label 11.
                    Dim nx As Integer = 0
                    For j As Integer = 1 To 10
                        nx = nx + mPool.Nos(j)
                        lblPlayer(j).Text = Format(mPool.Nos(j), "")
                    Next
                    lblPlayer(11).Text = Format(nx, "")
                End If
            ' Runs the same check but always stays on the screen and refreshes the counts.
            Case "2"
                fCheckNumbers(mPool)
                Dim nx As Integer = 0
                For j As Integer = 1 To 10
                    nx = nx + mPool.Nos(j)
                    lblPlayer(j).Text = Format(mPool.Nos(j), "")
                Next
                lblPlayer(11).Text = Format(nx)
            ' Returns to the draft tools screen for the current mode without writing the pool.
            Case "3"
                If glUserOpt.College Then
                    Draft_Tools_College()
                Else
                    Draft_Tools_Pro()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds mPool.Seasons from the current selection, with the placeholder first.
    ''' </summary>
    Private Sub PoolSeasonChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        If bLock Then Exit Sub

        mPool.Seasons.Clear()
        mPool.Seasons.Add("")

        For i As Integer = 1 To sender.selecteditems.Count
            ' ListBoxItem.ToString gives the type name, a colon and the content. For example,
            ' "System.Windows.Controls.ListBoxItem: 1965N" yields "1965N".
            Dim sTx() As String = Split(sender.selecteditems(i - 1).ToString, ":")
            mPool.Seasons.Add(Trim(sTx(1)))
        Next
    End Sub

    ''' <summary>
    ''' Same rebuild as PoolSeasonChanged, applied to the franchise list.
    ''' </summary>
    Private Sub PoolFranchiseChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        If bLock Then Exit Sub

        mPool.Franchises.Clear()
        mPool.Franchises.Add("")

        For i As Integer = 1 To sender.selecteditems.Count
            Dim sTx() As String = Split(sender.selecteditems(i - 1).ToString, ":")
            mPool.Franchises.Add(Trim(sTx(1)))
        Next
    End Sub

    ''' <summary>
    ''' Stores the raw text with no checks; the name is validated only when Create Pool is pressed.
    ''' </summary>
    Public Sub PoolName_Changed(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        e.Handled = True
        mPool.Name = sender.text
    End Sub

End Module
