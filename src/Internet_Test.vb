Imports System.Net.Sockets
Imports System.Windows

Module Internet_Test
    ''' <summary>
    ''' Returns True only if a TCP connection opens. A SocketException counts as closed or
    ''' unreachable, and other exceptions propagate. The constructor connects synchronously,
    ''' blocking the caller.
    ''' </summary>
    Private Function IsPortOpen(ByVal Host As String, ByVal PortNumber As Integer) As Boolean

        Dim CurrentClient As TcpClient = Nothing

        Try

            CurrentClient = New TcpClient(Host, PortNumber)

            Return True

        Catch ex As SocketException

            Return False

        Finally

            If CurrentClient IsNot Nothing Then

                CurrentClient.Close()

            End If

        End Try

    End Function
    ''' <summary>
    ''' Shows the result as "True" or "False".
    ''' </summary>
    Public Sub CheckPort()

        ' The host's own port and the address it gives its guest (GetIP), so the test reaches this
        ' machine.
        Dim Port As Integer = glInternet.Port
        Dim APublicIPAddress As String = glInternet.IPAddress
        Dim Open As Boolean = IsPortOpen(APublicIPAddress, Port)
        MessageBox.Show(CStr(Open))
    End Sub
End Module
