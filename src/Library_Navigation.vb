' Saves a WPF window's size, position and state into glUserOpt, or restores them from it when they
' are already stored.
Imports System.Windows

Module Library_Navigation
    Public Sub LoadStadium()

    End Sub

    Public Sub LoadGameSetup()

    End Sub

    Public Sub ChangeSize(ByVal W As Window, ByVal mR As Boolean)

        Dim w_Window As Window = W

        ' A zero stored width means nothing has been saved yet, so the current geometry is
        ' captured; mR forces a capture anyway.
        If glUserOpt.w_Width = 0.0 Or mR Then
            glUserOpt.w_Height = w_Window.ActualHeight
            glUserOpt.w_Width = w_Window.ActualWidth
            glUserOpt.w_Left = w_Window.Left
            glUserOpt.w_Top = w_Window.Top
            glUserOpt.w_State = w_Window.WindowState
        Else
            ' A maximized window gets back only its state and a zero origin; the stored height and
            ' width go unused.
            If glUserOpt.w_State = WindowState.Maximized Then
                w_Window.WindowState = WindowState.Maximized
                w_Window.Left = 0
                w_Window.Top = 0
            Else
                w_Window.Height = glUserOpt.w_Height
                w_Window.Width = glUserOpt.w_Width
                w_Window.Left = glUserOpt.w_Left
                w_Window.Top = glUserOpt.w_Top
            End If
        End If

        w_Window = Nothing

    End Sub

End Module
