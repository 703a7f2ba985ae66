Imports System.Text
Imports System.IO

Module Internet_SocketStuff
    ''' <summary>
    ''' The link this side sends through. On the host it listens for the guest and then holds the
    ''' guest's connection; on the guest it is the connection to the host.
    ''' </summary>
    Public _ServerOrClient As Client
    ''' <summary> The guest's socket to the host (not used on the host). </summary>
    Public _TheClient As Net.Sockets.TcpClient
    ' Received text is handed to the UI thread through its Dispatcher and waits in glInternet.Message
    ' (a new guest in ClientConnects) for Internet_Tick. A dropped link waits in mLost.
    Private mDispatcher As System.Windows.Threading.Dispatcher
    Private mLost As Boolean

    ''' <summary>
    ''' Host: listens on the game port on every address of this machine, so a guest on the same
    ''' machine can connect to 127.0.0.1. The timer started here sees the guest arrive.
    ''' </summary>
    Public Sub HostListen()
        DisposeAll(_ServerOrClient)
        Try
            _ServerOrClient = Client.Listen(New Net.IPEndPoint(Net.IPAddress.Any, glInternet.Port))
        Catch ex As Net.Sockets.SocketException
            RooMessage("UNABLE TO HOST", "Port " & glInternet.Port & " is in use or blocked.", "", 2, True)
            ServerDisconnect()
            Exit Sub
        End Try
        StartLink()
        gltmr_Internet.Interval = New TimeSpan(0, 0, 0, 0, 100)
        gltmr_Internet.Start()
    End Sub

    ''' <summary>
    ''' Guest: connects to the address and port in glInternet (typed, or taken from a contact),
    ''' waiting at most 15 seconds. On failure the Connect panel comes back.
    ''' </summary>
    Public Sub ClientConnect()
        DisposeAll(_ServerOrClient)
        Dim tcp As New Net.Sockets.TcpClient
        Try
            Dim ar As IAsyncResult = tcp.BeginConnect(glInternet.IPAddress, glInternet.Port, Nothing, Nothing)
            If Not ar.AsyncWaitHandle.WaitOne(15000) Then Throw New TimeoutException
            tcp.EndConnect(ar)
        Catch
            tcp.Close()
            RooMessage("UNABLE TO CONNECT", "No host answered at " & glInternet.IPAddress & " port " & glInternet.Port & ".", "", 2, True)
            Display_Client()
            Exit Sub
        End Try
        ' A game file left from an earlier session must not pass for the next one.
        KillFile(glUserPath & "internet.zip")
        _TheClient = tcp
        _ServerOrClient = New Client(tcp)
        StartLink()
        Client_Connect()
    End Sub

    Private Sub StartLink()
        mDispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
        mLost = False
        With _ServerOrClient
            .FileFolder = glUserPath
            AddHandler .Accepted, AddressOf Link_Accepted
            AddHandler .Received, AddressOf Link_Received
            AddHandler .Lost, AddressOf Link_Lost
            .Start()
        End With
    End Sub

    ' These run on the link's own thread. Whatever a link no longer in use reports is dropped.
    Private Sub Link_Accepted(ByVal sender As Client)
        mDispatcher.BeginInvoke(New Action(Sub() If sender Is _ServerOrClient Then glInternet.ClientConnects = True))
    End Sub
    Private Sub Link_Received(ByVal sender As Client, ByVal Text As String)
        mDispatcher.BeginInvoke(New Action(Sub() If sender Is _ServerOrClient Then glInternet.Message &= Text))
    End Sub
    Private Sub Link_Lost(ByVal sender As Client)
        mDispatcher.BeginInvoke(New Action(Sub() If sender Is _ServerOrClient Then mLost = True))
    End Sub

    ''' <summary>
    ''' True once, when the link has dropped and all that came before the drop (an OVER, say) has
    ''' been handled, while this side still counts itself connected.
    ''' </summary>
    Public Function fLinkLost() As Boolean
        If Not mLost Or glInternet.ProcessingMessage Or glInternet.Message <> "" Then Return False
        mLost = False
        Return glInternet.Connected
    End Function

    Public Sub DisposeAll(ByVal Obj As IDisposable)
        If Obj IsNot Nothing Then Obj.Dispose()
    End Sub

    ''' <summary>
    ''' Fills glInternet.EP with this machine's IPv4 addresses on the game port. Loopback is listed
    ''' only when there is no other address.
    ''' </summary>
    Public Sub GetEPCollection()
        glInternet.EP.Clear()
        Try
            For Each a As Net.IPAddress In Net.Dns.GetHostAddresses(Net.Dns.GetHostName())
                If a.AddressFamily = Net.Sockets.AddressFamily.InterNetwork AndAlso Not Net.IPAddress.IsLoopback(a) Then glInternet.EP.Add(New Net.IPEndPoint(a, glInternet.Port))
            Next
        Catch ex As Net.Sockets.SocketException
        End Try
        If glInternet.EP.Count = 0 Then glInternet.EP.Add(New Net.IPEndPoint(Net.IPAddress.Loopback, glInternet.Port))
        glInternet.EPNo = 0
    End Sub

    ''' <summary> The address the host gives its guest: the chosen address of this machine. </summary>
    Public Function GetIP() As String
        Return glInternet.EP(glInternet.EPNo).Address.ToString
    End Function

    ''' <summary>
    ''' True when team iT (0 or 1) is coached on this side: always off line, otherwise only the
    ''' host's or the guest's own team.
    ''' </summary>
    Public Function AmIInternetTeam(ByVal iT As Integer) As Boolean
        If Not glInternet.Connected Then Return True
        If glInternet.AmIServer Then Return iT = glInternet.ServerTeam
        Return iT = glInternet.ClientTeam
    End Function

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

''' <summary>
''' One TCP link between two copies of the game, made by Listen on the host (it takes the first
''' guest to connect) or around the guest's connected TcpClient. A command goes out as an Integer
''' (CommandEnum), then its parts: text as a byte count and the UTF8 bytes, a file as its name, its
''' length and its content. The reading thread raises Accepted, Received and Lost; the owner moves
''' them to its own thread. No WPF or program globals are used here, except that sending a file
''' adds to glGlobal.Sent through StreamHelper.
''' </summary>
Public Class Client
    Implements IDisposable

    Public Enum CommandEnum
        Message = 1
        TransferFile = 2
    End Enum

    Public Event Accepted(ByVal sender As Client)
    Public Event Received(ByVal sender As Client, ByVal Text As String)
    Public Event Lost(ByVal sender As Client)

    ''' <summary> Folder the received Internet.zip is written to. </summary>
    Public FileFolder As String = ""

    Private Const BufSize As Integer = 8192
    Private mListener As Net.Sockets.TcpListener
    Private mTcp As Net.Sockets.TcpClient
    Private mReader, mWriter As StreamHelper
    Private mSendLock As New Object, mStateLock As New Object
    Private mDisposed As Boolean

    Public Sub New(ByVal Tcp As Net.Sockets.TcpClient)
        Attach(Tcp)
    End Sub

    Private Sub New(ByVal Listener As Net.Sockets.TcpListener)
        mListener = Listener
    End Sub

    Public Shared Function Listen(ByVal EP As Net.IPEndPoint) As Client
        Dim l As New Net.Sockets.TcpListener(EP)
        l.Start()
        Return New Client(l)
    End Function

    ''' <summary> Starts the reading thread; a listening link first waits for its guest. </summary>
    Public Sub Start()
        Dim t As New System.Threading.Thread(AddressOf Run)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub Attach(ByVal Tcp As Net.Sockets.TcpClient)
        Tcp.NoDelay = True
        ' Reads and writes run on different threads, so each has its own helper and buffer.
        mReader = New StreamHelper(Tcp.GetStream, BufSize)
        mWriter = New StreamHelper(Tcp.GetStream, BufSize)
        mTcp = Tcp
    End Sub

    Private Sub Run()
        Try
            If mTcp Is Nothing Then
                Dim tcp As Net.Sockets.TcpClient = mListener.AcceptTcpClient()
                SyncLock mStateLock
                    If mDisposed Then tcp.Close() : Exit Sub
                    ' One guest per session: nobody else is let in.
                    mListener.Stop()
                    Attach(tcp)
                End SyncLock
                RaiseEvent Accepted(Me)
            End If
            Do
                Select Case ReadInteger()
                    Case CommandEnum.Message
                        RaiseEvent Received(Me, ReadText())
                    Case CommandEnum.TransferFile
                        ' The program only ever sends Internet.zip; any other name, or a path, is refused.
                        Dim sName As String = ReadText()
                        If sName <> "Internet.zip" Then Throw New IO.InvalidDataException("Unexpected file")
                        Dim sPath As String = IO.Path.Combine(FileFolder, sName)
                        Dim lLength As Integer = ReadInteger()
                        ' Written aside and moved in whole, so the file is never seen half written.
                        Using fs As New IO.FileStream(sPath & ".part", IO.FileMode.Create)
                            ReadInto(fs, lLength)
                        End Using
                        If IO.File.Exists(sPath) Then IO.File.Delete(sPath)
                        IO.File.Move(sPath & ".part", sPath)
                    Case Else
                        Throw New IO.InvalidDataException("Unknown command")
                End Select
            Loop
        Catch
            If Not mDisposed Then RaiseEvent Lost(Me)
        End Try
    End Sub

    ''' <summary> Reads exactly Count bytes into Target; the link closing first is an error. </summary>
    Private Sub ReadInto(ByVal Target As IO.Stream, ByVal Count As Integer)
        Dim lDone As Long = 0
        Do While lDone < Count
            Dim lBefore As Long = Target.Position
            ' At most one buffer per CopyTo, which reads until that much arrived or the link closed.
            mReader.CopyTo(Target, CInt(Math.Min(Count - lDone, BufSize - 1)))
            If Target.Position = lBefore Then Throw New IO.EndOfStreamException
            lDone += Target.Position - lBefore
        Loop
    End Sub

    Private Function ReadBytes(ByVal Count As Integer) As Byte()
        Dim ms As New IO.MemoryStream
        ReadInto(ms, Count)
        Return ms.ToArray
    End Function

    Private Function ReadInteger() As Integer
        ' Same byte order as StreamHelper.Write(Integer), which the other side used.
        Return BitConverter.ToInt32(ReadBytes(4), 0)
    End Function

    Private Function ReadText() As String
        Return Encoding.UTF8.GetString(ReadBytes(ReadInteger()))
    End Function

    Private Sub WriteText(ByVal Msg As String)
        Dim b() As Byte = mWriter.GetBytes(If(Msg, ""))
        mWriter.Write(b.Length)
        mWriter.Write(b)
    End Sub

    ''' <summary>
    ''' Message: Data(0) is the text. TransferFile: Data(0) is the file to send, Data(1) the name the
    ''' other side saves it under. Throws when the link is closed or broken.
    ''' </summary>
    Public Sub Send(ByVal Command As CommandEnum, ByVal Data() As String)
        If mDisposed Or mTcp Is Nothing Then Throw New InvalidOperationException("Not connected")
        Dim fs As IO.FileStream = Nothing
        ' The file is opened first, so a missing file sends nothing at all.
        If Command = CommandEnum.TransferFile Then fs = New IO.FileStream(Data(0), IO.FileMode.Open, IO.FileAccess.Read)
        Try
            SyncLock mSendLock
                mWriter.Write(CInt(Command))
                If fs Is Nothing Then
                    WriteText(Data(0))
                Else
                    WriteText(Data(1))
                    mWriter.Write(CInt(fs.Length))
                    Do While fs.Position < fs.Length
                        Dim lBefore As Long = fs.Position
                        mWriter.Write(fs, CInt(fs.Length - fs.Position))
                        If fs.Position = lBefore Then Throw New IO.EndOfStreamException
                    Loop
                End If
            End SyncLock
        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try
    End Sub

    ''' <summary> Closes the listener and the connection; the reading thread then ends quietly. </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock mStateLock
            If mDisposed Then Return
            mDisposed = True
            If mListener IsNot Nothing Then mListener.Stop()
            If mTcp IsNot Nothing Then
                Try
                    mTcp.Client.Shutdown(Net.Sockets.SocketShutdown.Both)
                Catch
                End Try
                mTcp.Close()
            End If
        End SyncLock
    End Sub
End Class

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
        Dim Dec As Text.Decoder = Me.Encoding.GetDecoder()
        With New Text.StringBuilder
            While Me.Read()
                Dim Chars(Dec.GetCharCount(Me.Buffer, 0, Me.Portion) - 1) As Char
                Dec.GetChars(Me.Buffer, 0, Me.Portion, Chars, 0)
                .Append(Chars)
            End While
            Return .ToString
        End With
    End Function

    ''' <summary> Reads inner buffer data from stream. Don't call this manually! </summary>
    Private Function Read() As Boolean
        ' The first call starts a sequence. Later calls end it once the target is reached or the
        ' stream has ended, and reset state for the next use.
        If Me.ReadSum < 0 Then
            Me.ReadSum = 0
        Else
            If Me.TargetReadSum < 0 Then Throw New Exception(Me.GetType.Name & ": TargetReadSum not initialized")
            If Me.Portion = 0 OrElse Me.ReadSum >= Me.TargetReadSum Then Me.TargetReadSum = -1 : Me.ReadSum = -1 : Return 0
        End If
        ' Asks only for what remains of the target. For example, a target of 10000 with an
        ' 8192-byte buffer reads 8192, then 1808; reaching the target ends the loop.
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
        Dim Got As Integer = 0
        While Got < 4
            Dim n As Integer = Me.Stream.Read(Me.Buffer, Got, 4 - Got)
            If n = 0 Then Throw New IO.EndOfStreamException()
            Got += n
        End While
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
