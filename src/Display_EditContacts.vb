' Builds the contact editing dialogs: a main window for picking, adding, editing or deleting a
' named IP contact, and a second window for entering a contact's name and IP address. ContactList
' is loaded from the contacts.s10 file under glUserPath, changed only through the buttons handled
' by ContactEdit_Click, and written back after every add, update or delete. Edits go into the
' working object mContact, and reach the list only when Add/Update is clicked. After each change
' the main window is rebuilt in place while it is still open, with bAgain stopping a second window
' and a second ShowDialog.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Microsoft.Win32
Imports System.IO
Imports System.Runtime.InteropServices

Module Display_EditContacts

    ''' <summary>
    ''' Working copy that the edit window's text boxes write to; for an edit it is a separate
    ''' object, so the list entry only changes on Add/Update.
    ''' </summary>
    Private mContact As New c_Contacts
    Private msg As New w_message            ' for main message window
    ''' <summary>
    ''' Despite the comment, this is a zero-based position in ContactList, or -1 while a new contact
    ''' is being entered.
    ''' </summary>
    Private mID As Integer = 0              ' ID of selected contact
    Private ContactList As New System.Collections.ObjectModel.Collection(Of c_Contacts)
    Private msg1 As New w_message           ' for edit message window
    ''' <summary>
    ''' Kept so ContactList_Change can show the Edit and Delete buttons, which start hidden.
    ''' </summary>
    Private mButtonE As New Controls.Border
    Private mButtonD As New Controls.Border
    ''' <summary>
    ''' True while the main window is being rebuilt from inside its own open dialog.
    ''' </summary>
    Private bAgain As Boolean = False


    Sub ShowMainContact()

        ContactList.Clear()
        ' When the file is missing, the False call (the same call used after every change) runs
        ' first on the just-cleared list, so the True call that fills ContactList has a file to
        ' read.
        If File.Exists(glUserPath & "data\contacts.s10") = False Then LSBinary(ContactList, glUserPath & "data\contacts.s10", False)
        LSBinary(ContactList, glUserPath & "data\contacts.s10", True)


        ' On a rebuild the existing modal window is kept and only its content is replaced.
        If bAgain = False Then msg = New w_message ' allows only one instance of window
        With msg
            .bdr_message.Child = Nothing

            If bAgain = False Then
                SetMsgFormat(msg)           ' sets window formats
                .Width = glSeasonW.ActualWidth / 3
                ' Six rows of ActualHeight/30 each; for example, a 900-pixel main window gives
                ' 30-pixel rows and a 180-pixel dialog.
                .Height = glSeasonW.ActualHeight / 30 * 6
            End If

            Dim gridT As New Grid
            .bdr_message.Child = gridT

            For i = 1 To 6
                Dim gridR As New RowDefinition
                gridR.Height = New GridLength(glSeasonW.ActualHeight / 30)
                gridT.RowDefinitions.Add(gridR)
            Next

            AddGridTB(gridT, "Internet Contact Editing", glGlobal.hbrush, 0, 0, "CB", 15, 1, 2, "", "", 0, 0, 0)   ' Caption in row 0

            If ContactList.Count > 0 Then
                Dim cboT As ComboBox = GetNewComboBox() : cboT.Background = New SolidColorBrush(glSkin.Back_L) : cboT.Margin = New Thickness(2) : cboT.FontSize = GetFontSize(16, False) : cboT.Foreground = Brushes.Black : cboT.MinWidth = glSeasonW.ActualWidth / 10
                Grid.SetRow(cboT, 2) : gridT.Children.Add(cboT)
                Dim cboTi As New ComboBoxItem : cboTi.FontSize = GetFontSize(14, False) : cboTi.Margin = New Thickness(2, 2, 5, 2) : cboTi.Foreground = Brushes.Black : cboTi.Background = New SolidColorBrush(glSkin.Back_L)
                cboTi.Content = "Select Contact"
                cboT.Width = glSeasonW.ActualWidth / 8
                ' The zero-height placeholder takes index 0, so combo index n maps to
                ' ContactList(n - 1).
                cboTi.Visibility = Visibility.Visible : cboTi.Height = 0 : cboT.Items.Add(cboTi)
                For i = 0 To ContactList.Count - 1
                    cboTi = New ComboBoxItem : cboTi.FontSize = GetFontSize(14, False) : cboTi.Margin = New Thickness(2, 2, 5, 2) : cboTi.Foreground = Brushes.Black : cboTi.Background = New SolidColorBrush(glSkin.Back_L)
                    cboTi.Content = ContactList(i).Name : cboT.Items.Add(cboTi)
                Next
                AddHandler cboT.SelectionChanged, AddressOf ContactList_Change
                ' Attaching the handler first means this selection runs it, but index 0 leaves
                ' Edit and Delete hidden.
                cboT.SelectedIndex = 0
            End If


            ' load stackpanel for target options
            Dim stkB As New StackPanel
            Grid.SetRow(stkB, 4) : stkB.Orientation = Orientation.Horizontal : stkB.HorizontalAlignment = HorizontalAlignment.Center
            gridT.Children.Add(stkB)

            stkB.Children.Add(AddButton("New", "1", -100, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
            stkB.Children.Add(AddButton("Edit", "2", -100, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
            mButtonE = stkB.Children(stkB.Children.Count - 1) : mButtonE.Visibility = Visibility.Hidden

            stkB.Children.Add(AddButton("Delete", "3", -100, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
            mButtonD = stkB.Children(stkB.Children.Count - 1) : mButtonD.Visibility = Visibility.Hidden

            stkB.Children.Add(AddButton("Cancel", "4", -100, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
        End With


        ' The dialog is only shown on the first call, because ShowDialog blocks until Cancel
        ' closes the window.
        If bAgain = False Then
            msg.Owner = glSeasonW
            msg.ShowDialog()
        End If

        bAgain = False

    End Sub


    Private Sub ContactList_Change(sender As Object, e As SelectionChangedEventArgs)


        e.Handled = True

        ' For example, picking the third name (index 3) sets mID to 2.
        If sender.selectedindex >= 1 Then ' -1  due to first item in list is - (Select Contact)
            mID = sender.selectedindex - 1
            mButtonE.Visibility = Windows.Visibility.Visible
            mButtonD.Visibility = Windows.Visibility.Visible
        End If


    End Sub


    Sub ContactEdit_Click(sender As Object, e As RoutedEventArgs)
        ' The numbers 1–6 match the second argument given to AddButton for each button in the two
        ' windows.
        Select Case CInt(Val(DirectCast(sender, FrameworkElement).Tag))
            Case 1 ' NEW Contact
                ' mID is set to -1 so Save knows to add, and it is restored after the modal edit
                ' window closes, so the main window's selection still applies.
                Dim prevID As Integer = mID
                mID = -1 ' so we know that it's a new contact
                mContact = New c_Contacts
                ShowEditContact()
                mID = prevID

            Case 2 ' Edit
                mContact = New c_Contacts   ' create new class - so we can edit values - as soon as we click 'save' only then tranfer over to selected class and save actual data
                ' Only Name and IP are copied into the fresh object.
                mContact.Name = ContactList(mID).Name : mContact.IP = ContactList(mID).IP
                ShowEditContact()

            Case 3 ' Delete
                ' mID must point at a list entry here, which the hidden Delete button ensures
                ' until a contact is picked.
                ContactList.RemoveAt(mID) : LSBinary(ContactList, glUserPath & "data\contacts.s10", False)
                bAgain = True
                ' The rebuild reloads the list from the file just written and hides Edit and
                ' Delete again.
                ShowMainContact()
                bAgain = False


            Case 4 ' Cancel
                msg.Close() : BrightScreen() : Exit Sub

            Case 5 ' Save Contact
                ' A new contact adds the mContact object itself, while an edit copies its fields
                ' into the existing entry.
                If mID = -1 Then    ' Add to list
                    ContactList.Add(mContact)
                Else
                    ContactList(mID).Name = mContact.Name : ContactList(mID).IP = mContact.IP
                End If
                LSBinary(ContactList, glUserPath & "data\contacts.s10", False)
                ' Closing the edit window before the rebuild lets ShowEditContact's ShowDialog
                ' return.
                msg1.Close()

                bAgain = True
                ShowMainContact()
                bAgain = False

            Case 6 ' Cancel
                msg1.Close() : Exit Sub

        End Select

    End Sub

    ''' <summary>
    ''' Opens a fresh modal window every time, with its text boxes prefilled from mContact. Each
    ''' keystroke writes back into mContact, and ContactEdit_Click saves or discards it.
    ''' </summary>
    Sub ShowEditContact()

        Dim sizerow As Integer = 15
        msg1 = New w_message
        With msg1
            .bdr_message.Child = Nothing
            SetMsgFormat(msg1)
            .Width = glSeasonW.ActualWidth / 3
            ' Fifteen rows of ActualHeight/30: the caption is in row 0, the fields take rows 1–10
            ' and the buttons sit in row 13.
            .Height = glSeasonW.ActualHeight / 30 * sizerow

            Dim gridT As New Grid
            .bdr_message.Child = gridT

            For i = 1 To sizerow
                Dim gridR As New RowDefinition
                gridR.Height = New GridLength(glSeasonW.ActualHeight / 30)
                gridT.RowDefinitions.Add(gridR)
            Next

            ' load stackpanel for target options
            Dim stkT As New StackPanel
            stkT.Orientation = Orientation.Vertical : stkT.HorizontalAlignment = HorizontalAlignment.Center

            AddGridTB(gridT, "Internet Contact Editing", glGlobal.hbrush, 0, 0, "CB", 15, 1, 2, "", "", 0, 0, 0)     ' Caption
            AddStkTB(stkT, "Contact Name", 0, "Y", "")
            ' Text is assigned before the handler is attached, so the prefill does not pass
            ' through Contact_Name_Changed.
            Dim tb As TextBox = GetTextBox() : tb.HorizontalAlignment = HorizontalAlignment.Center : tb.Width = glSeasonW.ActualWidth / 5 : tb.Text = mContact.Name : AddHandler tb.TextChanged, AddressOf Contact_Name_Changed : stkT.Children.Add(tb)
            AddStkTB(stkT, "IP Address", 0, "Y", "")
            tb = GetTextBox() : tb.HorizontalAlignment = HorizontalAlignment.Center : tb.Width = glSeasonW.ActualWidth / 5 : tb.Text = mContact.IP : AddHandler tb.TextChanged, AddressOf Contact_IP_Changed : stkT.Children.Add(tb)


            Grid.SetRow(stkT, 1) : Grid.SetRowSpan(stkT, 10) : Grid.SetColumn(stkT, 1) : gridT.Children.Add(stkT)

            ' load stackpanel for Save & Cancel    
            Dim stkB As New StackPanel
            Grid.SetRow(stkB, 13) : Grid.SetColumnSpan(stkB, 2) : stkB.Orientation = Orientation.Horizontal : stkB.HorizontalAlignment = HorizontalAlignment.Center
            gridT.Children.Add(stkB)

            stkB.Children.Add(AddButton("Add/Update", "5", -100, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, True, False, False, False, 1, ""))
            stkB.Children.Add(AddButton("Cancel", "6", -100, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, True, False, False, False, 1, ""))
        End With


        msg1.Owner = glSeasonW
        msg1.ShowDialog()

    End Sub


    Sub SaveContacts()
        ' Writes the current ContactList with the same False call used after each edit.
        Dim s As String = glUserPath & "Data\Contacts.s10"
        LSBinary(ContactList, s, False)
    End Sub


    Private Sub Contact_Name_Changed(sender As Object, e As TextChangedEventArgs)
        e.Handled = True
        ' sender is the name TextBox from ShowEditContact, read late-bound.
        mContact.Name = sender.text
    End Sub


    Private Sub Contact_IP_Changed(sender As Object, e As TextChangedEventArgs)
        e.Handled = True
        ' The IP is stored as typed; nothing here checks its format.
        mContact.IP = sender.text
    End Sub

End Module
