' Runs on each gltmr_Internet tick. It handles a pending connection, drains the incoming messages,
' and then checks for link loss.
Imports System.Windows.Forms
Module Internet_Timer
    Public Sub Internet_Tick(ByVal sender As Object, ByVal e As EventArgs)
        If glInternet.ClientConnects = True Then
            ' The flag is cleared before Server_Connected runs, so each connection is handled
            ' once.
            glInternet.ClientConnects = False
            Server_Connected()
        End If
        If Not glInternet.Message = "" Then
            ' ProcessingMessage stops a tick from starting a second drain while one is still
            ' running.
            If Not glInternet.ProcessingMessage Then
                ProcessMessage()
            End If
        End If
        ' A link that dropped without an OVER is reported once what arrived before it is handled.
        If fLinkLost() Then ConnLost(False)
    End Sub

    Public Sub ProcessMessage()
        glInternet.ProcessingMessage = True
        Do
            ' Message is taken and cleared before dispatch. Anything that arrives during handling
            ' is picked up by the next pass.
            Dim sData As String = glInternet.Message
            glInternet.Message = ""
            If glInternet.AmIServer = True Then
                InternetServerData(sData)
            Else
                InternetClientData(sData)
            End If
        Loop Until glInternet.Message = ""
        glInternet.ProcessingMessage = False
    End Sub

End Module
