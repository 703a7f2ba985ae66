Imports System.Text
Imports System.IO

Module Internet_SocketStuff
    Public Sub Server_Connected()
        glInternet.Connected = True
        glInternet.AmIServer = True
        ShowChat()
    End Sub
    Public Sub Client_Connect()
        glInternet.Connected = True
        glInternet.AmIClient = True
        ShowChat()
        ' Only the client starts the 500 ms internet timer.
        gltmr_Internet.Interval = New TimeSpan(0, 0, 0, 0, 500)
        gltmr_Internet.Start()
    End Sub

    ''' <summary>
    ''' Offensive sends pass bOff = True. A second offensive message in a row is dropped, and any
    ''' other message clears the flag so the next offensive one goes out.
    ''' </summary>
    Public Sub SendMessage(ByVal Text As String, Optional ByVal bOff As Boolean = False)
        If bOff And glInternet.LastSendOff Then Exit Sub
        glInternet.LastSendOff = bOff

        ' Logged before the send, so the check file records a message even if the send then fails.
        IRNNew("Sent:- " & Text)

        Try
            _ServerOrClient.Send(Client.CommandEnum.Message, New String() {"#" & Text})
        Catch
            ' Any send failure is treated as a lost connection.
            ConnLost(False)
        End Try
    End Sub


End Module

Public Class StreamHelper
    ''' <summary>
    ''' ReadSum = -1 means no read sequence is in progress. Buffer is shared by all reads and
    ''' writes, so each call overwrites it.
    ''' </summary>
    Private Stream As IO.Stream, Buffer() As Byte, Portion As Integer, TargetReadSum As Integer = -1, ReadSum As Integer = -1, Encoding As Text.Encoding

    ''' <param name="BufSize">Read/Write buffer size. Common sizes are 1024, 8192 or 65536 bytes, for example.</param>
    Public Sub New(ByVal Stream As IO.Stream, ByVal BufSize As Integer, Optional ByVal Encoding As Text.Encoding = Nothing)
        Me.Stream = Stream
        ReDim Me.Buffer(BufSize - 1)
        Me.Encoding = If(Encoding, Text.Encoding.UTF8)
    End Sub

    ''' <summary> Reads all bytes of a stream, up to given number of bytes, and converts them to string using inner encoding. </summary>
    Public Function ReadToString(ByVal ByteCount As Integer) As String
        Me.TargetReadSum = ByteCount
        With New Text.StringBuilder
            While Me.Read()
                .Append(Me.Encoding.GetString(Me.Buffer, 0, Me.Portion))
            End While
            Return .ToString
        End With
    End Function

    ''' <summary> Reads inner buffer data from stream. Don't call this manually! </summary>
    Private Function Read() As Boolean
        ' The first call starts a sequence. Later calls end it once the previous read returned
        ' less than a full buffer, and reset state for the next use.
        If Me.ReadSum < 0 Then
            Me.ReadSum = 0
        Else
            If Me.Portion < Me.Buffer.Length Then Me.TargetReadSum = -1 : Me.ReadSum = -1 : Return 0
            If Me.TargetReadSum < 0 Then Throw New Exception(Me.GetType.Name & ": TargetReadSum not initialized")
        End If
        ' Asks only for what remains of the target. For example, a target of 10000 with an
        ' 8192-byte buffer reads 8192, then 1808; that short read ends the loop.
        Me.Portion = Me.Stream.Read(Me.Buffer, 0, Math.Min(Me.TargetReadSum - Me.ReadSum, Me.Buffer.Length))
        Me.ReadSum += Me.Portion
        Return 1
    End Function

    ''' <summary> Writes inner buffer data to target stream, up to given number of bytes. </summary>
    Public Sub CopyTo(ByVal Stream As IO.Stream, Optional ByVal Count As Integer = Integer.MaxValue)
        Me.TargetReadSum = Count
        While Me.Read()
            Stream.Write(Me.Buffer, 0, Me.Portion)
        End While
    End Sub

    ''' <summary> Reads data from Stream, up to given number of bytes, and copies it to inner stream. </summary>
    Public Sub Write(ByVal Stream As IO.Stream, Optional ByVal Count As Integer = Integer.MaxValue)
        ' Performs one Read only, so at most one buffer of data is copied per call. The bytes
        ' copied are added to glGlobal.Sent.
        Dim wr, sum As Integer
        wr = Stream.Read(Me.Buffer, 0, Math.Min(Count - sum, Me.Buffer.Length)) : sum += wr
        Me.Stream.Write(Me.Buffer, 0, wr)
        glGlobal.Sent += wr
    End Sub

    ''' <summary> Reads 4 bytes from stream, converts them to Integer and returns it. </summary>
    Public Function ReadInteger() As Integer
        Me.Stream.Read(Me.Buffer, 0, 4)
        Dim Values(0) As Integer
        ' BlockCopy uses the machine's byte order. The Integer overload of Write uses the same
        ' order, so both ends must share it.
        System.Buffer.BlockCopy(Me.Buffer, 0, Values, 0, 4)
        Return Values(0)
    End Function

    Public Function GetBytes(ByVal Msg As String) As Byte()
        Return Me.Encoding.GetBytes(Msg)
    End Function

    ''' <summary> Writes all given bytes to stream. </summary>
    Public Sub Write(ByVal Bytes() As Byte)
        Me.Stream.Write(Bytes, 0, Bytes.Length)
    End Sub

    ''' <summary> Converts Integer to 4 bytes and writes them to stream. </summary>
    Public Sub Write(ByVal Value As Integer)
        System.Buffer.BlockCopy(New Integer() {Value}, 0, Me.Buffer, 0, 4)
        Me.Stream.Write(Me.Buffer, 0, 4)
    End Sub

    ''' <summary> Encodes given string msg using inner encoding and writes it to stream. </summary>
    ''' <remarks> With UTF8 encoding, 1 unicode char can take up to 3 bytes. </remarks>
    Public Sub Write(ByVal Msg As String)
        With Me.Encoding.GetBytes(Msg)
            Me.Stream.Write(.ToArray, 0, .Length)
        End With
    End Sub
End Class
