Imports System.ComponentModel

Partial Public Class w_message

    ''' <summary>
    ''' Button sets for RooMessage's Type argument (see Library_messages.RooMessage).
    ''' </summary>
    Public Enum c_Button
        cOK_Cancel = 1
    End Enum

    Private Sub w_message_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Closing the message gives focus back to the season window.
        glSeasonW.Focus()
    End Sub

    Private Sub w_message_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
    End Sub

    Private Sub w_message_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
    End Sub

    ''' <summary>
    ''' Formats this window the way every message is formatted (Display_SeasonTools.SetMsgFormat).
    ''' </summary>
    Public Sub SetMsgFormat()
        Display_SeasonTools.SetMsgFormat(Me)
    End Sub

    ''' <summary>
    ''' A progress message shown during autoplay holds the keyboard focus, so its keys go to the
    ''' season window's keyboard commands (S stops the autoplay).
    ''' </summary>
    Public Sub Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If glGlobal.AP Then ActualKeyDown(sender, e)
    End Sub

End Class

''' <summary>
''' The value a message button leaves in glGlobal.MessageReturn (the button tags in RooMessage).
''' </summary>
Public Enum w_message_Result
    Cancel = 2
End Enum
