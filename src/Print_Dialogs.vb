' Builds the modal printer dialog and runs the print job chosen from it. QueryPrintScorecard dims
' the screen, fills a grid with a printer list and Print and Cancel buttons, and keeps the window
' in msg. Print_Button closes msg and uses the button's numeric Tag to pick which PrintDocument
' subclass to print. DefaultPrinter_Changed writes each selection into glUserOpt.DefaultPrinter,
' which c_PrintBracket reads when printing begins.
Imports System.Windows
Imports System.Windows.Controls

Module Print_Dialogs

Private msg As w_message

''' <summary>
''' Tag becomes the Print button's tag and so selects the case Print_Button runs; the Cancel
''' button's tag of 1 is the cancel case.
''' </summary>
Sub QueryPrintScorecard(ByVal Tag As String)
    msg = New w_message
    With msg
        .Owner = glSeasonW
        .WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner
        .SizeToContent = Windows.SizeToContent.Height
        .bdr_message.Child = Nothing
        Call SetMsgFormat(msg)
        .Width = glSeasonW.ActualWidth / 3
        .Height = glSeasonW.ActualHeight / 28 * 6

        Dim grid As New Windows.Controls.Grid
        .bdr_message.Child = grid

        ' Creates five equal rows: the label is in row 0, the printer list in row 1 and the
        ' buttons in row 3, with rows 2 and 4 left as spacing.
        For i = 1 To 5
            Dim FR As New Windows.Controls.RowDefinition
            FR.Height = New GridLength(glSeasonW.ActualHeight / 35)
            grid.RowDefinitions.Add(FR)
        Next

        Call AddGridTB(grid, "Set Printer", glGlobal.hbrush, 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        Dim p As New c_PrintBoxscore
        p.GetPrintList()
        Dim CB As Windows.Controls.ComboBox = GetNewComboBox()
        Dim CBX As Integer = 0
        With CB
            .FontSize = GetFontSize(14, False)
            For i = 0 To UBound(glPrintList)
                Dim CBI As New Windows.Controls.ComboBoxItem

                ' Item 0 is a hidden placeholder, so glPrintList(0) is never offered. CBX stays 0,
                ' selecting the placeholder, when no listed printer matches the saved default.
                If i = 0 Then
                    CBI.Content = "Select Printer"
                    CBI.Tag = "0"
                    CBI.Visibility = Windows.Visibility.Collapsed
                Else
                    CBI.Content = glPrintList(i)
                    CBI.Tag = glPrintList(i)
                End If
                .Items.Add(CBI)
                If glPrintList(i) = glUserOpt.DefaultPrinter Then CBX = i
            Next
            .Margin = New Thickness(2)
            .IsEnabled = True
            AddHandler CB.SelectionChanged, AddressOf DefaultPrinter_Changed
            Windows.Controls.Grid.SetRow(CB, 1)
            grid.Children.Add(CB)

            .HorizontalAlignment = HorizontalAlignment.Stretch
            ' The handler is attached before this assignment, so it raises SelectionChanged and
            ' stores the selected item's Tag as the default printer at once.
            .SelectedIndex = CBX
        End With

        Dim SP As New Windows.Controls.StackPanel
        Windows.Controls.Grid.SetRow(SP, 3)
        SP.Orientation = Controls.Orientation.Horizontal
        SP.HorizontalAlignment = Windows.HorizontalAlignment.Center
        grid.Children.Add(SP)

        SP.Children.Add(AddButton("Print", Tag, -1000, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 20, 1, False, False, False, False, 1, ""))
        SP.Children.Add(AddButton("Cancel", "1", -1000, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 20, 1, False, False, False, False, 1, ""))

    End With
    ' DimScreen pairs with BrightScreen in the cancel case, and ShowDialog blocks until msg is
    ' closed.
    DimScreen()
    msg.Owner = glSeasonW
    msg.ShowDialog()
End Sub

Sub Print_Button(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
    Dim Tag As Integer
    Tag = Val(DirectCast(sender, FrameworkElement).Tag)
    ' msg is closed before printing so the dialog is gone while the job runs. Each print case
    ' shows a wait message around Print, which returns only after every page has been drawn.
    msg.Close()
    Select Case Tag
        Case 0 'Boxscore
            ShowDisplayMessage("Printing", "Please Wait...", "")

            Dim ccp As New c_PrintBoxscoreSummary
            ccp.Print()

            CloseDisplayMessage()
        Case 1 'Cancel
            BrightScreen()
        Case 2 'Scorecard
            ShowDisplayMessage("Printing", "Please Wait...", "")

            Dim d As New c_PrintSS
            d.Print()

            CloseDisplayMessage()
        Case 3 'Record Book
            ShowDisplayMessage("Printing", "Please Wait...", "")

            Dim cWS As New c_PrintWeeklySummary
            cWS.Print()

            CloseDisplayMessage()
        Case 4 'Standings
            ShowDisplayMessage("Printing", "Please Wait...", "")

            Dim ccp As New c_PrintStandings
            ccp.Print()

            CloseDisplayMessage()
        Case 5 'Bracket
            ShowDisplayMessage("Printing", "Please Wait...", "")

            Dim ccp As New c_PrintBracket
            ccp.Print()

            CloseDisplayMessage()
        Case 6 'Roster
            ShowDisplayMessage("Printing", "Please Wait...", "")

            Dim ccp As New c_PrintRoster
            ccp.Print()

            CloseDisplayMessage()

    End Select

End Sub

Sub DefaultPrinter_Changed(ByVal sender As Object, _
     ByVal e As SelectionChangedEventArgs)
    'Update global UserOptions
    With DirectCast(sender.Items(sender.SelectedIndex), Controls.ComboBoxItem)
        ' Tag holds the printer name for listed printers and "0" for the placeholder.
        glUserOpt.DefaultPrinter = .Tag
    End With

End Sub

End Module
