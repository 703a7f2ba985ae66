Imports System.ComponentModel

Partial Public Class w_message

    Private Sub w_message_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Closing the message gives focus back to the season window.
        glSeasonW.Focus()
    End Sub

    Private Sub w_message_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
    End Sub

    Private Sub w_message_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
    End Sub

    Public Sub Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
    End Sub

End Class
