''' <summary>
''' Adds a Refresh extension that lets a WPF element repaint during long work on its UI thread.
''' </summary>
Module ExtensionMethods
    <System.Runtime.CompilerServices.Extension()>
    Public Sub Refresh(element As UIElement)
        ' Invoke is synchronous, so it returns only after pending work at Render priority or above
        ' has run.
        element.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Render, New System.Action(AddressOf EmptyMethod))
    End Sub
    Private Sub EmptyMethod()
    End Sub
End Module
