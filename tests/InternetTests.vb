Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports Xunit
Imports Second_and_Ten

''' <summary>
''' The internet link (Internet_SocketStuff): StreamHelper over a file, and two Client ends on this
''' machine's loopback address, host made by Client.Listen and guest around a connected TcpClient,
''' as HostListen and ClientConnect make them. Sending a file is left out: it adds to glGlobal.Sent,
''' and the Globals module holds WPF types that Mono cannot load.
''' </summary>
Public Class InternetTests

    ''' <summary> Events as "A", "R:text" and "L", in the order the reading thread raised them. </summary>
    Private Shared Sub Watch(c As Client, events As BlockingCollection(Of String))
        AddHandler c.Accepted, Sub(s) events.Add("A")
        AddHandler c.Received, Sub(s, t) events.Add("R:" & t)
        AddHandler c.Lost, Sub(s) events.Add("L")
    End Sub

    Private Shared Function NextEvent(events As BlockingCollection(Of String)) As String
        Dim e As String = Nothing
        If Not events.TryTake(e, 10000) Then Return "(none)"
        Return e
    End Function

    ''' <summary> A host listening on a free loopback port, and a guest connected to it. </summary>
    Private Shared Function Connect(ByRef host As Client, hostEvents As BlockingCollection(Of String), ByRef guest As Client, guestEvents As BlockingCollection(Of String)) As TcpClient
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim iPort As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        host = Client.Listen(New IPEndPoint(IPAddress.Loopback, iPort))
        Watch(host, hostEvents)
        host.Start()
        Dim tcp As New TcpClient
        tcp.Connect(IPAddress.Loopback, iPort)
        guest = New Client(tcp)
        Watch(guest, guestEvents)
        guest.Start()
        Assert.Equal("A", NextEvent(hostEvents))
        Return tcp
    End Function

    <Fact> Public Sub StreamHelperReadsWhatItWroteAcrossBuffers()
        Dim sFile As String = IO.Path.GetTempFileName()
        Dim sText As String = New String("x"c, 10000) & "é"
        Using fs As New IO.FileStream(sFile, IO.FileMode.Create)
            Dim w As New StreamHelper(fs, 8192)
            w.Write(123456)
            w.Write(sText)
            w.Write(w.GetBytes("tail"))
        End Using
        Using fs As New IO.FileStream(sFile, IO.FileMode.Open)
            Dim r As New StreamHelper(fs, 8192)
            Assert.Equal(123456, r.ReadInteger())
            ' 10002 bytes: one full buffer and a short read, and not a byte of "tail".
            Assert.Equal(sText, r.ReadToString(10002))
            Dim rest As New IO.MemoryStream
            r.CopyTo(rest)
            Assert.Equal("tail", Text.Encoding.UTF8.GetString(rest.ToArray))
        End Using
        IO.File.Delete(sFile)
    End Sub

    ''' <summary>
    ''' Text longer than the link's buffer, with a two-byte character, goes each way whole, and the
    ''' host hears when the guest leaves. A closed link refuses to send, which SendMessage treats as
    ''' a lost connection.
    ''' </summary>
    <Fact> Public Sub LinkCarriesTextBothWaysAndReportsTheDrop()
        Dim hostEvents As New BlockingCollection(Of String), guestEvents As New BlockingCollection(Of String)
        Dim host As Client = Nothing, guest As Client = Nothing
        Connect(host, hostEvents, guest, guestEvents)
        Dim sLong As String = "#" & New String("y"c, 9000) & "é"

        guest.Send(Client.CommandEnum.Message, New String() {sLong})
        guest.Send(Client.CommandEnum.Message, New String() {"#PLAY"})
        host.Send(Client.CommandEnum.Message, New String() {"#OVER"})

        Assert.Equal("R:" & sLong, NextEvent(hostEvents))
        Assert.Equal("R:#PLAY", NextEvent(hostEvents))
        Assert.Equal("R:#OVER", NextEvent(guestEvents))
        guest.Dispose()
        Assert.Equal("L", NextEvent(hostEvents))
        Assert.Throws(Of InvalidOperationException)(Sub() guest.Send(Client.CommandEnum.Message, New String() {"#X"}))
        host.Dispose()
    End Sub

    ''' <summary>
    ''' Internet.zip sent by the other side lands in FileFolder whole, and a file that
    ''' cannot be opened sends nothing, so the link stays in step for the next message.
    ''' </summary>
    <Fact> Public Sub FilesArriveWholeAndAMissingOneSendsNothing()
        Dim hostEvents As New BlockingCollection(Of String), guestEvents As New BlockingCollection(Of String)
        Dim host As Client = Nothing, guest As Client = Nothing
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "s10net_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Dim tcp As TcpClient = Connect(host, hostEvents, guest, guestEvents)
        host.FileFolder = sDir

        Assert.ThrowsAny(Of IO.IOException)(Sub() guest.Send(Client.CommandEnum.TransferFile, New String() {IO.Path.Combine(sDir, "none.zip"), "Internet.zip"}))
        ' A file command as Send writes it, the content in one write.
        Dim content(20000) As Byte
        content(20000) = 9
        Dim raw As New StreamHelper(tcp.GetStream, 8192)
        Dim name() As Byte = raw.GetBytes("Internet.zip")
        raw.Write(CInt(Client.CommandEnum.TransferFile))
        raw.Write(name.Length)
        raw.Write(name)
        raw.Write(content.Length)
        raw.Write(content)
        guest.Send(Client.CommandEnum.Message, New String() {"#DONE"})

        Assert.Equal("R:#DONE", NextEvent(hostEvents))
        Assert.Equal(content, IO.File.ReadAllBytes(IO.Path.Combine(sDir, "Internet.zip")))
        Assert.Equal(1, IO.Directory.GetFiles(sDir).Length)
        host.Dispose()
        guest.Dispose()
        IO.Directory.Delete(sDir, True)
    End Sub

    ''' <summary>
    ''' The program only ever sends Internet.zip: a file under another name, or with a path, is not
    ''' written anywhere, and the link drops.
    ''' </summary>
    <Fact> Public Sub OtherFileNamesAndPathsAreRefused()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "s10net_" & Guid.NewGuid.ToString("N"))
        Dim sUser As String = IO.Path.Combine(sDir, "user")
        IO.Directory.CreateDirectory(sUser)
        For Each sName As String In {"FinalWhistle.txt", "../Internet.zip"}
            Dim hostEvents As New BlockingCollection(Of String), guestEvents As New BlockingCollection(Of String)
            Dim host As Client = Nothing, guest As Client = Nothing
            Dim raw As New StreamHelper(Connect(host, hostEvents, guest, guestEvents).GetStream, 8192)
            host.FileFolder = sUser
            Dim name() As Byte = raw.GetBytes(sName)
            raw.Write(CInt(Client.CommandEnum.TransferFile))
            raw.Write(name.Length)
            raw.Write(name)
            raw.Write(3)
            raw.Write(New Byte() {1, 2, 3})
            Assert.Equal("L", NextEvent(hostEvents))
            host.Dispose()
            guest.Dispose()
        Next
        Assert.Empty(IO.Directory.GetFiles(sDir, "*", IO.SearchOption.AllDirectories))
        IO.Directory.Delete(sDir, True)
    End Sub

End Class
