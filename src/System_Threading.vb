Imports System.Windows.Threading

Module System_Threading
    ''' <summary>
    ''' Lets the WPF dispatcher run the work queued ahead of Background priority (layout, drawing,
    ''' input) and then returns, so long loops on the UI thread keep the window painting. Called
    ''' as DoEvents() or System_Threading.DoEvents().
    ''' </summary>
    Public Sub DoEvents()
        Dim frame As New DispatcherFrame()
        Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrame), frame)
        Dispatcher.PushFrame(frame)
    End Sub

    Private Function ExitFrame(ByVal f As Object) As Object
        CType(f, DispatcherFrame).Continue = False
        Return Nothing
    End Function
End Module
