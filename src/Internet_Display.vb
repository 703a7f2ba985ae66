' Builds the internet-session panels inside the main window's bdr_Internet border and feeds their
' clicks and edits into the shared glInternet object. Display_Server and Display_Client each
' create a fresh c_Internet on port 32158. Each lays out a form whose text boxes are told apart by
' Tag, so one TextChanged handler per form can copy edits into glInternet. Internet_Click
' dispatches buttons by tag to listen, connect, cancel, stop, chat or store a contact, swapping
' the border's content for the Display_Listen, Display_Connecting or ShowChat panel. Module-level
' fields hold controls that later handlers write to, so ShowChat must run before AddToChat or
' Internet_SendChat, and Display_Client before Contact_Change.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Internet_Display
    ''' <summary>
    ''' Contact list reread from data\contacts.s10 under glUserPath each time Display_Client runs.
    ''' Contact_Change indexes it one below the combo index, because the combo starts with a prompt
    ''' item.
    ''' </summary>
    Private Contacts As New ObjectModel.Collection(Of c_Contacts)
    ''' <summary>
    ''' Chat line container created by ShowChat. AddToChat appends to whatever panel it last pointed
    ''' at.
    ''' </summary>
    Private stk_Chat As StackPanel
    ''' <summary>
    ''' Chat input box created by ShowChat. Internet_SendChat clears it after sending the typed
    ''' text.
    ''' </summary>
    Private txtChat As TextBox
    ''' <summary>
    ''' Third text box of the client form. Contact_Change writes a contact's IP into it, which in
    ''' turn fires Internet_Client_Change.
    ''' </summary>
    Private IPTB As TextBox
    ''' <summary>
    ''' Dialog for storing a contact. ShowAddContact replaces it on each call and ContactAdd_Click
    ''' closes it.
    ''' </summary>
    Dim msg As New w_message
    ''' <summary>
    ''' Contact being built in the add dialog. Its Name follows the dialog's text box and its IP is
    ''' fixed when the dialog opens.
    ''' </summary>
    Private mContact As c_Contacts
    ''' <summary>
    ''' Last IP typed or filled from a contact in the client form. Being module-level, it survives
    ''' between Display_Client calls and prefills the IP box. It stays Nothing until the first edit.
    ''' </summary>
    Private mLastIP As String
    ''' <summary>
    ''' Resets the shared border before a form is built: it drops the previous content and reapplies
    ''' the skin brush, an 80% opaque background and the scaled thickness.
    ''' </summary>
    Public Sub SetInternetBorder()
        With glSeasonW.bdr_Internet
            .Child = Nothing
            .BorderBrush = glGlobal.fBrush
            .Background = New SolidColorBrush(glSkin.Back_D)
            .Background.Opacity = 0.8
            .BorderThickness = New Thickness(GetThickness(3))
        End With
    End Sub
    Public Sub Display_Server()
        StopSlideShow()
        glInternet = New c_Internet
        glInternet.Port = 32158
        ' Called before glInternet.EP is read below to decide whether an address picker is shown.
        GetEPCollection()
        Dim RowsUsed As Integer = 8
        glInternet.IPAddress = GetIP()
        SetInternetBorder()
        With glSeasonW.bdr_Internet
            .Width = glSeasonW.ActualWidth / 3
            ' Each row is a 28th of the window height, and two extra rows' worth pad the border;
            ' an 840-pixel-high window gives 30-pixel rows and a 300-pixel border.
            .Height = glSeasonW.ActualHeight / 28 * (RowsUsed + 2)
            Dim wGrid As New Grid
            wGrid.Margin = New Thickness(GetThickness(10))
            .Child = wGrid
            For i = 1 To RowsUsed
                Dim newRowDef As New RowDefinition
                newRowDef.Height = New GridLength(glSeasonW.ActualHeight / 28)
                wGrid.RowDefinitions.Add(newRowDef)
            Next
            wGrid.ColumnDefinitions.Add(New ColumnDefinition)
            wGrid.ColumnDefinitions.Add(New ColumnDefinition)
            AddGridTB(wGrid, "Host Internet Session", glGlobal.hbrush, 0, 0, "CB", 18, 1, 2, "", "", 0, 0, 0)
            AddGridTB(wGrid, "IP Address: " & glInternet.IPAddress, glGlobal.fBrush, 1, 0, "CB", 16, 1, 2, "", "", 0, 0, 0)
            AddGridTB(wGrid, "First Name", glGlobal.fBrush, 2, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(wGrid, "Surname", glGlobal.fBrush, 3, 0, "L", 17, 1, 1, "", "", 0, 0, 0)
            AddGridTB(wGrid, "Port", glGlobal.fBrush, 4, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
            glInternet.ServersName = glUserOpt.CoachS
            glInternet.ServercName = glUserOpt.CoachC
            ' Boxes get Tag 1 and 2 and go in rows 2 and 3 beside First Name and Surname.
            ' Internet_Host_Change picks the field by tag, so tag 1 must stay the first name
            ' (ServercName).
            For i = 1 To 2
                Dim nTB As TextBox = GetTextBox()
                nTB.HorizontalAlignment = HorizontalAlignment.Center
                nTB.Width = glSeasonW.ActualWidth / 8
                Select Case i
                    Case 1 : nTB.Text = glInternet.ServercName
                    Case 2 : nTB.Text = glInternet.ServersName
                    Case 3 : nTB.Text = glInternet.Port
                End Select
                nTB.Tag = i
                Grid.SetRow(nTB, 1 + i)
                Grid.SetColumn(nTB, 1)
                wGrid.Children.Add(nTB)
                AddHandler nTB.TextChanged, AddressOf Internet_Host_Change
            Next
            ' The port is a fixed label, not an editable box, so this form always offers 32158.
            AddGridTB(wGrid, glInternet.Port, glGlobal.fBrush, 4, 1, "C", 16, 1, 1, "", "", 0, 0, 0)

            ' A picker appears only when EP does not hold exactly one endpoint; with exactly one,
            ' EPNo is not set here.
            If glInternet.EP.Count = 1 Then
            Else
                AddGridTB(wGrid, "Internal IP", glGlobal.fBrush, 5, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
                Dim ddleIP As ComboBox = GetNewComboBox()
                ddleIP.Background = New SolidColorBrush(glSkin.Back_L)
                ddleIP.Margin = New Thickness(2)
                ddleIP.FontSize = GetFontSize(16, False)
                ddleIP.Foreground = Brushes.Black
                ddleIP.MinWidth = glSeasonW.ActualWidth / 10
                ' Items are added in EP order, so the combo index equals the EP index that
                ' IP_Change stores in EPNo.
                For i = 0 To glInternet.EP.Count - 1
                    Dim CBI As New ComboBoxItem
                    CBI.FontSize = GetFontSize(14, False)
                    CBI.Margin = New Thickness(2, 2, 5, 2)
                    CBI.Foreground = Brushes.Black
                    CBI.Background = New SolidColorBrush(glSkin.Back_L)
                    CBI.Content = glInternet.EP(i).Address.ToString
                    ddleIP.Items.Add(CBI)
                Next
                ' The handler is attached before SelectedIndex is set, so selecting item 0 fires
                ' IP_Change and sets EPNo to 0.
                AddHandler ddleIP.SelectionChanged, AddressOf IP_Change
                ddleIP.SelectedIndex = 0
                Grid.SetRow(ddleIP, 5)
                Grid.SetColumn(ddleIP, 1)
                wGrid.Children.Add(ddleIP)
            End If
            Dim wStk As New StackPanel
            Grid.SetRow(wStk, 7)
            Grid.SetColumnSpan(wStk, 2)
            wStk.Orientation = Orientation.Horizontal
            wStk.HorizontalAlignment = Windows.HorizontalAlignment.Center
            wGrid.Children.Add(wStk)
            ' Tags 11 and 2 match the Listen and Cancel cases of Internet_Click; 11 also sets
            ' PlanB.
            wStk.Children.Add(AddButton("Listen", "11", -99, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
            wStk.Children.Add(AddButton("Cancel", "2", -99, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
            .Visibility = Windows.Visibility.Visible
        End With
    End Sub
    Public Sub Display_Client()
        Dim RowsUsed As Integer = 10
        glInternet = New c_Internet
        glInternet.Port = 32158
        ' Prefills the address from the last client form edit, or Nothing on first use.
        glInternet.IPAddress = mLastIP
        SetInternetBorder()
        With glSeasonW.bdr_Internet
            .Width = glSeasonW.ActualWidth / 3
            .Height = glSeasonW.ActualHeight / 28 * (RowsUsed + 2)
            Dim wGrid As New Grid
            wGrid.Margin = New Thickness(GetThickness(10))
            .Child = wGrid
            For i = 1 To RowsUsed
                Dim newRowDef As New RowDefinition
                newRowDef.Height = New GridLength(glSeasonW.ActualHeight / 28)
                wGrid.RowDefinitions.Add(newRowDef)
            Next
            wGrid.ColumnDefinitions.Add(New ColumnDefinition)
            wGrid.ColumnDefinitions.Add(New ColumnDefinition)
            AddGridTB(wGrid, "Connect to Internet Session", glGlobal.hbrush, 0, 0, "CB", 18, 1, 2, "", "", 0, 0, 0)
            AddGridTB(wGrid, "First Name", glGlobal.fBrush, 1, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(wGrid, "Surname", glGlobal.fBrush, 2, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(wGrid, "IP Address", glGlobal.fBrush, 3, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(wGrid, "Port", glGlobal.fBrush, 4, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
            glInternet.ClientsName = glUserOpt.CoachS
            glInternet.ClientcName = glUserOpt.CoachC
            ' Boxes with Tag 1 to 3 sit in rows 1 to 3 and feed Internet_Client_Change. The third
            ' is kept in IPTB so that a chosen contact can fill it.
            For i = 1 To 3
                Dim nTB As TextBox = GetTextBox()
                nTB.HorizontalAlignment = HorizontalAlignment.Center
                nTB.Width = glSeasonW.ActualWidth / 8
                Select Case i
                    Case 1 : nTB.Text = glInternet.ClientcName
                    Case 2 : nTB.Text = glInternet.ClientsName
                    Case 3 : nTB.Text = glInternet.IPAddress
                    Case 4 : nTB.Text = glInternet.Port
                End Select
                If i = 3 Then IPTB = nTB
                nTB.Tag = i
                Grid.SetRow(nTB, i)
                Grid.SetColumn(nTB, 1)
                wGrid.Children.Add(nTB)
                AddHandler nTB.TextChanged, AddressOf Internet_Client_Change
            Next
            AddGridTB(wGrid, glInternet.Port, glGlobal.fBrush, 4, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
            Dim wStk As New StackPanel
            Grid.SetRow(wStk, 6)
            Grid.SetColumnSpan(wStk, 2)
            wGrid.Children.Add(wStk)
            ' The list is cleared and reread each time, so contacts stored through ShowAddContact
            ' appear the next time this form opens. When the file is missing, the False call runs
            ' first with the empty list, before the True read.
            Contacts.Clear()
            If Not IO.File.Exists(glUserPath & "data\contacts.s10") Then
                LSBinary(Contacts, glUserPath & "data\contacts.s10", False)
            End If
            LSBinary(Contacts, glUserPath & "data\contacts.s10", True)
            ' With no stored contacts, the row 6 panel stays empty.
            If Contacts.Count > 0 Then
                Dim ddleContacts As ComboBox = GetNewComboBox()
                ddleContacts.Background = New SolidColorBrush(glSkin.Back_L)
                ddleContacts.Margin = New Thickness(2)
                ddleContacts.FontSize = GetFontSize(16, False)
                ddleContacts.Foreground = Brushes.Black
                ddleContacts.MinWidth = glSeasonW.ActualWidth / 10
                ' Item 0 is a zero-height "Select Contact" prompt. It shows as the initial
                ' selection but takes no space in the drop-down, and Contact_Change ignores index
                ' 0.
                Dim CBI As New ComboBoxItem
                CBI.FontSize = GetFontSize(14, False)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glSkin.Back_L)
                CBI.Content = "Select Contact"
                ddleContacts.Width = glSeasonW.ActualWidth / 8
                CBI.Visibility = Windows.Visibility.Visible
                CBI.Height = 0
                ddleContacts.Items.Add(CBI)
                For i = 0 To Contacts.Count - 1
                    CBI = New ComboBoxItem
                    CBI.FontSize = GetFontSize(14, False)
                    CBI.Margin = New Thickness(2, 2, 5, 2)
                    CBI.Foreground = Brushes.Black
                    CBI.Background = New SolidColorBrush(glSkin.Back_L)
                    CBI.Content = Contacts(i).Name
                    ddleContacts.Items.Add(CBI)
                Next
                ' Attached before SelectedIndex = 0, so the handler fires once with index 0 and
                ' returns at once.
                AddHandler ddleContacts.SelectionChanged, AddressOf Contact_Change
                ddleContacts.SelectedIndex = 0
                wStk.Children.Add(ddleContacts)
            End If
            wStk.Orientation = Orientation.Horizontal
            wStk.HorizontalAlignment = Windows.HorizontalAlignment.Center
            wStk = New StackPanel
            Grid.SetRow(wStk, 8)
            Grid.SetColumnSpan(wStk, 2)
            wStk.Orientation = Orientation.Horizontal
            wStk.HorizontalAlignment = Windows.HorizontalAlignment.Center
            wGrid.Children.Add(wStk)
            ' Tags 13, 12 and 2 are the Connect (PlanB set), add-contact and Cancel cases of
            ' Internet_Click.
            wStk.Children.Add(AddButton("Connect", "13", -99, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
            wStk.Children.Add(AddButton("Add to Contacts", "12", -99, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
            wStk.Children.Add(AddButton("Cancel", "2", -99, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
            .Visibility = Windows.Visibility.Visible
        End With
    End Sub
    ''' <summary>
    ''' Opens a modal dialog that names the current IP as a contact. The IP is whatever
    ''' glInternet.IPAddress holds from the client form at click time, and it cannot be edited here.
    ''' </summary>
    Public Sub ShowAddContact()
        Dim RowsUsed As Integer = 8
        mContact = New c_Contacts
        mContact.IP = glInternet.IPAddress
        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            .Width = glSeasonW.ActualWidth / 3
            ' Rows are a 30th of the window height with no padding rows, so 8 rows in a 900-pixel
            ' window give a 240-pixel dialog.
            .Height = glSeasonW.ActualHeight / 30 * RowsUsed
            Dim wGrid As New Grid
            .bdr_message.Child = wGrid
            For i = 1 To RowsUsed
                Dim newRowDef As New RowDefinition
                newRowDef.Height = New GridLength(glSeasonW.ActualHeight / 30)
                wGrid.RowDefinitions.Add(newRowDef)
            Next
            AddGridTB(wGrid, "Store Contact", glGlobal.hbrush, 0, 0, "CB", 15, 1, 1, "", "", 0, 0, 0)
            AddGridTB(wGrid, "Contact Name", glGlobal.fBrush, 1, 0, "CB", 15, 1, 1, "", "", 0, 0, 0)
            Dim ctb As TextBox = GetTextBox()
            ctb.HorizontalAlignment = HorizontalAlignment.Center
            ctb.Width = glSeasonW.ActualWidth / 5
            ctb.Text = mContact.Name
            AddHandler ctb.TextChanged, AddressOf Contact_Name_Changed
            Grid.SetRow(ctb, 2)
            wGrid.Children.Add(ctb)
            AddGridTB(wGrid, "IP Address: " & mContact.IP, glGlobal.fBrush, 4, 0, "CB", 15, 1, 1, "", "", 0, 0, 0)
            Dim wStk As New StackPanel
            Grid.SetRow(wStk, 6)
            Grid.SetColumnSpan(wStk, 2)
            wStk.Orientation = Orientation.Horizontal
            wStk.HorizontalAlignment = Windows.HorizontalAlignment.Center
            wGrid.Children.Add(wStk)
            ' Tags 1 (Store) and 2 (Cancel) are the cases of ContactAdd_Click, which closes the
            ' dialog and restores the screen.
            wStk.Children.Add(AddButton("Store", "1", -101, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, True, False, False, False, 1, ""))
            wStk.Children.Add(AddButton("Cancel", "2", -101, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, True, False, False, False, 1, ""))
        End With
        ' The screen is dimmed before the modal ShowDialog, which blocks here until the dialog
        ' closes; BrightScreen in ContactAdd_Click undoes the dimming.
        DimScreen()
        msg.Owner = glSeasonW
        msg.ShowDialog()
    End Sub
    ''' <summary>
    ''' Tag 1 appends mContact and rewrites contacts.s10. No check is made for an existing entry, so
    ''' storing the same name or IP twice gives two items. Every tag ends with the dialog closed and
    ''' the screen brightened.
    ''' </summary>
    Public Sub ContactAdd_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Val turns the Tag into a number; text that does not start with digits gives 0, which
        ' matches no case.
        Dim tag As Integer = Val(DirectCast(sender, FrameworkElement).Tag)
        Select Case tag
            Case 1
                Contacts.Add(mContact)
                LSBinary(Contacts, glUserPath & "data\contacts.s10", False)
                msg.Close()
            Case 2
        End Select
        msg.Close()
        BrightScreen()
    End Sub
    Private Sub Contact_Name_Changed(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True
        ' Runs on every keystroke, so mContact.Name always equals the box text when Store is
        ' clicked.
        mContact.Name = sender.text
    End Sub
    Private Sub IP_Change(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        ' A negative index means nothing is selected, and EPNo is left as it was.
        If sender.selectedindex < 0 Then Exit Sub
        glInternet.EPNo = sender.selectedindex
    End Sub
    Private Sub Contact_Change(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        ' Index 0 is the prompt, so index n maps to Contacts(n - 1); picking index 2 loads
        ' Contacts(1).IP. Setting IPTB.Text fires Internet_Client_Change with tag 3, which sets
        ' IPAddress again and also records mLastIP.
        If sender.selectedindex < 1 Then Exit Sub
        glInternet.IPAddress = Contacts(sender.selectedindex - 1).IP
        IPTB.Text = Contacts(sender.selectedindex - 1).IP
    End Sub
    Public Sub AddToChat(ByVal Chat As String)
        ' Needs ShowChat to have created stk_Chat first.
        AddStkTB(stk_Chat, Chat, 0, "", "")
    End Sub
    Private Sub Internet_Host_Change(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True
        Select Case Val(DirectCast(sender, FrameworkElement).Tag)
            Case 1
                glInternet.ServercName = sender.text
            Case 2
                glInternet.ServersName = sender.text
            Case 3
                ' Val reads leading digits only, so "80x" gives port 80 and empty text gives 0.
                glInternet.Port = Val(sender.text)
        End Select
    End Sub
    Private Sub Internet_Client_Change(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True
        Select Case Val(DirectCast(sender, FrameworkElement).Tag)
            Case 1
                glInternet.ClientcName = sender.text
            Case 2
                glInternet.ClientsName = sender.text
            Case 3
                glInternet.IPAddress = sender.text
                ' Saved so the next Display_Client opens with this address already filled in.
                mLastIP = sender.text
            Case 4
                glInternet.Port = Val(sender.text)
        End Select
    End Sub
    Public Sub Internet_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim tag As Integer = Val(DirectCast(sender, FrameworkElement).Tag)
        Select Case tag
            Case 1, 11
                ' Host
                glGlobal.PlanB = (tag = 11)
                Display_Listen()
                HostListen()
            Case 2
                ' Cancel
                glSeasonW.bdr_Internet.Visibility = Windows.Visibility.Hidden
                If glUserOpt.SlideShow Then StartSlideShow()
            Case 3, 13
                ' Client
                glGlobal.PlanB = (tag = 13)
                ' The Connecting panel is built and made visible, then DoEvents is called, and
                ' only after that does ClientConnect start.
                Display_Connecting()
                DoEvents()
                ClientConnect()
            Case 4
                ' Stop server
                DisposeAll(_ServerOrClient)
                gltmr_Internet.Stop()
                glSeasonW.bdr_Internet.Visibility = Windows.Visibility.Hidden
                If glUserOpt.SlideShow Then StartSlideShow()
            Case 5
                ' Stop client
                DisposeAll(_TheClient)
                DisposeAll(_ServerOrClient)
                gltmr_Internet.Stop()
                glSeasonW.bdr_Internet.Visibility = Windows.Visibility.Hidden
                If glUserOpt.SlideShow Then StartSlideShow()
            Case 6
                ' Chat
                Internet_SendChat()
            Case 7
            Case 8
            Case 9
            Case 10
            Case 12
                ShowAddContact()
            Case 99
                SendMessage("OVER", False)
                Disconnect()
            Case 999
                CheckPort()
        End Select
    End Sub
    ''' <summary>
    ''' Performs the same teardown as the Stop server button (tag 4), without needing a click.
    ''' </summary>
    Public Sub ServerDisconnect()
        DisposeAll(_ServerOrClient)
        gltmr_Internet.Stop()
        glSeasonW.bdr_Internet.Visibility = Windows.Visibility.Hidden
        If glUserOpt.SlideShow Then StartSlideShow()
    End Sub
    Public Sub Display_Listen()
        Dim RowsUsed As Integer = 4
        With glSeasonW.bdr_Internet
            .Width = glSeasonW.ActualWidth / 3
            .Height = glSeasonW.ActualHeight / 28 * (RowsUsed + 2)
            Dim wGrid As New Grid
            wGrid.Margin = New Thickness(GetThickness(10))
            .Child = wGrid
            For i = 1 To RowsUsed
                Dim newRowDef As New RowDefinition
                newRowDef.Height = New GridLength(glSeasonW.ActualHeight / 28)
                wGrid.RowDefinitions.Add(newRowDef)
            Next
            wGrid.ColumnDefinitions.Add(New ColumnDefinition)
            wGrid.ColumnDefinitions.Add(New ColumnDefinition)
            AddGridTB(wGrid, "Awaiting Connection", glGlobal.hbrush, 0, 0, "CB", 18, 1, 2, "", "", 0, 0, 0)
            AddGridTB(wGrid, "Listening..... ", glGlobal.fBrush, 1, 0, "C", 16, 1, 2, "", "", 0, 0, 0)
            Dim wStk As New StackPanel
            ' Row 6 is past the four defined rows, so the grid places the Cancel stack in its last
            ' row.
            Grid.SetRow(wStk, 6)
            Grid.SetColumnSpan(wStk, 2)
            wStk.Orientation = Orientation.Horizontal
            wStk.HorizontalAlignment = Windows.HorizontalAlignment.Center
            wGrid.Children.Add(wStk)
            ' Cancel here uses tag 4, which disposes the listener and stops the timer; tag 2 would
            ' only hide the panel.
            wStk.Children.Add(AddButton("Cancel", "4", -99, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
            .Visibility = Windows.Visibility.Visible
        End With
    End Sub
    ''' <summary>
    ''' No button is added, so this panel offers no way to cancel while ClientConnect runs.
    ''' </summary>
    Public Sub Display_Connecting()
        Dim RowsUsed As Integer = 4
        With glSeasonW.bdr_Internet
            .Width = glSeasonW.ActualWidth / 3
            .Height = glSeasonW.ActualHeight / 28 * (RowsUsed + 2)
            Dim wGrid As New Grid
            wGrid.Margin = New Thickness(GetThickness(10))
            .Child = wGrid
            For i = 1 To RowsUsed
                Dim newRowDef As New RowDefinition
                newRowDef.Height = New GridLength(glSeasonW.ActualHeight / 28)
                wGrid.RowDefinitions.Add(newRowDef)
            Next
            wGrid.ColumnDefinitions.Add(New ColumnDefinition)
            wGrid.ColumnDefinitions.Add(New ColumnDefinition)
            AddGridTB(wGrid, "Connecting to Host", glGlobal.hbrush, 0, 0, "CB", 18, 1, 2, "", "", 0, 0, 0)
            AddGridTB(wGrid, "Connecting..... ", glGlobal.fBrush, 1, 0, "C", 16, 1, 2, "", "", 0, 0, 0)
            AddGridTB(wGrid, "Please Wait..... ", glGlobal.fBrush, 2, 0, "C", 16, 1, 2, "", "", 0, 0, 0)
            .Visibility = Windows.Visibility.Visible
        End With
    End Sub
    ''' <summary>
    ''' Replaces the border content with the chat panel and resets glInternet.Chat. It then
    ''' announces this side to the peer before SetUpMainScreen runs.
    ''' </summary>
    Public Sub ShowChat()
        Dim RowsUsed As Integer = 8
        With glSeasonW.bdr_Internet
            .Width = glSeasonW.ActualWidth / 3
            .Height = glSeasonW.ActualHeight / 28 * (RowsUsed + 2)
            Dim wGrid As New Grid
            wGrid.Margin = New Thickness(GetThickness(10))
            .Child = wGrid
            .Width = glSeasonW.ActualWidth / 3
            .Height = glSeasonW.ActualHeight / 28 * (RowsUsed + 2)
            .Child = wGrid
            For i = 1 To RowsUsed
                Dim newRowDef As New RowDefinition
                newRowDef.Height = New GridLength(glSeasonW.ActualHeight / 28)
                wGrid.RowDefinitions.Add(newRowDef)
            Next
            AddGridTB(wGrid, "Internet Chat", glGlobal.hbrush, 0, 0, "CB", 18, 1, 2, "", "", 0, 0, 0)
            Dim newScroll As New ScrollViewer
            stk_Chat = New StackPanel
            newScroll.Content = stk_Chat
            ' The scroll area spans rows 1 to 6, leaving row 7 for the input box and Send button.
            Grid.SetRowSpan(newScroll, 6)
            Grid.SetRow(newScroll, 1)
            stk_Chat.Children.Clear()
            wGrid.Children.Add(newScroll)
            Dim wStk As New StackPanel
            wStk.Orientation = Orientation.Horizontal
            txtChat = New TextBox
            Grid.SetRow(wStk, 7)
            wGrid.Children.Add(wStk)
            With txtChat
                .Margin = New Thickness(3)
                .Width = glSeasonW.ActualWidth / 4
                .TextAlignment = TextAlignment.Left
                .HorizontalAlignment = HorizontalAlignment.Left
                .FontSize = GetFontSize(15, False)
                .FontWeight = FontWeights.Bold
                .Text = ""
                glInternet.Chat = ""
                ' Each edit copies the box text into glInternet.Chat, which Internet_SendChat
                ' sends.
                AddHandler .TextChanged, AddressOf ChatChanged
                wStk.Children.Add(txtChat)
                wStk.Children.Add(AddButton("Send", "6", -99, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
            End With
            ' The client sends "VC:" with its first name, surname and application version; the
            ' host sends "WC:" with its first name and surname. Fields are joined with colons.
            If glInternet.AmIClient Then
                SendMessage("VC:" & glInternet.ClientcName & ":" & glInternet.ClientsName & ":" & My.Application.Info.Version.ToString, False)
            Else
                SendMessage("WC:" & glInternet.ServercName & ":" & glInternet.ServersName, False)
            End If
            .Visibility = Windows.Visibility.Visible
        End With
        SetUpMainScreen()
    End Sub
    Private Sub ChatChanged(sender As Object, e As TextChangedEventArgs)
        e.Handled = True
        glInternet.Chat = sender.text
    End Sub
    ''' <summary>
    ''' With sOverRide given, that text is sent and echoed while the typed text is kept. Otherwise
    ''' the typed text is sent, even when empty, then echoed, and both glInternet.Chat and the box
    ''' are cleared. Each message carries the "CHAT:" prefix.
    ''' </summary>
    Public Sub Internet_SendChat(Optional ByVal sOverRide As String = "")
        If sOverRide <> "" Then
            SendMessage("CHAT:" & sOverRide, False)
            AddToChat(sOverRide)
        Else
            SendMessage("CHAT:" & glInternet.Chat, False)
            AddToChat(glInternet.Chat)
            glInternet.Chat = ""
            ' Clearing the box fires ChatChanged, which sets Chat to empty once more.
            txtChat.Text = ""
        End If
    End Sub
End Module
