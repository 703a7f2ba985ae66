' Holds application-wide WPF hooks and the shared DataGrid header handlers. At startup, class
' handlers on every TextBox make the first click only focus the box, and the box then selects all
' its text; a double-click also selects all. The four header handlers take the clicked column's
' DisplayIndex, turn it into a sort key on the shared report settings, and then rebuild and
' redisplay the matching report. Two of them first map the index through a report's ColSort table.
' An unhandled dispatcher exception is reported in a message box.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Class Application
    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.
    Protected Overrides Sub OnStartup(ByVal e As StartupEventArgs)
        ' Fix "IsKeyboardFocused" bug: Selectively ignore Mouse Down events unless TextBoxes have keyboard focus.
        ' (see http://stackoverflow.com/q/1359896/946850)
        System.Windows.EventManager.RegisterClassHandler(GetType(TextBox), Control.PreviewMouseLeftButtonDownEvent, New MouseButtonEventHandler(AddressOf SelectivelyIgnoreMouseButton))

        ' Working with the mouse handler above, a first click focuses the box without placing the
        ' caret, and this focus handler then selects the whole text.
        System.Windows.EventManager.RegisterClassHandler(GetType(TextBox), Control.GotKeyboardFocusEvent, New RoutedEventHandler(AddressOf SelectAllText))

        System.Windows.EventManager.RegisterClassHandler(GetType(TextBox), Control.MouseDoubleClickEvent, New RoutedEventHandler(AddressOf SelectAllText))
    
        FrameworkElement.StyleProperty.OverrideMetadata(GetType(Window), New FrameworkPropertyMetadata())
        MyBase.OnStartup(e)
    End Sub

    Public Sub dg_EncStandings_HeaderClicked(sender As Object, e As RoutedEventArgs)
        Dim column As Controls.Primitives.DataGridColumnHeader
        Dim display As Integer

        column = CType(sender, Controls.Primitives.DataGridColumnHeader)
        ' DisplayIndex is the column's current on-screen position, so if columns are reordered the
        ' sort follows the position, not the column.
        display = column.DisplayIndex

        glEncReport.Sort = display

        Mouse.OverrideCursor = Cursors.Wait
        Call DisplayEncStandings()
        Mouse.OverrideCursor = Nothing
    End Sub

    Public Sub dg_EncCoach_HeaderClicked(sender As Object, e As RoutedEventArgs)
        Dim column As Controls.Primitives.DataGridColumnHeader
        Dim display As Integer

        column = CType(sender, Controls.Primitives.DataGridColumnHeader)
        display = column.DisplayIndex

        glEncCoachReport.Sort = display

        ' The wait cursor covers only the rebuild, and clearing it to Nothing hands the cursor
        ' back to the controls.
        Mouse.OverrideCursor = Cursors.Wait
        Call DisplayEncCoaches()
        Mouse.OverrideCursor = Nothing
    End Sub

    Public Sub dg_EncStats_HeaderClicked(sender As Object, e As RoutedEventArgs)
        Dim column As Controls.Primitives.DataGridColumnHeader
        Dim display As Integer

        column = CType(sender, Controls.Primitives.DataGridColumnHeader)
        display = column.DisplayIndex
        ' Here the clicked position is mapped through the report's ColSort table rather than used
        ' as the sort key directly. Real-stat definitions are used only in the regular season.
        If glReport.Real And glGlobal.EncStatsShowing = 0 Then
            glReport.Sort = glRepReal(glReport.ID).ColSort(display)
        Else
            glReport.Sort = glRep(glReport.ID).ColSort(display)
        End If

        Call GetEncReport()
        Call ShowMainEncReport()
    End Sub

    Public Sub dg_Stats_HeaderClicked(sender As Object, e As RoutedEventArgs)
        Dim column As Controls.Primitives.DataGridColumnHeader
        Dim display As Integer

        column = CType(sender, Controls.Primitives.DataGridColumnHeader)

        ' While drafting, header clicks do nothing and the current sort is left as it is.
        If glGlobal.Drafting Then Exit Sub

        display = column.DisplayIndex

        ' Three report kinds share this grid: team offense, team defense, and otherwise the player
        ' report. Each picks its real or regular column table, then regathers and redraws its
        ' report.
        If glReport.Team And glReport.Off Then
            If glReport.Real Then
                glReport.Sort = glRepTOReal(glReport.ID).ColSort(display)
            Else
                glReport.Sort = glRepTO(glReport.ID).ColSort(display)
            End If

            Call GetReportTeamOff(False)
            Call ShowMainTeamReportO()
        ElseIf glReport.Team And glReport.Off = False Then
            If glReport.Real Then
                glReport.Sort = glRepTDReal(glReport.ID).ColSort(display)
            Else
                glReport.Sort = glRepTD(glReport.ID).ColSort(display)
            End If

            Call GetReportTeamDef(False)
            Call ShowMainTeamReportD()
        Else
            If glReport.Real Then
                glReport.Sort = glRepReal(glReport.ID).ColSort(display)
            Else
                glReport.Sort = glRep(glReport.ID).ColSort(display)
            End If

            Call GetReport()
            Call ShowMainReport()
        End If
    End Sub

    Private Sub AppDispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        Dim vMessage As String
        vMessage = ""

        ' ErrorMessage is something like:
        ' "Catastrophic failure (Exception from HRESULT: 0x8000FFFF (E_UNEXPECTED))"
        vMessage = e.Exception.Message & vbCr
        If e.Exception.InnerException IsNot Nothing Then
            vMessage = vMessage & e.Exception.InnerException.Message & vbCr
        End If

        ' This replaces the message built above with the exception's full text, which includes the
        ' type, the inner exceptions and the stack trace.
        vMessage = e.Exception.ToString

        ' e.Handled is never set, so once the box is dismissed the exception stays unhandled and
        ' the application ends, as the message says.
        MsgBox("The following Error has occured and the program will now close:" & vbCr & vMessage, MsgBoxStyle.OkOnly, "Second and Ten V10")
    End Sub

    Private Sub SelectivelyIgnoreMouseButton(sender As Object, e As RoutedEventArgs)
        ' Find the TextBox
        Dim parent As DependencyObject = TryCast(e.OriginalSource, UIElement)
        While parent IsNot Nothing AndAlso Not (TypeOf parent Is TextBox)
            parent = VisualTreeHelper.GetParent(parent)
        End While

        If parent IsNot Nothing Then
            Dim textBox As TextBox = CType(parent, TextBox)
            If Not textBox.IsKeyboardFocusWithin Then
                ' If the text box is not yet focused, give it the focus and
                ' stop further processing of this click event.
                textBox.Focus()
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub SelectAllText(sender As Object, e As RoutedEventArgs)
        ' OriginalSource is used rather than sender, so nothing is selected unless the event
        ' started on the TextBox itself.
        Dim textBox As TextBox = TryCast(e.OriginalSource, TextBox)
        If textBox IsNot Nothing Then
            textBox.SelectAll()
        End If
    End Sub

End Class
