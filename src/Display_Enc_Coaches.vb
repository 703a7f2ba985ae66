' Builds and refreshes the coaches standings screen inside glSeasonW. DisplayEncCoaches is the
' entry point that every handler here calls: it redraws the report menu and filter combo boxes,
' then SortEncCoaches picks the rows of glEncCoachStats that match glEncCoachReport and orders
' them, and ShowEncCoaches renders them into dg_EncCoaches. The arrays glEncCoachSortNo and
' glEncCoachSortCrit are shared state. Both start at index 1 with slot 0 unused, and
' SortEncCoaches must fill them before ShowEncCoaches reads them. Each menu and combo handler only
' changes one field of glEncCoachReport (ID, Filter or Year) and calls DisplayEncCoaches again, so
' every change rebuilds the whole view.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Enc_Coaches
#Region "Cached Stats"
    ''' <summary>
    ''' Order matters here: ShowEncCoaches reads glEncCoachSortNo, so SortEncCoaches must run first.
    ''' The menu is rebuilt from glEncCoachReport.ID, so the Year combo appears only when that ID is
    ''' 1.
    ''' </summary>
    Public Sub DisplayEncCoaches() 'works great
        glSeasonW.lblEncCoachesName.Content = glGlobal.Enc & " Coaches Standings"
        glSeasonW.lblEncCoachesName.FontSize = GetFontSize(20)
        SetHeader(glSeasonW.bdrEncCoaches, True, glSeasonW.imgEncCoachesLogo)

        glSeasonW.imgEncCoachesLogo.Tag = "260702"
        glSeasonW.imgEncCoachesLogo.Cursor = Cursors.Hand

        ' Besides the report buttons, this adds the coach and year combo boxes, whose selections
        ' feed back through glEncCoachReport.
        ShowEncCoachesMenu(glEncCoachReport.ID)


        'sort
        SortEncCoaches()
        'determine filters
        ShowEncCoaches()


        glSeasonW.g_EncCoaches_Header.Visibility = Visibility.Visible
        glSeasonW.g_EncCoachesdg.Visibility = Visibility.Visible

        ' Heights scale with the window. With ActualHeight 800, rows 0 and 2 get 20 each and row 1
        ' gets 600, so the grid height of 600 + 40 = 640 equals the three rows together.
        glSeasonW.g_EncCoachesdg.RowDefinitions(0).Height = New GridLength(glSeasonW.ActualHeight / 40)
        glSeasonW.g_EncCoachesdg.Height = glSeasonW.ActualHeight * 0.75 + glSeasonW.ActualHeight / 20
        glSeasonW.g_EncCoachesdg.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight / 40)

        glSeasonW.g_EncCoachesdg.RowDefinitions(0).Height = New GridLength(glSeasonW.ActualHeight / 40)
        glSeasonW.g_EncCoachesdg.RowDefinitions(1).Height = New GridLength(glSeasonW.ActualHeight * 0.75)

        ' The DataGrid takes the same 0.75 share as row 1, so it fills that row exactly.
        glSeasonW.dg_EncCoaches.Height = glSeasonW.ActualHeight * 0.75
    End Sub
    ''' <summary>
    ''' Rebuilds the two parallel arrays from scratch: glEncCoachSortNo(k) holds an index into
    ''' glEncCoachStats and glEncCoachSortCrit(k) holds its numeric sort key, both starting at k =
    ''' 1. If no row matches, both keep upper bound 0 and ShowEncCoaches adds no rows.
    ''' </summary>
    Public Sub SortEncCoaches()
        ReDim glEncCoachSortNo(0)
        ReDim glEncCoachSortCrit(0)

        Dim ok As Boolean
        'Filter Portion
        For i = 1 To glEncCoachStats.Count - 1
            With glEncCoachStats(i)
                ok = True
                'the reports display different things
                If glEncCoachReport.ID = 0 Then ok = (.Year = 0 And .Opp = 0 And .FID = 0 And .TID = 0)
                If glEncCoachReport.ID = 1 Then ok = (.Year > 0 And .FID = 0)
                'are there year filters
                If glEncCoachReport.Filter > 0 Then
                    If .CID <> glEncCoachReport.Filter Then ok = False
                End If
                ' The year filter applies only to report 1. Year is an index into glEncYear, the
                ' same number the Year combo's selected position gives, so 0 turns the filter off.
                If glEncCoachReport.Year > 0 And glEncCoachReport.ID = 1 Then
                    If .Year <> glEncCoachReport.Year Then ok = False
                End If

                If ok = True Then
                    ' Each kept row grows both arrays by one, so index k stays aligned between
                    ' them.
                    ReDim Preserve glEncCoachSortNo(UBound(glEncCoachSortNo) + 1)
                    ReDim Preserve glEncCoachSortCrit(UBound(glEncCoachSortCrit) + 1)
                    glEncCoachSortNo(UBound(glEncCoachSortNo)) = i
                    ' Sort codes 2 to 4 read Data(0) to Data(2), code 5 reads Data(20), and codes
                    ' 6 and 7 read Data(9) and Data(10). Codes with no case, including 0, 1 and
                    ' 20, get key 0; SortItEncCoaches orders codes 0, 1 and 20 by other fields.
                    Select Case glEncCoachReport.Sort
                        Case 2 To 4  'wins,loses,ties
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) = .Data(glEncCoachReport.Sort - 2)
                        Case 5  'pct
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) = .Data(20)
                        Case 6 To 7 'pf,pa
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) = .Data(glEncCoachReport.Sort + 3)
                        Case 8 To 9 'arnk,drank                          rnks are reversed 
                            ' SortItEncCoaches orders keys from high to low, so ranks are negated
                            ' to bring rank 1 first: ranks 1 and 5 become -1 and -5, and -1 sorts
                            ' ahead.
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) = -.Data(glEncCoachReport.Sort + 8)
                        Case 14 To 15
                            ' Sort 14 keys on PORecord(0) and then PORecord(1); sort 15 keys on
                            ' them the other way round. With PORecord(0) = 3 and PORecord(1) = 2,
                            ' the keys are 3002 and 2003. The second value must stay under 1000 or
                            ' it spills into the first.
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) = .PORecord(glEncCoachReport.Sort - 14) * 1000 + .PORecord(1 - (glEncCoachReport.Sort - 14))
                        Case 16 'po round
                            ' Sorts 16 to 19 weight four PlayoffPos entries by 10000, 1000, 100
                            ' and 1, so the first entry decides and the rest break ties. Sort 16
                            ' leads with PlayoffPos(0), the WC column in ShowEncCoaches. For
                            ' example, PlayoffPos(0) = 1, (1) = 1 and the others 0 give 10000 + 0
                            ' + 0 + 1 = 10001.
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) = .PlayoffPos(0) * 10000
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(3) * 1000
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(2) * 100
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(1)
                        Case 17 'po conf
                            ' Sort 17 leads with PlayoffPos(1), the Div column, followed by
                            ' PlayoffPos(3), (2) and (0).
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) = .PlayoffPos(1) * 10000
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(3) * 1000
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(2) * 100
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(0)
                        Case 18 'po div
                            ' Sort 18 leads with PlayoffPos(2), the Conf column, followed by (3),
                            ' (1) and (0).
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) = .PlayoffPos(2) * 10000
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(3) * 1000
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(1) * 100
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(0)
                        Case 19 'po power
                            ' Sort 19 leads with PlayoffPos(3), the Chmp column, followed by (2),
                            ' (1) and (0).
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) = .PlayoffPos(3) * 10000
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(2) * 1000
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(1) * 100
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) += .PlayoffPos(0)
                        Case Else
                            glEncCoachSortCrit(UBound(glEncCoachSortCrit)) = 0
                    End Select
                End If
            End With
        Next

        ' Ordering runs as a separate step once every kept row has its key.
        SortItEncCoaches()
    End Sub
    ''' <summary>
    ''' A bubble sort over positions 1 to UBound of glEncCoachSortNo. It swaps glEncCoachSortNo and
    ''' glEncCoachSortCrit together so keys stay with their rows, and it repeats full passes until
    ''' one pass makes no swap. With zero or one row the inner loop never runs and the Do exits
    ''' after one pass.
    ''' </summary>
    Public Sub SortItEncCoaches()
        'actual sort 
        Dim i As Integer
        Dim Temp As Single
        Dim Done As Boolean
        Dim ok As Boolean

        Do
            Done = True
            For i = 1 To UBound(glEncCoachSortNo) - 1
                ok = False
                'change here is sort
                Select Case glEncCoachReport.Sort
                    ' The name sort is ascending by sName and then by cName, looked up through
                    ' each row's CID in glEncCoaches.
                    Case 0 'name
                        If glEncCoaches(glEncCoachStats(glEncCoachSortNo(i)).CID).sName > glEncCoaches(glEncCoachStats(glEncCoachSortNo(i + 1)).CID).sName Then ok = True
                        If glEncCoaches(glEncCoachStats(glEncCoachSortNo(i)).CID).sName = glEncCoaches(glEncCoachStats(glEncCoachSortNo(i + 1)).CID).sName Then
                            If glEncCoaches(glEncCoachStats(glEncCoachSortNo(i)).CID).cName > glEncCoaches(glEncCoachStats(glEncCoachSortNo(i + 1)).CID).cName Then ok = True
                        End If
                    Case 1 'record
                        ' The record sort puts earlier years first. It compares the year values
                        ' held in glEncYear, not the indices stored in the rows. Equal years fall
                        ' back to the key, highest first.
                        If glEncYear(glEncCoachStats(glEncCoachSortNo(i)).Year).Year > glEncYear(glEncCoachStats(glEncCoachSortNo(i + 1)).Year).Year Then ok = True
                        If glEncYear(glEncCoachStats(glEncCoachSortNo(i)).Year).Year = glEncYear(glEncCoachStats(glEncCoachSortNo(i + 1)).Year).Year Then
                            If glEncCoachSortCrit(i) < glEncCoachSortCrit(i + 1) Then ok = True
                        End If
                    Case 20 ' po pos
                        Dim v1 As Integer
                        Dim v2 As Integer

                        ' The position sort builds a weighted value: PlayoffPos(3) times 1000,
                        ' plus (2) times 100, (1) times 10, and (0); higher values come first.
                        ' With PlayoffPos(0), (1) and (2) equal to 1 and (3) equal to 0, the value
                        ' is 0 + 100 + 10 + 1 = 111.
                        v1 = glEncCoachStats(glEncCoachSortNo(i)).PlayoffPos(3) * 1000
                        v2 = glEncCoachStats(glEncCoachSortNo(i + 1)).PlayoffPos(3) * 1000
                        v1 += glEncCoachStats(glEncCoachSortNo(i)).PlayoffPos(2) * 100
                        v1 += glEncCoachStats(glEncCoachSortNo(i)).PlayoffPos(1) * 10
                        v1 += glEncCoachStats(glEncCoachSortNo(i)).PlayoffPos(0)
                        v2 += glEncCoachStats(glEncCoachSortNo(i + 1)).PlayoffPos(2) * 100
                        v2 += glEncCoachStats(glEncCoachSortNo(i + 1)).PlayoffPos(1) * 10
                        v2 += glEncCoachStats(glEncCoachSortNo(i + 1)).PlayoffPos(0)
                        If v1 < v2 Then ok = True
                        ' Ties go to the earlier year, and then to POString in ascending string
                        ' order.
                        If v1 = v2 Then
                            If glEncYear(glEncCoachStats(glEncCoachSortNo(i)).Year).Year > glEncYear(glEncCoachStats(glEncCoachSortNo(i + 1)).Year).Year Then ok = True
                            If glEncYear(glEncCoachStats(glEncCoachSortNo(i)).Year).Year = glEncYear(glEncCoachStats(glEncCoachSortNo(i + 1)).Year).Year Then
                                If glEncCoachStats(glEncCoachSortNo(i)).POString > glEncCoachStats(glEncCoachSortNo(i + 1)).POString Then ok = True
                            End If
                        End If
                    Case Else
                        ' Every other code is ordered by key, highest first; for codes 8 and 9
                        ' that means the lowest rank first, because of the negation.
                        If glEncCoachSortCrit(i) < glEncCoachSortCrit(i + 1) Then ok = True
                End Select
                ' The comparisons are strict, so equal keys never swap and rows with equal keys
                ' keep the order SortEncCoaches gave them.
                If ok = True Then
                    Temp = glEncCoachSortNo(i)
                    glEncCoachSortNo(i) = glEncCoachSortNo(i + 1)
                    glEncCoachSortNo(i + 1) = Temp
                    Temp = glEncCoachSortCrit(i)
                    glEncCoachSortCrit(i) = glEncCoachSortCrit(i + 1)
                    glEncCoachSortCrit(i + 1) = Temp
                    Done = False
                End If
            Next
        Loop Until Done = True

        Dim e1 As Integer
        Dim e2 As Integer

        ' For sort 20, a second pass reorders only neighbours whose PlayoffPos(3) are both 1,
        ' earliest year first. The first pass weights PlayoffPos(3) by 1000, so those rows form
        ' one block when the lower positions sum to less than 1000. This pass therefore puts that
        ' block in year order, whatever its other positions are.
        If glEncCoachReport.Sort = 20 Then
            Do
                Done = True
                For i = 1 To UBound(glEncCoachSortNo) - 1
                    ok = False
                    e1 = glEncCoachStats(glEncCoachSortNo(i)).PlayoffPos(3)
                    e2 = glEncCoachStats(glEncCoachSortNo(i + 1)).PlayoffPos(3)
                    If e1 = 1 And e2 = 1 Then
                        If glEncYear(glEncCoachStats(glEncCoachSortNo(i)).Year).Year > glEncYear(glEncCoachStats(glEncCoachSortNo(i + 1)).Year).Year Then ok = True
                    End If
                    If ok = True Then
                        Temp = glEncCoachSortNo(i)
                        glEncCoachSortNo(i) = glEncCoachSortNo(i + 1)
                        glEncCoachSortNo(i + 1) = Temp
                        Temp = glEncCoachSortCrit(i)
                        glEncCoachSortCrit(i) = glEncCoachSortCrit(i + 1)
                        glEncCoachSortCrit(i + 1) = Temp
                        Done = False
                    End If
                Next
            Loop Until Done = True
        End If

    End Sub
    ''' <summary>
    ''' Clears stk_EncCoaches_menu, adds one button per report name with the button at Index marked
    ''' as selected, and then appends the combos. The split gives position 0 to Overall and 1 to
    ''' Year by Year, the same values of glEncCoachReport.ID that SortEncCoaches and ShowEncCoaches
    ''' test.
    ''' </summary>
    Public Sub ShowEncCoachesMenu(ByVal Index As Integer)
        Dim s As String
        Dim sp() As String
        Dim X As Integer
        Dim iWidth As Integer

        glSeasonW.stk_EncCoaches_menu.Children.Clear()

        s = ""
        iWidth = 0
        s = "Overall:Year by Year"
        iWidth = glSeasonW.ActualWidth / 15

        sp = Split(s, ":")
        For X = 0 To UBound(sp)
            ' Each button receives its position as text, the form EncCoachesMenu_Click turns back
            ' into a number with Val.
            glSeasonW.stk_EncCoaches_menu.Children.Add(MenuBorder(Format(X), sp(X), X = Index, "ENCCOACH", iWidth))
        Next

        Dim tw As Single
        tw = 0
        ' The panel width is the sum of twelve column shares: one of width/12, seven of width/25
        ' and four of width/20. With ActualWidth 1500 that is 125 + 420 + 300 = 845.
        For i = 0 To 11
            Select Case i
                Case 0
                    tw += glSeasonW.ActualWidth / 12
                Case 1 To 7
                    tw += glSeasonW.ActualWidth / 25
                Case Else
                    tw += glSeasonW.ActualWidth / 20
            End Select
        Next

        glSeasonW.stk_EncCoaches_menu.Width = tw
        glSeasonW.stk_EncCoaches_menu.HorizontalAlignment = HorizontalAlignment.Left
        glSeasonW.stk_EncCoaches_menu.Margin = New Thickness(0, GetThickness(5), 0, 0)

        ShowEncCoachesCombos(Index)
    End Sub
    ''' <summary>
    ''' Adds the coach combo every time and the year combo only for report 1. In the coach combo,
    ''' position i stands for glEncCoachSort(i); in the year combo, position i stands for
    ''' glEncYear(i). Position 0 means all in both, and the click handlers rely on this mapping.
    ''' </summary>
    Public Sub ShowEncCoachesCombos(ByVal Index As Integer)
        Dim myComboBox As ComboBox = New ComboBox
        Dim myComboBoxItem As ComboBoxItem

        myComboBox = GetNewComboBox()
        myComboBox.Background = New SolidColorBrush(glSkin.Back_L)
        myComboBox.Margin = New Thickness(2)
        myComboBox.FontSize = GetFontSize(14)
        myComboBox.Foreground = Brushes.Black
        myComboBoxItem = New ComboBoxItem
        myComboBox.MinWidth = glSeasonW.ActualWidth / 10

        myComboBox = GetNewComboBox()
        myComboBox.Background = New SolidColorBrush(glSkin.Back_L)
        myComboBox.Margin = New Thickness(2)
        myComboBox.FontSize = GetFontSize(14)
        myComboBox.Foreground = Brushes.Black
        myComboBoxItem = New ComboBoxItem
        myComboBox.MinWidth = glSeasonW.ActualWidth / 10
        myComboBox.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75

        myComboBoxItem = New ComboBoxItem
        myComboBoxItem.FontSize = GetFontSize(14)
        myComboBoxItem.Margin = New Thickness(1, 1, 1, 1)
        myComboBoxItem.Background = New SolidColorBrush(glSkin.Back_VD)

        myComboBoxItem.Content = "All Coaches"
        myComboBox.Tag = "0"
        myComboBox.Items.Add(myComboBoxItem)
        ' Position 0 is selected first; the loop below moves the selection to the coach that
        ' matches the current Filter, if one does.
        myComboBox.SelectedIndex = 0
        For i = 1 To glEncCoaches.Count - 1
            myComboBoxItem = New ComboBoxItem
            myComboBoxItem.FontSize = GetFontSize(14)
            myComboBoxItem.Margin = New Thickness(1, 1, 1, 1)
            myComboBoxItem.Background = New SolidColorBrush(glSkin.Back_VD)
            ' Coaches are listed in glEncCoachSort order, which is why a position maps back
            ' through glEncCoachSort.
            myComboBoxItem.Content = glEncCoaches(glEncCoachSort(i)).cName & " " & glEncCoaches(glEncCoachSort(i)).sName
            myComboBox.Tag = glEncCoachSort(i)
            myComboBox.Items.Add(myComboBoxItem)
            If glEncCoachSort(i) = glEncCoachReport.Filter Then
                myComboBox.SelectedIndex = i
            End If
        Next
        ' The handler is attached only after SelectedIndex is set, so filling the list does not
        ' fire it and start another DisplayEncCoaches.
        AddHandler myComboBox.SelectionChanged, AddressOf EncCoachFilter_Click
        glSeasonW.stk_EncCoaches_menu.Children.Add(myComboBox)

        ' Index 1 is the Year by Year report, the only one that SortEncCoaches filters by year.
        If Index = 1 Then
            myComboBox = New ComboBox
            myComboBox = GetNewComboBox()
            myComboBox.Background = New SolidColorBrush(glSkin.Back_L)
            myComboBox.Margin = New Thickness(2)
            myComboBox.FontSize = GetFontSize(14)
            myComboBox.Foreground = Brushes.Black
            myComboBoxItem = New ComboBoxItem
            myComboBox.MinWidth = glSeasonW.ActualWidth / 10

            myComboBox = GetNewComboBox()
            myComboBox.Background = New SolidColorBrush(glSkin.Back_L)
            myComboBox.Margin = New Thickness(2)
            myComboBox.FontSize = GetFontSize(14)
            myComboBox.Foreground = Brushes.Black
            myComboBoxItem = New ComboBoxItem
            myComboBox.MinWidth = glSeasonW.ActualWidth / 10
            myComboBox.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75

            myComboBoxItem = New ComboBoxItem
            myComboBoxItem.FontSize = GetFontSize(14)
            myComboBoxItem.Margin = New Thickness(1, 1, 1, 1)
            myComboBoxItem.Background = New SolidColorBrush(glSkin.Back_VD)

            myComboBoxItem.Content = "All Years"
            myComboBox.Tag = "0"
            myComboBox.Items.Add(myComboBoxItem)
            myComboBox.SelectedIndex = 0
            For i = 1 To glEncYear.Count - 1
                myComboBoxItem = New ComboBoxItem
                myComboBoxItem.FontSize = GetFontSize(14)
                myComboBoxItem.Margin = New Thickness(1, 1, 1, 1)
                myComboBoxItem.Background = New SolidColorBrush(glSkin.Back_VD)
                ' Each item shows the year value, but the number stored in glEncCoachReport.Year
                ' is the position, which is the glEncYear index.
                myComboBoxItem.Content = glEncYear(i).Year
                myComboBox.Tag = i
                myComboBox.Items.Add(myComboBoxItem)
                If i = glEncCoachReport.Year Then
                    myComboBox.SelectedIndex = i
                End If
            Next
            AddHandler myComboBox.SelectionChanged, AddressOf EncCoachYear_Click
            glSeasonW.stk_EncCoaches_menu.Children.Add(myComboBox)

        End If


    End Sub

    ''' <summary>
    ''' Maps the selected position back to a coach id through glEncCoachSort, the same order the
    ''' combo was filled in, and then rebuilds the whole view. Position 0 yields glEncCoachSort(0),
    ''' and SortEncCoaches applies the coach filter only when Filter is above 0.
    ''' </summary>
    Public Sub EncCoachFilter_Click(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim s As String
        s = CType(sender, FrameworkElement).Tag
        e.Handled = True
        ' SelectedIndex is -1 when the selection is cleared, which would be an invalid array
        ' index.
        If sender.selectedindex < 0 Then Exit Sub
        glEncCoachReport.Filter = glEncCoachSort(sender.selectedindex)
        ' The rebuild clears the menu panel and adds a new combo, so this sender is not used again
        ' afterwards.
        DisplayEncCoaches()
    End Sub
    Public Sub EncCoachYear_Click(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim s As String
        s = CType(sender, FrameworkElement).Tag
        e.Handled = True
        If sender.selectedindex < 0 Then Exit Sub
        ' The position is the glEncYear index itself, so position 0 (All Years) turns the year
        ' filter off.
        glEncCoachReport.Year = sender.selectedindex
        DisplayEncCoaches()
    End Sub

    ''' <summary>
    ''' Switches the report to the one named by the clicked item's Tag and rebuilds under a wait
    ''' cursor. Filter and Year carry over, though Year takes effect only in report 1.
    ''' </summary>
    Public Sub EncCoachesMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim index As Integer
        e.Handled = True
        index = Val(CType(sender, FrameworkElement).Tag)
        glEncCoachReport.ID = index
        Mouse.OverrideCursor = Cursors.Wait
        DisplayEncCoaches()
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' Renders the rows listed in glEncCoachSortNo, in that order, into dg_EncCoaches through a
    ''' DataTable of 21 columns whose positions match the 21 headers in sp. Each row is first joined
    ''' into one string delimited by "[" and then split back into cells, so no field may contain
    ''' "[".
    ''' </summary>
    Public Sub ShowEncCoaches() 'Agg 10
        Dim Cols As Integer 'total number

        'show all the coach stats
        Dim i As Integer
        Dim Line As String
        Dim CoachStats As c_EncCoachStats

        'set up our datatables
        Dim dtStats As DataTable = New DataTable("Stats")
        Dim dcName As DataColumn = New DataColumn

        Dim sp() As String
        ' Headers by column position: 0 is Name and 1 is Year; 2 to 9 hold the record and the
        ' ranks; 10 to 13 are padded blank columns; 14 and 15 are playoff wins and losses; 16 to
        ' 19 are playoff positions; 20 is the playoff summary string.
        sp = Split("Name*Year*W*L*T*Pct*PF*PA*ORnk*DRnk*  Passing*  Rushing*  Receiving*  Coach*POW*POL*WC*Div*Conf*Chmp*  Playoff", "*")

        ' Form(k) holds the StringFormat for column k. Form(0) and Form(1) are never set, so Name
        ' and Year bind without a format.
        Dim Form(20) As String
        For Cols = 0 To 20
            dcName = New DataColumn
            Select Case Cols
                ' The text columns are Name, the four blank padding columns and the playoff
                ' summary. All other columns take Single, so the grid formats them as numbers.
                Case 0, 10 To 13, 20
                    dcName.DataType = System.Type.GetType("System.String")
                Case Else
                    dcName.DataType = System.Type.GetType("System.Single")
            End Select
            dtStats.Columns.Add(dcName)
        Next
        ' Cols is now 21, and it drives the column loop below.
        Cols = dtStats.Columns.Count

        Dim Data As String

        Dim myDataRow As DataRow
        Data = ""
        For i = 1 To UBound(glEncCoachSortNo)
            CoachStats = glEncCoachStats(glEncCoachSortNo(i))
            Line = fGetEncCoachName(CoachStats.CID)

            Data = Line
            ' Rows outside report 1 get year 0 in column 1, and report 0 hides that column anyway.
            If glEncCoachReport.ID = 1 Then
                Data = Data & "[" & Format(glEncYear(CoachStats.Year).Year)
            Else
                Data = Data & "[0"
            End If

            ' j runs from 1 to 19 and fills column j + 1, reading the same Data slots that
            ' SortEncCoaches uses for the matching sort codes.
            For j = 1 To 19
                Select Case j
                    Case 1 To 3
                        Line = Format(CoachStats.Data(j - 1))
                        Form(j + 1) = "#,###,##0"
                    Case 4
                        ' Data(20) is divided by 100 and rounded to three places; for example,
                        ' 62.5 becomes 0.625, which the #,###,##0.000 format shows as 0.625.
                        Line = Format(Math.Round(CoachStats.Data(20) / 100, 3))
                        Form(j + 1) = "#,###,##0.000"

                    Case 5 To 6
                        Line = Format(CoachStats.Data(j + 4))
                        Form(j + 1) = "#,###,##0"
                    Case 7 To 8
                        ' ORnk and DRnk come from Data(16) and Data(17), not negated here.
                        Line = Format(CoachStats.Data(j + 9))
                        Form(j + 1) = "#,###,##0"
                    Case 9 To 11
                        ' Columns 10 to 13 get two spaces, which fits their string type.
                        Line = "  "
                        Form(j + 1) = ""
                    Case 12
                        Line = "  "
                        Form(j + 1) = ""
                    Case 13 To 14
                        Line = Format(CoachStats.PORecord(j - 13))
                        Form(j + 1) = "#,###,##0"
                    Case 15 To 18
                        ' PlayoffPos(0) to PlayoffPos(3) fill columns 16 to 19, WC through Chmp.
                        Line = Format(CoachStats.PlayoffPos(j - 15))
                        Form(j + 1) = "#,###,##0"
                    Case 19
                        Line = CoachStats.POString
                        Form(j + 1) = ""
                End Select
                Data = Data & "[" & Line
            Next

            myDataRow = dtStats.NewRow()
            'split the data
            Dim DataRow() As String
            ' Splitting yields 21 pieces (the name, the year and 19 values), one for each
            ' DataTable column; the Single columns convert the formatted numbers when assigned.
            DataRow = Split(Data, "[")
            For j = 0 To UBound(DataRow)
                myDataRow(j) = DataRow(j)
            Next
            dtStats.Rows.Add(myDataRow)

            CoachStats = Nothing
        Next

        Dim myGrid As Grid

        Dim l As Integer
        Dim cs As Integer

        Dim myDataGrid As DataGrid
        myDataGrid = glSeasonW.dg_EncCoaches
        myDataGrid.Columns.Clear()

        Dim iFontSize As Integer
        iFontSize = 15

        myDataGrid.SnapsToDevicePixels = True

        ' set attributes on the DataGrid
        Dim dataGridTextColumn As New DataGridTextColumn
        myDataGrid.CellStyle = myDataGrid.FindResource("CellStyle")

        ' bind the first DataGridTextColumn explicitly
        Dim A As Integer

        Dim myBrush As SolidColorBrush
        myBrush = Brushes.Black

        myGrid = glSeasonW.g_EncCoach_header
        SetGrid(myGrid, 1, Cols + 1, glSeasonW.ActualHeight / 40, "1111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111")
        glSeasonW.g_EncCoach_header.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 10)

        ' l and cs divide ActualWidth: the name column takes width/10 and the narrow stat columns
        ' width/35. With ActualWidth 1400 those are 140 and 40.
        l = 10
        cs = 35


        ' Width, styles and visibility depend on column position and report. Year, PF, PA and
        ' Playoff are hidden in report 0, and WC through Chmp are hidden in report 1. ORnk, DRnk
        ' and columns 10 to 13 are always hidden, but they stay in the grid.
        For A = 0 To Cols - 1
            dataGridTextColumn = New DataGridTextColumn
            dataGridTextColumn.Header = sp(A) & " "
            Select Case A
                Case 0
                    dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderLeftEncCoach")
                    dataGridTextColumn.Width = glSeasonW.ActualWidth / l
                    dataGridTextColumn.CellStyle = myDataGrid.FindResource("CellStyleSLink")
                Case 1
                    If glEncCoachReport.ID = 0 Then
                        glSeasonW.g_EncCoach_header.ColumnDefinitions(A).Width = New System.Windows.GridLength(glSeasonW.ActualWidth / cs)
                        dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderRightEncCoach")
                        dataGridTextColumn.Width = glSeasonW.ActualWidth / cs
                        dataGridTextColumn.CellStyle = myDataGrid.FindResource("RightCellStyle")

                        dataGridTextColumn.Visibility = Visibility.Hidden
                    Else
                        glSeasonW.g_EncCoach_header.ColumnDefinitions(A).Width = New System.Windows.GridLength(glSeasonW.ActualWidth / cs)
                        dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderRightEncCoach")
                        dataGridTextColumn.Width = glSeasonW.ActualWidth / cs
                        dataGridTextColumn.CellStyle = myDataGrid.FindResource("RightCellStyle")
                        dataGridTextColumn.Visibility = Visibility.Visible

                    End If
                Case 6 To 7
                    If glEncCoachReport.ID = 0 Then
                        glSeasonW.g_EncCoach_header.ColumnDefinitions(A).Width = New System.Windows.GridLength(glSeasonW.ActualWidth / cs)
                        dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderRightEncCoach")
                        dataGridTextColumn.Width = glSeasonW.ActualWidth / cs
                        dataGridTextColumn.CellStyle = myDataGrid.FindResource("RightCellStyle")
                        dataGridTextColumn.Visibility = Visibility.Hidden
                    Else
                        glSeasonW.g_EncCoach_header.ColumnDefinitions(A).Width = New System.Windows.GridLength(glSeasonW.ActualWidth / cs)
                        dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderRightEncCoach")
                        dataGridTextColumn.Width = glSeasonW.ActualWidth / cs
                        dataGridTextColumn.CellStyle = myDataGrid.FindResource("RightCellStyle")
                        dataGridTextColumn.Visibility = Visibility.Visible
                    End If
                Case 8 To 9
                    glSeasonW.g_EncCoach_header.ColumnDefinitions(A).Width = New System.Windows.GridLength(glSeasonW.ActualWidth / cs)
                    dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderRightEncCoach")
                    dataGridTextColumn.Width = glSeasonW.ActualWidth / cs
                    dataGridTextColumn.CellStyle = myDataGrid.FindResource("RightCellStyle")

                    dataGridTextColumn.Visibility = Visibility.Hidden
                Case 10 To 13
                    dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderLeftEncCoach")
                    dataGridTextColumn.Width = glSeasonW.ActualWidth / l
                    dataGridTextColumn.CellStyle = myDataGrid.FindResource("CellStyleSLink")
                    dataGridTextColumn.Visibility = Visibility.Hidden
                Case 16 To 19
                    If glEncCoachReport.ID = 1 Then
                        glSeasonW.g_EncCoach_header.ColumnDefinitions(A).Width = New System.Windows.GridLength(glSeasonW.ActualWidth / cs)
                        dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderRightEncCoach")
                        dataGridTextColumn.Width = glSeasonW.ActualWidth / cs
                        dataGridTextColumn.CellStyle = myDataGrid.FindResource("RightCellStyle")
                        dataGridTextColumn.Visibility = Visibility.Hidden
                    Else
                        glSeasonW.g_EncCoach_header.ColumnDefinitions(A).Width = New System.Windows.GridLength(glSeasonW.ActualWidth / cs)
                        dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderRightEncCoach")
                        dataGridTextColumn.Width = glSeasonW.ActualWidth / cs
                        dataGridTextColumn.CellStyle = myDataGrid.FindResource("RightCellStyle")
                        dataGridTextColumn.Visibility = Visibility.Visible
                    End If
                Case 20
                    If glEncCoachReport.ID = 0 Then
                        dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderLeftEncCoach")
                        dataGridTextColumn.Width = glSeasonW.ActualWidth / 8
                        dataGridTextColumn.CellStyle = myDataGrid.FindResource("CellStyleS")
                        dataGridTextColumn.Visibility = Visibility.Hidden
                    Else
                        dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderLeftEncCoach")
                        dataGridTextColumn.Width = glSeasonW.ActualWidth / 8
                        dataGridTextColumn.CellStyle = myDataGrid.FindResource("CellStyleS")
                        dataGridTextColumn.Visibility = Visibility.Visible
                    End If
                ' W, L, T, Pct, POW and POL fall through to here at width/30.
                Case Else
                    glSeasonW.g_EncCoach_header.ColumnDefinitions(A).Width = New System.Windows.GridLength(glSeasonW.ActualWidth / 30)
                    dataGridTextColumn.HeaderStyle = myDataGrid.FindResource("ColumnHeaderRightEncCoach")
                    dataGridTextColumn.Width = glSeasonW.ActualWidth / 30
                    dataGridTextColumn.CellStyle = myDataGrid.FindResource("RightCellStyle")
            End Select

            Dim myBinding As System.Windows.Data.Binding
            ' The columns were added without names, so the DataTable named them itself; binding to
            ' that name ties grid column A to table column A.
            myBinding = New System.Windows.Data.Binding(dtStats.Columns(A).ColumnName)
            dataGridTextColumn.Binding = myBinding
            dataGridTextColumn.FontSize = GetFontSize(iFontSize)
            dataGridTextColumn.Binding.StringFormat = Form(A)
            myDataGrid.Columns.Add(dataGridTextColumn)

        Next

        myDataGrid.DataContext = dtStats
        ' RowStyle is looked up starting from dg_Encstand's resources, not this grid's.
        myDataGrid.RowStyle = glSeasonW.dg_Encstand.FindResource("UnRealRow")

        myDataGrid.Style = myDataGrid.FindResource("DefaultDataGrid")
        myDataGrid.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
        myDataGrid.FontSize = GetFontSize(iFontSize)
        myDataGrid.HeadersVisibility = DataGridHeadersVisibility.Column

        ' Scrolling to the last row, forcing a layout pass and then scrolling to the first row
        ' leaves the new data shown from the top.
        If myDataGrid.Items.Count > 0 Then
            myDataGrid.ScrollIntoView(myDataGrid.Items(myDataGrid.Items.Count - 1))
        End If
        myDataGrid.UpdateLayout()
        If myDataGrid.Items.Count > 0 Then
            myDataGrid.ScrollIntoView(myDataGrid.Items(0))
        End If
        myDataGrid.Visibility = Windows.Visibility.Visible
        myDataGrid = Nothing

    End Sub
    ''' <summary>
    ''' Opens the coach screen for the stats row at iStand. iStand is an index straight into
    ''' glEncCoachStats, not a position in glEncCoachSortNo. The coach id goes into glGlobal.Coach
    ''' before the screen calls that follow.
    ''' </summary>
    Public Sub EncCoaches_Click(ByVal iStand As Long, ByVal iCol As Integer)
        Dim CoachStats As c_EncCoachStats
        CoachStats = glEncCoachStats(iStand)

        glGlobal.Coach = CoachStats.CID
        AddEncCoachScreenCombo()
        DisplayEncCoachScreen(1)
        HideShow(30)

        CoachStats = Nothing

    End Sub
#End Region
End Module
