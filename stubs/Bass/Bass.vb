' STAND-IN for the BASS audio library and its .NET wrapper (namespace Un4seen.Bass), which no
' package registry here serves. Sound output is a device, so nothing is played. What the sound
' code asks of BASS is kept honestly: whether it is initialised, a handle for every stream made
' from a file, each stream's flags, volume and state, and the error of the last call.
' A stream counts as playing for the length of its file (a WAV's length comes from its header,
' any other file is timed at 128 kbit/s), a looping stream until it is stopped, and an auto-free
' stream is freed once it has stopped. Only the members that the program calls are here.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO

Namespace Un4seen.Bass

    Public Enum BASSInit
        BASS_DEVICE_DEFAULT = 0
    End Enum

    <Flags>
    Public Enum BASSFlag
        BASS_SAMPLE_LOOP = 4
        BASS_STREAM_AUTOFREE = &H40000
    End Enum

    Public Enum BASSAttribute
        BASS_ATTRIB_VOL = 2
    End Enum

    Public Enum BASSActive
        BASS_ACTIVE_STOPPED = 0
        BASS_ACTIVE_PLAYING = 1
    End Enum

    ''' <summary>
    ''' What BASS_ErrorGetCode answers: the outcome of the last call.
    ''' </summary>
    Public Enum BASSError
        BASS_OK = 0
        BASS_ERROR_FILEOPEN = 2
        BASS_ERROR_HANDLE = 5
        BASS_ERROR_INIT = 8
        BASS_ERROR_ALREADY = 14
        BASS_ERROR_FILEFORM = 41
    End Enum

    Public NotInheritable Class BassNet

        Private Shared mEMail As String = "", mKey As String = ""

        ''' <summary>
        ''' The wrapper's registration only lifts its own start-up notice. This stand-in shows none,
        ''' so the details are kept and nothing depends on them.
        ''' </summary>
        Public Shared Sub Registration(ByVal eMail As String, ByVal registrationKey As String)
            mEMail = eMail
            mKey = registrationKey
        End Sub

        ''' <summary>
        ''' True skips the check that the wrapper and the native library versions match.
        ''' </summary>
        Public Shared Property OmitCheckVersion As Boolean

    End Class

    Public NotInheritable Class Bass

        Private Class c_Channel
            Public Flags As BASSFlag
            Public Volume As Single = 1
            Public Length As TimeSpan
            Public ReadOnly Played As New Stopwatch
        End Class

        Private Shared mInit As Boolean
        Private Shared mLibPath As String = ""
        Private Shared mError As BASSError = BASSError.BASS_OK
        Private Shared mNextHandle As Integer = 1
        Private Shared ReadOnly mChannels As New Dictionary(Of Integer, c_Channel)

        ''' <summary>
        ''' Loads the native library from the folder given. The stand-in has no native part, so it
        ''' only notes the folder; loading cannot fail.
        ''' </summary>
        Public Shared Function LoadMe(ByVal path As String) As Boolean
            mLibPath = path
            Return True
        End Function

        Public Shared Function BASS_Init(ByVal device As Integer, ByVal freq As Integer, ByVal flags As BASSInit, ByVal win As IntPtr) As Boolean
            If mInit Then Return Fail(BASSError.BASS_ERROR_ALREADY)
            mInit = True
            mError = BASSError.BASS_OK
            Return True
        End Function

        ''' <summary>
        ''' Frees every stream and leaves BASS uninitialised.
        ''' </summary>
        Public Shared Function BASS_Free() As Boolean
            If Not mInit Then Return Fail(BASSError.BASS_ERROR_INIT)
            mChannels.Clear()
            mInit = False
            mError = BASSError.BASS_OK
            Return True
        End Function

        Public Shared Function BASS_ErrorGetCode() As BASSError
            Return mError
        End Function

        ''' <summary>
        ''' Makes a stopped stream from a file and answers its handle, or 0 when BASS is not
        ''' initialised, the file can't be opened or a WAV file's header is not readable. A length
        ''' of 0 means up to the end of the file.
        ''' </summary>
        Public Shared Function BASS_StreamCreateFile(ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As BASSFlag) As Integer
            If Not mInit Then Fail(BASSError.BASS_ERROR_INIT) : Return 0
            FreeEnded()
            Dim chan As New c_Channel With {.Flags = flags}
            Try
                Using fs As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    If length <= 0 Then length = fs.Length - offset
                    If file.EndsWith(".wav", StringComparison.OrdinalIgnoreCase) Then
                        fs.Position = offset
                        chan.Length = WavLength(New BinaryReader(fs))
                        If chan.Length < TimeSpan.Zero Then Fail(BASSError.BASS_ERROR_FILEFORM) : Return 0
                    Else
                        chan.Length = TimeSpan.FromSeconds(length / 16000.0)     ' 128 kbit/s
                    End If
                End Using
            Catch ex As IOException
                Fail(BASSError.BASS_ERROR_FILEOPEN) : Return 0
            Catch ex As UnauthorizedAccessException
                Fail(BASSError.BASS_ERROR_FILEOPEN) : Return 0
            End Try
            Dim handle As Integer = mNextHandle
            mNextHandle += 1
            mChannels.Add(handle, chan)
            mError = BASSError.BASS_OK
            Return handle
        End Function

        Public Shared Function BASS_StreamFree(ByVal handle As Integer) As Boolean
            If Not mChannels.Remove(handle) Then Return Fail(BASSError.BASS_ERROR_HANDLE)
            mError = BASSError.BASS_OK
            Return True
        End Function

        Public Shared Function BASS_ChannelSetAttribute(ByVal handle As Integer, ByVal attrib As BASSAttribute, ByVal value As Single) As Boolean
            Dim chan As c_Channel = Find(handle)
            If chan Is Nothing Then Return False
            If attrib = BASSAttribute.BASS_ATTRIB_VOL Then chan.Volume = value
            Return True
        End Function

        ''' <summary>
        ''' Starts or resumes the stream; restart, or a stream already at its end, starts again from
        ''' the beginning.
        ''' </summary>
        Public Shared Function BASS_ChannelPlay(ByVal handle As Integer, ByVal restart As Boolean) As Boolean
            Dim chan As c_Channel = Find(handle)
            If chan Is Nothing Then Return False
            If restart OrElse chan.Played.Elapsed >= chan.Length Then chan.Played.Reset()
            chan.Played.Start()
            Return True
        End Function

        Public Shared Function BASS_ChannelStop(ByVal handle As Integer) As Boolean
            Dim chan As c_Channel = Find(handle)
            If chan Is Nothing Then Return False
            chan.Played.Stop()
            If (chan.Flags And BASSFlag.BASS_STREAM_AUTOFREE) <> 0 Then mChannels.Remove(handle)
            Return True
        End Function

        ''' <summary>
        ''' A freed or unknown handle counts as stopped, as in BASS.
        ''' </summary>
        Public Shared Function BASS_ChannelIsActive(ByVal handle As Integer) As BASSActive
            Dim chan As c_Channel = Find(handle)
            If chan Is Nothing OrElse Not chan.Played.IsRunning Then Return BASSActive.BASS_ACTIVE_STOPPED
            Return BASSActive.BASS_ACTIVE_PLAYING
        End Function

        ' Answers the stream of a handle after bringing its state up to date, or Nothing (error
        ' HANDLE) when there is no such stream or it was auto-freed at its end.
        Private Shared Function Find(ByVal handle As Integer) As c_Channel
            FreeEnded()
            Dim chan As c_Channel = Nothing
            If Not mChannels.TryGetValue(handle, chan) Then Fail(BASSError.BASS_ERROR_HANDLE) : Return Nothing
            mError = BASSError.BASS_OK
            Return chan
        End Function

        ' Stops every stream that has played to its end (a looping one never ends) and frees the
        ' auto-free ones among them.
        Private Shared Sub FreeEnded()
            Dim lFree As New List(Of Integer)
            For Each kv In mChannels
                Dim chan As c_Channel = kv.Value
                If chan.Played.IsRunning AndAlso (chan.Flags And BASSFlag.BASS_SAMPLE_LOOP) = 0 AndAlso chan.Played.Elapsed >= chan.Length Then
                    chan.Played.Stop()
                    If (chan.Flags And BASSFlag.BASS_STREAM_AUTOFREE) <> 0 Then lFree.Add(kv.Key)
                End If
            Next
            For Each h In lFree
                mChannels.Remove(h)
            Next
        End Sub

        ' Reads the RIFF chunks of a WAV file for its format and data size; a negative length
        ' means the header is not a WAV header.
        Private Shared Function WavLength(ByVal br As BinaryReader) As TimeSpan
            Try
                If ChunkID(br) <> "RIFF" Then Return TimeSpan.FromTicks(-1)
                br.ReadUInt32()
                If ChunkID(br) <> "WAVE" Then Return TimeSpan.FromTicks(-1)
                Dim bytesPerSecond As Long = 0
                Do
                    Dim id As String = ChunkID(br)
                    Dim size As Long = br.ReadUInt32()
                    If id = "data" Then
                        If bytesPerSecond <= 0 Then Return TimeSpan.FromTicks(-1)
                        Return TimeSpan.FromSeconds(size / bytesPerSecond)
                    End If
                    Dim skip As Long = size + (size And 1)
                    If id = "fmt " Then
                        If size < 16 Then Return TimeSpan.FromTicks(-1)
                        br.ReadBytes(8)
                        bytesPerSecond = br.ReadUInt32()
                        skip -= 12
                    End If
                    br.BaseStream.Seek(skip, SeekOrigin.Current)
                Loop
            Catch ex As EndOfStreamException
                Return TimeSpan.FromTicks(-1)
            End Try
        End Function

        Private Shared Function ChunkID(ByVal br As BinaryReader) As String
            Return Text.Encoding.ASCII.GetString(br.ReadBytes(4))
        End Function

        Private Shared Function Fail(ByVal code As BASSError) As Boolean
            mError = code
            Return False
        End Function

    End Class

End Namespace
