' Shows w_message windows over the main window glSeasonW, each holding a title and two text lines
' in a grid. RooMessage also adds a button row, dims glSeasonW, blocks in ShowDialog until the
' window closes, and then restores the opacity. Msg_Click stores the sender's Tag as a number in
' glGlobal.MessageReturn and closes the window. ShowDisplayMessage opens a window with no buttons
' without blocking and leaves the screen dimmed until CloseDisplayMessage. All of them share the
' single msg field, so only the most recently opened window can be closed through it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Library_messages
    ''' <summary>
    ''' Every routine here shares this field; each open replaces it, and Msg_Click sets it to
    ''' Nothing after closing.
    ''' </summary>
    Dim msg As New w_message

    ''' <summary>
    ''' Names for RooMessage: dialogue* are its Type values, result* the MessageReturn a button
    ''' leaves.
    ''' </summary>
    Public Enum message
        dialogueOK = 2
        dialogueyesno = 4
        resultno = 2
    End Enum

    Public Sub DimScreen()
        'Dim the screen'
        glSeasonW.Opacity = 0.2
    End Sub
    Public Sub BrightScreen()
        'Return control to the screen'
        glSeasonW.Opacity = 1
    End Sub
    Public Sub RooMessage(ByVal Title As String, ByVal m1 As String, Optional ByVal m2 As String = "", Optional ByVal Type As Integer = 2, Optional ByVal bDim As Boolean = True)
        msg = New w_message
        With msg
            Dim gr As New Grid
            .bdr_message.Child = gr
            .AllowsTransparency = True
            SetMsgFormat(msg)
            SetGrid(gr, 4, 2, 0, "11")
            ' The dialog is a third of the main window's width and each button gets a fifteenth.
            ' For example, a width of 1200 gives a 400-wide dialog with 80-wide buttons.
            .Width = glSeasonW.ActualWidth / 3

            AddGridTB(gr, Title, New SolidColorBrush(glSkin.High), 0, 0, "CBM", 16, 1, 2, "", "", 0, 0, 0)
            AddGridTB(gr, m1, New SolidColorBrush(glSkin.Fore), 1, 0, "CWM", 16, 1, 2, "", "", 0, 0, 0)
            AddGridTB(gr, m2, New SolidColorBrush(glSkin.Fore), 2, 0, "CWM", 16, 1, 2, "", "", 0, 0, 0)

            Dim sp As New StackPanel
            sp.Orientation = Orientation.Horizontal
            sp.HorizontalAlignment = HorizontalAlignment.Center
            Grid.SetRow(sp, 3)
            sp.Margin = New Thickness(0, 0, 0, GetThickness(10))
            Grid.SetColumnSpan(sp, 2)

            gr.Children.Add(sp)

            ' Type picks the button set. The string '1', '2' or '3' given to each button is the
            ' code it leaves, matching the message enum: 1 for OK, Yes, Continue or Road; 2 for
            ' Cancel, No or Home; 3 for Rename. Any other Type adds no buttons.
            Select Case Type
                Case 1
                    sp.Children.Add(AddButton("OK", "1", 38, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
                    sp.Children.Add(AddButton("Cancel", "2", 38, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
                Case 2
                    sp.Children.Add(AddButton("OK", "1", 38, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
                Case 3
                    sp.Children.Add(AddButton("Rename", "3", 38, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, True, False, False, 1, ""))
                    sp.Children.Add(AddButton("Continue", "1", 38, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
                    sp.Children.Add(AddButton("Cancel", "2", 38, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
                Case 4
                    sp.Children.Add(AddButton("Yes", "1", 38, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
                    sp.Children.Add(AddButton("No", "2", 38, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
                Case 5
                    sp.Children.Add(AddButton("Road", "1", 38, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
                    sp.Children.Add(AddButton("Home", "2", 38, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
            End Select
        End With
        If bDim Then DimScreen()
        msg.Owner = glSeasonW
        ' ShowDialog blocks until the window closes, so BrightScreen and the caller's read of
        ' MessageReturn come after the choice.
        msg.ShowDialog()
        If bDim Then BrightScreen()

    End Sub
    Public Sub Msg_Click(sender As Object, e As RoutedEventArgs)
        ' Val turns the Tag text into a number; text with no leading digits gives 0.
        glGlobal.MessageReturn = Val(CType(sender, FrameworkElement).Tag)
        msg.Close()
        msg = Nothing
    End Sub
    Public Sub ShowDisplayMessage(ByVal Title As String, ByVal m1 As String, ByVal m2 As String)
        msg = New w_message
        With msg
            Dim gr As New Grid
            .bdr_message.Child = gr
            .AllowsTransparency = True
            SetMsgFormat(msg)
            SetGrid(gr, 4, 2, 0, "11")
            .Width = glSeasonW.ActualWidth / 5

            AddGridTB(gr, Title, New SolidColorBrush(glSkin.High), 0, 0, "CBM", 16, 1, 2, "", "", 0, 0, 0)
            AddGridTB(gr, m1, New SolidColorBrush(glSkin.Fore), 1, 0, "CWM", 16, 1, 2, "", "", 0, 0, 0)
            AddGridTB(gr, m2, New SolidColorBrush(glSkin.Fore), 2, 0, "CWM", 16, 1, 2, "", "", 0, 0, 0)

        End With
        DimScreen()
        msg.Owner = glSeasonW
        ' Show returns at once, so the caller keeps working while the window stays open and the
        ' screen stays dimmed until CloseDisplayMessage.
        msg.Show()
    End Sub
    Public Sub CloseDisplayMessage()
        'This custom message type is used by AdvanceWeek(), cncResolve()'
        Try
            ' The empty Catch lets this routine run even when msg is already closed or Nothing,
            ' and BrightScreen still restores the opacity.
            msg.Close()
        Catch
        End Try
        BrightScreen()
    End Sub

End Module
