' Builds and shows a standings table in the season window from the global glEncStandings records.
' DisplayEncStandings is the entry point: it rebuilds the menu and filter combos, filters and
' sorts record indexes into glEncSortNo, then fills the data grid. The two sort routines share
' glEncSortNo and glEncSortCrit, whose slot 0 is unused, and ShowEncStandings reads the order they
' leave behind. Report state lives in glEncReport: ID picks the view, Filter and Year narrow the
' rows, and Sort picks the ordering. The menu, combo and grid-cell handlers change that state and
' then run DisplayEncStandings again.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Enc_Standings

    ''' <summary>
    ''' Redraws the whole standings view from glEncReport. The menu and combos must be rebuilt
    ''' before sorting, and SortEncStandings must fill glEncSortNo before ShowEncStandings reads it.
    ''' </summary>
    Public Sub DisplayEncStandings()
        glSeasonW.lblEncstandingsName.Content = glGlobal.Enc & " Standings"
        glSeasonW.lblEncstandingsName.FontSize = GetFontSize(20, False)
        SetHeader(glSeasonW.bdrEncstandings, True, glSeasonW.imgEncstandingsLogo)
        glSeasonW.imgEncstandingsLogo.Tag = "220702"
        glSeasonW.imgEncstandingsLogo.Cursor = Cursors.Hand
        ' Clears and recreates the menu and combo controls each time, so a handler that calls back
        ' in here never finds stale controls left over.
        ShowEncStandingsMenu(glEncReport.ID)
        SortEncStandings()
        ShowEncStandings()

        glSeasonW.g_Encstandings_Header.Visibility = Visibility.Visible
        glSeasonW.g_Encstanddg.Visibility = Visibility.Visible
        ' The grid's three rows take 1/40, 3/4 and 1/40 of the window height, and the grid height
        ' is their sum. For example, an 800-high window gives rows of 20, 600 and 20 and a grid
        ' height of 640.
        glSeasonW.g_Encstanddg.RowDefinitions(0).Height = New GridLength(glSeasonW.ActualHeight / 40)
        glSeasonW.g_Encstanddg.Height = (glSeasonW.ActualHeight * 0.75) + (glSeasonW.ActualHeight / 20)
        glSeasonW.g_Encstanddg.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight / 40)
        glSeasonW.g_Encstanddg.RowDefinitions(0).Height = New GridLength(glSeasonW.ActualHeight / 40)
        glSeasonW.g_Encstanddg.RowDefinitions(1).Height = New GridLength(glSeasonW.ActualHeight * 0.75)
        glSeasonW.dg_Encstand.Height = (glSeasonW.ActualHeight * 0.75)
    End Sub

    ''' <summary>
    ''' Collects the indexes of the glEncStandings records that pass the current view and filters,
    ''' together with one numeric sort key per record, then sorts them.
    ''' </summary>
    Public Sub SortEncStandings()
        ' Resets both arrays to a single unused slot 0. Kept entries run from index 1 up to
        ' UBound, and the two arrays always grow together so each key stays at the same index as
        ' its record.
        ReDim glEncSortNo(0)
        ReDim glEncSortCrit(0)
        ' Record 0 of glEncStandings is skipped, so the first real record is at 1.
        For S As Integer = 1 To glEncStandings.Count - 1
            With glEncStandings(S)
                Dim bOK As Boolean = True
                ' View 0 keeps only records with Year and Opp both 0. View 1 keeps only records
                ' with a nonzero Year. Any other ID leaves every record in, apart from the filters
                ' below.
                If glEncReport.ID = 0 Then bOK = (.Year = 0) And (.Opp = 0)
                If glEncReport.ID = 1 Then bOK = (.Year > 0)
                If glEncReport.Filter > 0 Then
                    If .FID <> glEncReport.Filter Then bOK = False
                End If
                ' The year filter only applies in view 1, so a year picked earlier has no effect
                ' in view 0.
                If glEncReport.Year > 0 And glEncReport.ID = 1 Then
                    If .Year <> glEncReport.Year Then bOK = False
                End If

                If bOK = True Then
                    ReDim Preserve glEncSortNo(UBound(glEncSortNo) + 1)
                    ReDim Preserve glEncSortCrit(UBound(glEncSortCrit) + 1)
                    glEncSortNo(UBound(glEncSortNo)) = S
                    ' The Sort numbers match the grid's column positions in ShowEncStandings. For
                    ' example, Sort 2 to 4 read Data(0) to Data(2), which fill the W, L and T
                    ' columns, and Sort 5 reads Data(20), the Pct source.
                    Select Case glEncReport.Sort
                        Case 2, 3, 4
                            glEncSortCrit(UBound(glEncSortCrit)) = .Data(glEncReport.Sort - 2)
                        Case 5
                            glEncSortCrit(UBound(glEncSortCrit)) = .Data(20)
                        Case 6, 7   ' Off Pts/Yds -  Off Def
                            glEncSortCrit(UBound(glEncSortCrit)) = .Data(glEncReport.Sort + 3)
                        Case 8, 9   ' Def Pts/Yds
                            ' The value is negated because the sort puts larger keys first. This
                            ' way the smaller rank values in Data(16) and Data(17) come out on
                            ' top.
                            glEncSortCrit(UBound(glEncSortCrit)) = -.Data(glEncReport.Sort + 8)
                        Case 14, 15
                            ' Combines the two playoff record values into one key, with the chosen
                            ' one weighted by 1000. For example, Sort 14 with PORecord(0)=5 and
                            ' PORecord(1)=2 gives 5002, while Sort 15 gives 2005.
                            glEncSortCrit(UBound(glEncSortCrit)) = (.PORecord(glEncReport.Sort - 14) * 1000) + .PORecord(1 - (glEncReport.Sort - 14))
                        Case 16
                            ' Sorts 16 to 19 weight the chosen playoff count by 10000 and the
                            ' others by 1000, 100 and 1. For example, Sort 16 with PlayoffPos =
                            ' (1,1,1,0) gives 10000 + 0 + 100 + 1 = 10101.
                            glEncSortCrit(UBound(glEncSortCrit)) = (.PlayoffPos(0) * 10000)
                            glEncSortCrit(UBound(glEncSortCrit)) += (.PlayoffPos(3) * 1000)
                            glEncSortCrit(UBound(glEncSortCrit)) += (.PlayoffPos(2) * 100)
                            glEncSortCrit(UBound(glEncSortCrit)) += .PlayoffPos(1)
                        Case 17
                            glEncSortCrit(UBound(glEncSortCrit)) = (.PlayoffPos(1) * 10000)
                            glEncSortCrit(UBound(glEncSortCrit)) += (.PlayoffPos(3) * 1000)
                            glEncSortCrit(UBound(glEncSortCrit)) += (.PlayoffPos(2) * 100)
                            glEncSortCrit(UBound(glEncSortCrit)) += .PlayoffPos(0)
                        Case 18
                            glEncSortCrit(UBound(glEncSortCrit)) = (.PlayoffPos(2) * 10000)
                            glEncSortCrit(UBound(glEncSortCrit)) += (.PlayoffPos(3) * 1000)
                            glEncSortCrit(UBound(glEncSortCrit)) += (.PlayoffPos(1) * 100)
                            glEncSortCrit(UBound(glEncSortCrit)) += .PlayoffPos(0)
                        Case 19
                            glEncSortCrit(UBound(glEncSortCrit)) = (.PlayoffPos(3) * 10000)
                            glEncSortCrit(UBound(glEncSortCrit)) += (.PlayoffPos(2) * 1000)
                            glEncSortCrit(UBound(glEncSortCrit)) += (.PlayoffPos(1) * 100)
                            glEncSortCrit(UBound(glEncSortCrit)) += .PlayoffPos(0)
                        ' Sorts 0, 1 and 20, and the text columns, get a key of 0.
                        ' SortItEncStandings orders those by names, years or playoff fields
                        ' instead.
                        Case Else
                            glEncSortCrit(UBound(glEncSortCrit)) = 0
                    End Select
                End If
            End With
        Next S
        SortItEncStandings()
    End Sub

    ''' <summary>
    ''' A bubble sort over glEncSortNo(1..UBound) that repeats passes until one pass makes no swap.
    ''' Only adjacent out-of-order pairs are swapped, so records that compare equal keep the order
    ''' in which SortEncStandings collected them.
    ''' </summary>
    Public Sub SortItEncStandings()

        Dim Temp As Single
        Dim I As Integer
        Dim Done As Boolean


        Do
            Done = True
            For I = 1 To UBound(glEncSortNo) - 1
                Dim DoSwap As Boolean = False
                Select Case glEncReport.Sort
                    ' Sort 0 orders names ascending through glEncFranchises(FID).AKA, and then
                    ' years ascending within the same name.
                    Case 0
                        If glEncFranchises(glEncStandings(glEncSortNo(I)).FID).AKA > glEncFranchises(glEncStandings(glEncSortNo(I + 1)).FID).AKA Then DoSwap = True
                        If glEncFranchises(glEncStandings(glEncSortNo(I)).FID).AKA = glEncFranchises(glEncStandings(glEncSortNo(I + 1)).FID).AKA Then
                            If glEncYear(glEncStandings(glEncSortNo(I)).Year).Year > glEncYear(glEncStandings(glEncSortNo(I + 1)).Year).Year Then DoSwap = True
                        End If
                    ' Sort 1 orders years ascending. Since its key is always 0, records with the
                    ' same year stay in collection order.
                    Case 1
                        If glEncYear(glEncStandings(glEncSortNo(I)).Year).Year > glEncYear(glEncStandings(glEncSortNo(I + 1)).Year).Year Then DoSwap = True
                        If glEncYear(glEncStandings(glEncSortNo(I)).Year).Year = glEncYear(glEncStandings(glEncSortNo(I + 1)).Year).Year Then
                            If glEncSortCrit(I) < glEncSortCrit(I + 1) Then DoSwap = True
                        End If
                    ' Sort 20 builds a descending key from PlayoffPos(3),(2),(1),(0) weighted by
                    ' 1000, 100, 10 and 1. For example, (0,1,1,1) gives 1110. Equal keys fall back
                    ' to earlier year first, then to POString in ascending text order.
                    Case 20
                        Dim A As Integer = (glEncStandings(glEncSortNo(I)).PlayoffPos(3) * 1000)
                        Dim B2 As Integer = (glEncStandings(glEncSortNo(I + 1)).PlayoffPos(3) * 1000)
                        A += (glEncStandings(glEncSortNo(I)).PlayoffPos(2) * 100)
                        A += (glEncStandings(glEncSortNo(I)).PlayoffPos(1) * 10)
                        A += glEncStandings(glEncSortNo(I)).PlayoffPos(0)
                        B2 += (glEncStandings(glEncSortNo(I + 1)).PlayoffPos(2) * 100)
                        B2 += (glEncStandings(glEncSortNo(I + 1)).PlayoffPos(1) * 10)
                        B2 += glEncStandings(glEncSortNo(I + 1)).PlayoffPos(0)

                        If A < B2 Then
                            DoSwap = True
                        End If

                        If A = B2 Then
                            If glEncYear(glEncStandings(glEncSortNo(I)).Year).Year > glEncYear(glEncStandings(glEncSortNo(I + 1)).Year).Year Then DoSwap = True
                            If glEncYear(glEncStandings(glEncSortNo(I)).Year).Year = glEncYear(glEncStandings(glEncSortNo(I + 1)).Year).Year Then
                                If glEncStandings(glEncSortNo(I)).POString > glEncStandings(glEncSortNo(I + 1)).POString Then DoSwap = True
                            End If
                        End If

                    ' The default puts larger glEncSortCrit values first.
                    Case Else
                        If glEncSortCrit(I) < glEncSortCrit(I + 1) Then DoSwap = True
                End Select
                ' Both arrays are swapped in step so each key keeps travelling with its record
                ' index.
                If DoSwap Then
                    Temp = glEncSortNo(I)
                    glEncSortNo(I) = glEncSortNo(I + 1)
                    glEncSortNo(I + 1) = CInt(Temp)
                    Temp = glEncSortCrit(I)
                    glEncSortCrit(I) = glEncSortCrit(I + 1)
                    glEncSortCrit(I + 1) = Temp
                    Done = False
                End If
            Next I
        Loop Until Done

        ' After the main sort, a second bubble pass for Sort 20 reorders adjacent records whose
        ' PlayoffPos(3) is exactly 1 so their years run ascending. Records with any other value
        ' there are left where they are.
        If glEncReport.Sort = 20 Then
            Do
                Done = True
                For I = 1 To UBound(glEncSortNo) - 1
                    Dim DoSwap As Boolean = False
                    Dim A As Integer = glEncStandings(glEncSortNo(I)).PlayoffPos(3)
                    Dim B2 As Integer = glEncStandings(glEncSortNo(I + 1)).PlayoffPos(3)
                    If (A = 1) And ((B2 = 1)) Then
                        If glEncYear(glEncStandings(glEncSortNo(I)).Year).Year > glEncYear(glEncStandings(glEncSortNo(I + 1)).Year).Year Then DoSwap = True
                    End If
                    If DoSwap Then
                        Temp = glEncSortNo(I)
                        glEncSortNo(I) = glEncSortNo(I + 1)
                        glEncSortNo(I + 1) = CInt(Temp)
                        Temp = glEncSortCrit(I)
                        glEncSortCrit(I) = glEncSortCrit(I + 1)
                        glEncSortCrit(I + 1) = Temp
                        Done = False
                    End If
                Next I
            Loop Until Done
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the menu strip with the two view choices and marks the entry whose position equals
    ''' Index. It then sizes the strip and appends the filter combos.
    ''' </summary>
    Public Sub ShowEncStandingsMenu(Index As Integer)

        Dim W As Single

        With glSeasonW.stk_Encstandings_menu
            .Children.Clear()
            Dim MenuPI() As String
            Dim MenuP As String = ""
            Dim WidthP As Integer = 0
            MenuP = "Overall:Year by Year"
            WidthP = CInt(glSeasonW.ActualWidth / 15)

            MenuPI = Split(MenuP, ":")

            ' Each menu item is built with its position as text. EncStandingsMenu_Click turns a
            ' sender's Tag back into the view ID with Val.
            For I = 0 To UBound(MenuPI)

                .Children.Add(MenuBorder(Format(I, ""), MenuPI(I), I = Index, "ENCSTAND", WidthP, 0, False))

            Next I
        End With

        W = 0

        ' The strip width is 1/12 + 7/25 + 4/20 of the window width. For example, a width of 1200
        ' gives 100 + 336 + 240 = 676.
        For I As Integer = 0 To 11
            Select Case I
                Case 0
                    W += glSeasonW.ActualWidth / 12
                Case 1 To 7
                    W += glSeasonW.ActualWidth / 25
                Case Else
                    W += glSeasonW.ActualWidth / 20
            End Select
        Next I
        glSeasonW.stk_Encstandings_menu.Width = W
        glSeasonW.stk_Encstandings_menu.HorizontalAlignment = HorizontalAlignment.Left
        glSeasonW.stk_Encstandings_menu.Margin = New Thickness(0, GetThickness(5), 0, 0)
        ShowEncStandingsCombos(Index)
    End Sub

    ''' <summary>
    ''' Adds a filter combo for names to the menu strip. In view 1 it also adds a combo for years.
    ''' </summary>
    Public Sub ShowEncStandingsCombos(Index As Integer)
        Dim cmb As New ComboBox
        Dim cmbItem As ComboBoxItem

        cmb = GetNewComboBox()
        cmb.Background = New SolidColorBrush(glSkin.Back_L)
        cmb.Margin = New Thickness(2)
        cmb.FontSize = GetFontSize(14, False)
        cmb.Foreground = Brushes.Black
        cmbItem = New ComboBoxItem
        cmb.MinWidth = glSeasonW.ActualWidth / 10

        cmb = GetNewComboBox()
        cmb.Background = New SolidColorBrush(glSkin.Back_L)
        cmb.Margin = New Thickness(2)
        cmb.FontSize = GetFontSize(14, False)
        cmb.Foreground = Brushes.Black
        cmbItem = New ComboBoxItem
        cmb.MinWidth = glSeasonW.ActualWidth / 10
        cmb.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75
        cmbItem = New ComboBoxItem
        cmbItem.FontSize = GetFontSize(14, False)
        cmbItem.Margin = New Thickness(1, 1, 1, 1)
        cmbItem.Background = New SolidColorBrush(glSkin.Back_VD)
        If glEnc.Franchise Then
            cmbItem.Content = "All Franchises"
        Else
            cmbItem.Content = "All Teams"
        End If
        cmb.Tag = "0"
        cmb.Items.Add(cmbItem)

        ' Selections are set before the handlers are attached, so filling the combos does not
        ' trigger a redraw.
        cmb.SelectedIndex = 0

        ' Item X shows glEncFranchises(glEncFranchiseSort(X)). This is why
        ' EncFranchiseFilter_Click maps SelectedIndex back through glEncFranchiseSort.
        For X As Integer = 1 To glEncFranchises.Count - 1
            cmbItem = New ComboBoxItem
            cmbItem.FontSize = GetFontSize(14, False)
            cmbItem.Margin = New Thickness(1, 1, 1, 1)
            cmbItem.Background = New SolidColorBrush(glSkin.Back_VD)
            cmbItem.Content = glEncFranchises(glEncFranchiseSort(X)).AKA
            cmb.Tag = glEncFranchiseSort(X)
            cmb.Items.Add(cmbItem)
            ' Preselects the item for the current Filter. If none matches, the "All" item at 0
            ' stays selected.
            If glEncFranchiseSort(X) = glEncReport.Filter Then cmb.SelectedIndex = X
        Next X
        AddHandler cmb.SelectionChanged, AddressOf EncFranchiseFilter_Click
        glSeasonW.stk_Encstandings_menu.Children.Add(cmb)
        ' The year combo exists only in view 1, the only view where SortEncStandings applies
        ' glEncReport.Year.
        If Index = 1 Then
            cmb = New ComboBox
            cmb = GetNewComboBox()
            cmb.Background = New SolidColorBrush(glSkin.Back_L)
            cmb.Margin = New Thickness(2)
            cmb.FontSize = GetFontSize(14, False)
            cmb.Foreground = Brushes.Black
            cmbItem = New ComboBoxItem
            cmb.MinWidth = glSeasonW.ActualWidth / 10

            cmb = GetNewComboBox()
            cmb.Background = New SolidColorBrush(glSkin.Back_L)
            cmb.Margin = New Thickness(2)
            cmb.FontSize = GetFontSize(14, False)
            cmb.Foreground = Brushes.Black
            cmbItem = New ComboBoxItem
            cmb.MinWidth = glSeasonW.ActualWidth / 10
            cmb.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75
            cmbItem = New ComboBoxItem
            cmbItem.FontSize = GetFontSize(14, False)
            cmbItem.Margin = New Thickness(1, 1, 1, 1)
            cmbItem.Background = New SolidColorBrush(glSkin.Back_VD)
            cmbItem.Content = "All Years"
            cmb.Tag = "0"
            cmb.Items.Add(cmbItem)

            cmb.SelectedIndex = 0
            For X As Integer = 1 To glEncYear.Count - 1
                cmbItem = New ComboBoxItem
                cmbItem.FontSize = GetFontSize(14, False)
                cmbItem.Margin = New Thickness(1, 1, 1, 1)
                cmbItem.Background = New SolidColorBrush(glSkin.Back_VD)
                cmbItem.Content = glEncYear(X).Year
                cmb.Tag = X
                cmb.Items.Add(cmbItem)
                ' Item X stands for glEncYear(X), so a combo position and a year index are the
                ' same number, and 0 means all years.
                If X = glEncReport.Year Then cmb.SelectedIndex = X
            Next X
            AddHandler cmb.SelectionChanged, AddressOf EncFranchiseYear_Click
            glSeasonW.stk_Encstandings_menu.Children.Add(cmb)
        End If
    End Sub

    ''' <summary>
    ''' Applies the picked entry as the name filter and redraws. A negative SelectedIndex, meaning
    ''' no selection, is ignored.
    ''' </summary>
    Public Sub EncFranchiseFilter_Click(sender As Object, e As SelectionChangedEventArgs)


        Dim T As String = CType(sender, FrameworkElement).Tag
        e.Handled = True

        If sender.selectedindex < 0 Then Exit Sub
        ' Turns the combo position back into the glEncFranchises index it was built from in
        ' ShowEncStandingsCombos.
        glEncReport.Filter = glEncFranchiseSort(sender.selectedindex)
        DisplayEncStandings()
    End Sub

    ''' <summary>
    ''' Stores the picked year position directly as glEncReport.Year and redraws. Position 0 makes
    ''' the year filter in SortEncStandings inactive.
    ''' </summary>
    Public Sub EncFranchiseYear_Click(sender As Object, e As SelectionChangedEventArgs)

        Dim T As String = CType(sender, FrameworkElement).Tag
        e.Handled = True

        If sender.selectedindex < 0 Then Exit Sub
        glEncReport.Year = sender.selectedindex
        DisplayEncStandings()
    End Sub

    ''' <summary>
    ''' Switches the view to the number held in the clicked menu item's Tag. A wait cursor stays up
    ''' while the view is rebuilt, and the override is then cleared.
    ''' </summary>
    Public Sub EncStandingsMenu_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        Dim I As Integer = CInt(Val(CType(sender, FrameworkElement).Tag))
        glEncReport.ID = I
        Mouse.OverrideCursor = Cursors.Wait
        DisplayEncStandings()
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' Returns the AKA from glEncTeams indexed by TID when bOverRideT is set, and otherwise from
    ''' glEncFranchises indexed by FID.
    ''' </summary>
    Public Function fGetEncTeam(FID As Integer, TID As Integer, bOverRideT As Boolean) As String
        If bOverRideT Then
            Return glEncTeams(TID).AKA
        Else
            Return glEncFranchises(FID).AKA
        End If
    End Function

    ''' <summary>
    ''' Builds a 21-column DataTable from the sorted records and rebuilds the grid's columns with
    ''' headers, widths, styles and number formats. Which columns show depends on glEncReport.ID.
    ''' </summary>
    Public Sub ShowEncStandings()
        Dim Col As Integer = 0
        Dim dt1 As New DataTable("Stats")
        Dim Column As New DataColumn
        ' The header text at each position names the column at that same position in the DataTable
        ' and the grid.
        Dim StaticH() As String = Split("Name*Year*W*L*T*Pct*PF*PA*ORnk*DRnk*  Passing*  Rushing*  Receiving*  Coach*POW*POL*WC*Div*Conf*Chmp*  Playoff", "*")
        Dim Form(20) As String

        ' Columns 0, 10 to 13 and 20 hold text: the name, the three players, the coach and the
        ' playoff text. All the others are Single so they sort and format as numbers.
        For X As Integer = 0 To 20
            Column = New DataColumn()
            Select Case X
                Case 0, 10, 11, 12, 13, 20
                    Column.DataType = GetType(String)
                Case Else
                    Column.DataType = GetType(Single)
            End Select
            dt1.Columns.Add(Column)
        Next X

        Col = dt1.Columns.Count

        Dim s As String = ""
        ' Walks the records in sorted order, so row order in the grid follows glEncSortNo.
        For I As Integer = 1 To UBound(glEncSortNo)
            With glEncStandings(glEncSortNo(I))

                ' Team names are used only in view 2. Every other view shows the name from
                ' glEncFranchises.
                Dim TeamN As String = fGetEncTeam(.FID, .TID, glEncReport.ID = 2)

                s = TeamN
                ' Outside view 1 the year cell is filled with 0, and that column is hidden in view
                ' 0.
                If glEncReport.ID = 1 Then
                    s += "[" & Format(glEncYear(.Year).Year, "")
                Else
                    s += "[0"
                End If
                Dim t As String
                ' Cell C goes to column C+1, and Form(C+1) holds that column's display format.
                ' Form(0) and Form(1) stay unset, so the name and year cells are not formatted.
                For C As Integer = 1 To 19
                    Select Case C
                        Case 1, 2, 3
                            t = Format(.Data(C - 1), "")
                            Form(C + 1) = "#,###,##0"
                        Case 4
                            ' Data(20) is divided by 100 and rounded to three places. For example,
                            ' 62.5 is shown as 0.625.
                            t = Format(Math.Round(.Data(20) / 100, 3), "")
                            Form(C + 1) = "#,###,##0.000"
                        Case 5, 6
                            t = Format(.Data(C + 4), "")
                            Form(C + 1) = "#,###,##0"
                        Case 7, 8
                            t = Format(.Data(C + 9), "")
                            Form(C + 1) = "#,###,##0"
                        Case 9, 10, 11
                            ' Players(1..3, 1) fill the passing, rushing and receiving cells.
                            ' EncStandings_Click reads the same slots as Players(column - 9, 1).
                            t = "  " & fGetEncNamePShort(.Players(C - 8, 1))
                            Form(C + 1) = ""
                        Case 12
                            t = "  " & fGetEncCoachNameShort(.CoachID)
                            Form(C + 1) = ""
                        Case 13, 14
                            t = Format(.PORecord(C - 13), "")
                            Form(C + 1) = "#,###,##0"
                        Case 15, 16, 17, 18
                            t = Format(.PlayoffPos(C - 15), "")
                            Form(C + 1) = "#,###,##0"
                        Case 19
                            t = .POString
                            Form(C + 1) = ""
                    End Select
                    s += "[" & t
                Next C
                Dim nRow As DataRow = dt1.NewRow()
                ' The row is joined with '[' and split back into 21 cells, so a name, coach or
                ' playoff text containing '[' would shift the cells after it.
                Dim SplitS() As String = Split(s, "[")
                For X As Integer = 0 To UBound(SplitS)
                    nRow(X) = SplitS(X)
                Next X
                dt1.Rows.Add(nRow)
            End With
        Next I


        With glSeasonW.dg_Encstand
            .Columns.Clear()
            Dim fsize As Integer = 15
            .SnapsToDevicePixels = True
            Dim dgc As New DataGridTextColumn()
            .CellStyle = .FindResource("CellStyle")
            Dim f As Brush = Brushes.Black
            ' Lays out the separate header grid with one column more than the table. Its first
            ' column is 1/10 of the window width.
            SetGrid(glSeasonW.g_Encstand_header, 1, Col + 1, glSeasonW.ActualHeight / 40, "1111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111")
            glSeasonW.g_Encstand_header.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 10)
            Dim Col2 As Integer = 10
            Dim Col3 As Integer = 35
            ' Builds one bound text column per table column, with width, alignment style and
            ' visibility chosen by the column's position.
            For i As Integer = 0 To Col - 1
                dgc = New DataGridTextColumn()
                dgc.Header = StaticH(i) & " "
                Select Case i

                    Case 0, 10, 11, 12, 13
                        dgc.HeaderStyle = .FindResource("ColumnHeaderLeftEncStandings")
                        dgc.Width = glSeasonW.ActualWidth / Col2
                        dgc.CellStyle = .FindResource("CellStyleSLink")
                    ' The year column is hidden in view 0. It is still added, so grid column
                    ' positions stay equal to table column positions.
                    Case 1
                        If glEncReport.ID = 0 Then
                            glSeasonW.g_Encstand_header.ColumnDefinitions(i).Width = New GridLength(glSeasonW.ActualWidth / Col3)
                            dgc.HeaderStyle = .FindResource("ColumnHeaderRightEncStandings")
                            dgc.Width = glSeasonW.ActualWidth / Col3
                            dgc.CellStyle = .FindResource("RightCellStyle")
                            dgc.Visibility = Visibility.Hidden
                        Else
                            glSeasonW.g_Encstand_header.ColumnDefinitions(i).Width = New GridLength(glSeasonW.ActualWidth / Col3)
                            dgc.HeaderStyle = .FindResource("ColumnHeaderRightEncStandings")
                            dgc.Width = glSeasonW.ActualWidth / Col3
                            dgc.CellStyle = .FindResource("RightCellStyle")
                            dgc.Visibility = Visibility.Visible

                        End If
                    ' PF, PA, ORnk and DRnk are hidden in view 0 and shown in the other views.
                    Case 6 To 9
                        If glEncReport.ID = 0 Then
                            glSeasonW.g_Encstand_header.ColumnDefinitions(i).Width = New GridLength(glSeasonW.ActualWidth / Col3)
                            dgc.HeaderStyle = .FindResource("ColumnHeaderRightEncStandings")
                            dgc.Width = glSeasonW.ActualWidth / Col3
                            dgc.CellStyle = .FindResource("RightCellStyle")
                            dgc.Visibility = Visibility.Hidden
                        Else
                            glSeasonW.g_Encstand_header.ColumnDefinitions(i).Width = New GridLength(glSeasonW.ActualWidth / Col3)
                            dgc.HeaderStyle = .FindResource("ColumnHeaderRightEncStandings")
                            dgc.Width = glSeasonW.ActualWidth / Col3
                            dgc.CellStyle = .FindResource("RightCellStyle")
                            dgc.Visibility = Visibility.Visible

                        End If
                    ' WC, Div, Conf and Chmp are hidden in view 1 and shown in the other views.
                    Case 16 To 19
                        If glEncReport.ID = 1 Then
                            glSeasonW.g_Encstand_header.ColumnDefinitions(i).Width = New GridLength(glSeasonW.ActualWidth / Col3)
                            dgc.HeaderStyle = .FindResource("ColumnHeaderRightEncStandings")
                            dgc.Width = glSeasonW.ActualWidth / Col3
                            dgc.CellStyle = .FindResource("RightCellStyle")
                            dgc.Visibility = Visibility.Hidden
                        Else
                            glSeasonW.g_Encstand_header.ColumnDefinitions(i).Width = New GridLength(glSeasonW.ActualWidth / Col3)
                            dgc.HeaderStyle = .FindResource("ColumnHeaderRightEncStandings")
                            dgc.Width = glSeasonW.ActualWidth / Col3
                            dgc.CellStyle = .FindResource("RightCellStyle")
                            dgc.Visibility = Visibility.Visible

                        End If

                    ' The playoff text column is hidden in view 0 and gets 1/8 of the window
                    ' width.
                    Case 20
                        If glEncReport.ID = 0 Then
                            dgc.HeaderStyle = .FindResource("ColumnHeaderLeftEncStandings")
                            dgc.Width = glSeasonW.ActualWidth / 8
                            dgc.CellStyle = .FindResource("CellStyleS")
                            dgc.Visibility = Visibility.Hidden
                        Else
                            dgc.HeaderStyle = .FindResource("ColumnHeaderLeftEncStandings")
                            dgc.Width = glSeasonW.ActualWidth / 8
                            dgc.CellStyle = .FindResource("CellStyleS")
                            dgc.Visibility = Visibility.Visible

                        End If


                    Case Else   ' Number type cells
                        glSeasonW.g_Encstand_header.ColumnDefinitions(i).Width = New GridLength(glSeasonW.ActualWidth / 30)
                        dgc.HeaderStyle = .FindResource("ColumnHeaderRightEncStandings")
                        dgc.Width = glSeasonW.ActualWidth / 30
                        dgc.CellStyle = .FindResource("RightCellStyle")
                End Select

                Dim b As New System.Windows.Data.Binding(dt1.Columns(i).ColumnName)
                dgc.Binding = b
                dgc.FontSize = GetFontSize(fsize, False)
                ' Applies the format recorded for this column while the rows were built, for
                ' example "#,###,##0.000" for Pct.
                dgc.Binding.StringFormat = Form(i)
                .Columns.Add(dgc)
            Next i
            .DataContext = dt1
            .RowStyle = glSeasonW.dg_Encstand.FindResource("UnRealRow")
            .Style = .FindResource("DefaultDataGrid")
            .HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
            .FontSize = GetFontSize(fsize, False)
            .HeadersVisibility = DataGridHeadersVisibility.Column

            ' Scrolling to the last row and then, after a layout pass, back to the first leaves
            ' the grid showing its top rows.
            If .Items.Count > 0 Then .ScrollIntoView(.Items(.Items.Count - 1))
            .UpdateLayout()
            If .Items.Count > 0 Then .ScrollIntoView(.Items(0))
            .Visibility = Visibility.Visible
        End With

    End Sub
    ''' <summary>
    ''' Opens a detail screen for the record at glEncStandings(iStand) according to the clicked
    ''' column: 0 for the name, 10 to 12 for the players, 13 for the coach. Clicks on any other
    ''' column do nothing.
    ''' </summary>
    Public Sub EncStandings_Click(iStand As Long, iCol As Integer)
        With glEncStandings(iStand)
            Select Case iCol
                Case 0
                    glGlobal.Team = .FID
                    AddEncTeamCombo(False)
                    glGlobal.EncTeamShowing = 0
                    DisplayEncTeam(1)
                    HideShow(27)
                ' Columns 10 to 12 map to Players(1..3, 1), the same slots ShowEncStandings used
                ' to fill those cells.
                Case 10 To 12
                    glGlobal.Player = .Players(iCol - 9, 1)
                    glGlobal.EncPlayerShowing = 0
                    If GetPlayerSummaryLine(True) = 0 Then glGlobal.EncPlayerShowing = 0
                    DisplayEncPlayer(1, True)
                    HideShow(31)
                Case 13
                    glGlobal.Coach = .CoachID
                    AddEncCoachScreenCombo(False)
                    DisplayEncCoachScreen(1)
                    HideShow(30)
            End Select
        End With
    End Sub

End Module
