Imports System.IO

Module Library_AllProjects

    ''' <summary>
    ''' Shared generator for every local draw in fRand. Online games replace some of its draws with
    ''' server values.
    ''' </summary>
    Public glRG As New MTRandom(True)


    'define all population public variables
    Public glPath As String
    Public glUserPath As String
    Public glGraphicsPath As String
    Public glSATV9Path As String
    ''' <summary>
    ''' Set by LoadBass from the result of BASS_Init. UnLoadBass reads it so that BASS_Free is only
    ''' called after a successful init.
    ''' </summary>
    Public glSoundOK As Boolean

    Public Sub RegisterName(name As String, scopedElement As Object)
        ' If the first registration throws, the name is assumed to be in use already. It is
        ' unregistered and registered again so that it refers to scopedElement. A failure on the
        ' second attempt is not caught.
        Try
            glSeasonW.RegisterName(name, scopedElement)
        Catch ex As Exception
            glSeasonW.UnregisterName(name)
            glSeasonW.RegisterName(name, scopedElement)

        End Try

    End Sub

    ''' <summary>
    ''' The client and the server keep the same sequence by position. The server appends each value
    ''' it draws to Random1, and the client takes the value at its own counter instead of drawing
    ''' one. Both sides therefore need to call fRand(…, 1) in the same order. IRN is a label that
    ''' callers set beforehand. It is logged with the value through Internet_RN and then cleared.
    ''' </summary>
    Public Function fRand(uiR As UInt32, Optional iInternet As Integer = 0) As UInt32
        'returns a random number between 1 and uiR
        'iInternet = 0 (the default) means do not consider internet and games (for generating random names for example)
        'iInternet = 1 means check games and internet
        'if not connected over internet or game option is set to not use randoms then treat as above 
        'if connecected then use the server's random list
        Dim RN As UInt32
        Dim bNoGame As Boolean = False

        If iInternet = 1 Then
            If glGame(glGlobal.RTSGame).IRN = "" Then 'flag to set that we don't check for game - forced when this is not a varaible random generation, but set using a set number 1-n 
                bNoGame = True
            End If
        End If

        If iInternet = 1 And (glInternet.Connected And glInternet.AmIClient) Then
            ' The client's counter advances even when the list has no value at that index yet. A
            ' local fallback draw still uses up that position.
            glInternet.RandomNo1 += 1
            ' Random1 may still be filling from the server. If the counter is past UBound, the
            ' local generator is used for this call.
            If Not (UBound(glInternet.Random1) < glInternet.RandomNo1) Then
                'take the random no from the list received from the server (may be gradual load up of values)
                RN = CUInt(glInternet.Random1(glInternet.RandomNo1))
                Internet_RN.IRNNew(glGame(glGlobal.RTSGame).IRN & "= " & Format(RN, ""))
                glGame(glGlobal.RTSGame).IRN = ""

            Else
                RN = glRG.genrand_intRange(1, uiR)
            End If
        Else
            RN = glRG.genrand_intRange(1, uiR)
        End If

        ' Each call on the server grows Random1 by one element, keeping it preserved, and stores
        ' RN at the new counter position. Array index and counter always match.
        If iInternet = 1 And (glInternet.Connected And glInternet.AmIServer) Then
            glInternet.RandomNo1 += 1
            ReDim Preserve glInternet.Random1(glInternet.RandomNo1)
            glInternet.Random1(glInternet.RandomNo1) = RN
            Internet_RN.IRNNew(glGame(glGlobal.RTSGame).IRN & "= " & Format(RN, ""))
            glGame(glGlobal.RTSGame).IRN = ""
        End If

        ' The label is cleared on every internet call, including local fallback draws, so a stale
        ' label is never logged against a later value.
        If iInternet = 1 Then glGame(glGlobal.RTSGame).IRN = ""
        If bNoGame Then bNoGame = True
        Return RN
    End Function

    ''' <summary>
    ''' Turns a fractional value into a whole number, rounding up with a probability equal to the
    ''' first decimal. For example, sD = 3.46 gives iIN = 3, rounds to 3.5, and gives iCN = 5. An
    ''' online draw from fRand(10, 1) above 5 returns 3; otherwise it returns 4.
    ''' </summary>
    Public Function fAdjustDecimal(sD As Single) As Integer
        Dim iIN As Integer
        Dim iCN As Integer
        ' The whole part is taken before rounding. Rounding to one place can carry over, so 2.96
        ' becomes 3.0 with iCN = 0, and the next line returns 3 instead of iIN = 2.
        iIN = CInt(Int(sD))

        sD = CSng(Math.Round(sD, 1))
        iCN = CInt((sD - Int(sD)) * 10)
        If iCN = 0 Then Return CInt(Math.Round(sD))
        Internet_RN.IRN("Adjust Decimal")
        ' This uses an internet-aware draw, so client and server reach the same result and each
        ' call uses up one shared random position.
        If fRand(10, 1) > iCN Then Return iIN Else Return iIN + 1

    End Function


    ''' <summary>
    ''' Clamps February days in the stored schedule entry itself, so a day of 30 is written back as
    ''' 28 or 29. Other months rely on the database for valid days. The year test is the Gregorian
    ''' rule: 2000 and 2024 are leap years, 1900 is not.
    ''' </summary>
    Public Function fGetScheduleDate(sS As Integer) As Date
        Dim d As Date

        If glScheduleDB(sS).Month = 2 Then  ' all other months have their max value set in database
            If glScheduleDB(sS).Year Mod 4 = 0 And (glScheduleDB(sS).Year Mod 100 <> 0 Or glScheduleDB(sS).Year Mod 400 = 0) Then ' is February 29th
                If glScheduleDB(sS).Day > 29 Then glScheduleDB(sS).Day = 29

            Else
                If glScheduleDB(sS).Day > 28 Then glScheduleDB(sS).Day = 28
            End If
        End If

        ' The en-GB culture reads the string as day/month/year. For example, 5/3/2024 is 5 March.
        Dim myDate As String = Format(glScheduleDB(sS).Day, "") & "/" & Format(glScheduleDB(sS).Month, "") & "/" & Format(glScheduleDB(sS).Year, "")
        Try
            Dim US As New System.Globalization.CultureInfo("en-GB", True)
            d = Date.Parse(myDate, US)

        Catch ex As Exception
            ' After this message d still holds Date's default value (1 January year 1), and that
            ' value is returned.
            MsgBox("You've entered an invalid date")

        End Try
        Return d
    End Function

    ''' <summary>
    ''' Validates by letting Date.Parse with en-GB day/month/year ordering reject the combination.
    ''' For example, 31/4/2023 or 29/2/2023 returns False.
    ''' </summary>
    Public Function IsValidDate(D As Integer, M As Integer, Y As Integer) As Boolean
        Dim myDate As String = Format(D, "") & "/" & Format(M, "") & "/" & Format(Y, "")
        Try
            Dim US As New System.Globalization.CultureInfo("en-GB", True)
            Dim ss As Date = Date.Parse(myDate, US)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' iD runs from 0 for Sunday to 6 for Saturday, the same order as DayOfWeek. Values outside 0–6
    ''' throw IndexOutOfRangeException.
    ''' </summary>
    Public Function fGetDayName(iD As Integer) As String
        Dim strDays() As String = Split("Sunday:Monday:Tuesday:Wednesday:Thursday:Friday:Saturday", ":")
        Return strDays(iD)

    End Function
    ''' <summary>
    ''' iM is 1-based (1 = January), so it is shifted down by one to index the 0-based array.
    ''' </summary>
    Public Function fGetMonthName(iM As Integer) As String
        Dim strMonths() As String = Split("January:February:March:April:May:June:July:August:September:October:November:December", ":")
        Return strMonths(iM - 1)

    End Function
    ''' <summary>
    ''' Each name takes three characters, so iD = 2 starts at position 7 and gives "Tue". iD = 7
    ''' starts past the end, and Mid returns an empty string.
    ''' </summary>
    Public Function fGetDayNameShort(iD As Integer) As String
        Return Mid("SunMonTueWedThuFriSat", 1 + iD * 3, 3)


    End Function
    ''' <summary>
    ''' Same three-character slicing with a 1-based month. For example, iM = 12 starts at position
    ''' 34 and gives "Dec".
    ''' </summary>
    Public Function fGetMonthNameShort(iM As Integer) As String
        Return Mid("JanFebMarAprMayJunJulAugSepOctNovDec", 1 + (iM - 1) * 3, 3)


    End Function


    Public Sub LoadBass()
        'ensure latest version and registration details are set
        Un4seen.Bass.BassNet.Registration("registered.user@example.com", "BASS_REGISTRATION_KEY")
        Un4seen.Bass.BassNet.OmitCheckVersion = True

        'load the correct version of the dll for this machine
        If IntPtr.Size = 4 Then
            ' IntPtr.Size is 4 in a 32-bit process, so the native library is loaded from the
            ' folder matching the process bitness under glPath. If loading fails, only a message
            ' is shown. Init is still attempted, and its result decides glSoundOK.
            If Not Un4seen.Bass.Bass.LoadMe(glPath & "\Bass\32bit\") Then
                MsgBox("Could not load 32bit version of Bass")
            End If
        Else
            If Not Un4seen.Bass.Bass.LoadMe(glPath & "\Bass\64bit\") Then
                MsgBox("Could not load 64bit version of Bass")
            End If
        End If

        'initalise bass
        glSoundOK = Un4seen.Bass.Bass.BASS_Init(-1, 44100, Un4seen.Bass.BASSInit.BASS_DEVICE_DEFAULT, IntPtr.Zero)
    End Sub
    Public Sub UnLoadBass()
        If glSoundOK Then Un4seen.Bass.Bass.BASS_Free()
    End Sub

    ''' <summary>
    ''' Obj is ByRef because loading replaces the caller's reference with a newly built object. The
    ''' object passed must not be Nothing, because both helpers take the serializer type from
    ''' Obj.GetType.
    ''' </summary>
    Public Sub LSxml(ByRef Obj As Object, sFile As String, bLoad As Boolean)
        'calls sub to load or save and xml structure
        If bLoad Then
            DeSerializexml(Obj, sFile)
        Else
            Serializexml(Obj, sFile)

        End If

    End Sub
    ''' <summary>
    ''' Opening the file is retried after each failure, up to 10 failures, with a message each time.
    ''' FileMode.Create truncates an existing file. FileShare.None makes other opens of the file
    ''' fail while it is being written.
    ''' </summary>
    Public Sub Serializexml(ByRef sObj As Object, sFile As String)
        'to serialise an object and save to disk as xml

        Dim mySerialize As New System.Xml.Serialization.XmlSerializer(sObj.GetType)
        Dim bOK As Boolean = False
        Dim iError As Integer = 0
        Do
            Dim bError As Boolean = False
            Dim output As IO.FileStream = Nothing

            Try
                output = New IO.FileStream(sFile, IO.FileMode.Create, _
                            IO.FileAccess.Write, IO.FileShare.None)

            Catch
                MsgBox("File Error - " & sFile & vbCr & "Information only.  The program will try again")
                iError += 1
                bError = True
            Finally
                If Not bError Then
                    ' Once the file is open, bOK is set before writing. An exception from
                    ' Serialize is not retried: it leaves this sub after the stream is closed.
                    bOK = True
                    Try
                        mySerialize.Serialize(output, sObj)
                    Finally
                        output.Close()
                    End Try
                End If
            End Try
            DoEvents()

        Loop Until bOK = True Or iError = 10

        If bOK = False Then
            MsgBox("File Error - " & sFile)
        End If 'tried to write 10 times

    End Sub
    ''' <summary>
    ''' If the file does not exist, sObj is left untouched and no message is shown. Only opening is
    ''' retried, up to 10 failures. A parse error ends the attempt, propagates to the caller, and
    ''' the stream is still closed.
    ''' </summary>
    Public Sub DeSerializexml(ByRef sObj As Object, sFile As String)
        'to de serialise an object - create and xml stream and  load it into an object

        Dim myDeserialize As New System.Xml.Serialization.XmlSerializer(sObj.GetType)
        Dim bOK As Boolean = False
        Dim iError As Integer = 0
        If IO.File.Exists(sFile) Then
            Do
                Dim bError As Boolean = False
                Dim stream As IO.FileStream = Nothing

                Try
                    stream = New IO.FileStream(sFile, IO.FileMode.Open, _
                                IO.FileAccess.Read, IO.FileShare.None)

                Catch
                    MsgBox("File Error - " & sFile & vbCr & "Information only.  The program will try again")
                    iError += 1
                    bError = True
                Finally
                    If Not bError Then
                        bOK = True

                        Dim settings As New System.Xml.XmlReaderSettings
                        ' A file containing a DTD is rejected with an exception, and with no
                        ' resolver no external resource is fetched while reading.
                        settings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
                        settings.XmlResolver = Nothing
                        Try
                            ' The result replaces sObj through ByRef. The new object has the type
                            ' of the instance that was passed in.
                            sObj = myDeserialize.Deserialize(System.Xml.XmlReader.Create(stream, settings))
                        Finally
                            stream.Close()
                        End Try
                    End If
                End Try
                DoEvents()
            Loop Until bOK = True Or iError = 10

            If bOK = False Then
                MsgBox("File Error - " & sFile)
            End If 'tried to write 10 times

        End If 'file exists

    End Sub
    ''' <summary>
    ''' Same dispatch as LSxml but for the binary formatter. Saving is the default when bLoad is
    ''' omitted.
    ''' </summary>
    Public Sub LSBinary(ByRef Obj As Object, sFile As String, Optional bLoad As Boolean = False)
        'calls sub to load or save and binary structure
        If bLoad Then
            DeSerializeBinary(Obj, sFile)
        Else
            SerializeBinary(Obj, sFile)

        End If

    End Sub
    ''' <summary>
    ''' The magnitude is rounded and the sign restored, so positive and negative values round alike.
    ''' Math.Round defaults to banker's rounding: 2.5 gives 2, -2.5 gives -2, and 3.5 gives 4.
    ''' </summary>
    Public Sub RoundMe(ByRef sVal As Single, Optional sDP As Integer = 0)
        If sVal > 0 Then
            sVal = CSng(Math.Round(sVal, sDP))
        Else
            sVal = -CSng(Math.Round(-sVal, sDP))

        End If
    End Sub
    ''' <summary>
    ''' Same sign-symmetric banker's rounding to zero places, returned as an Integer. For example,
    ''' 2.5 returns 2 and -3.5 returns -4.
    ''' </summary>
    Public Function fRoundMe0(sVal As Single) As Integer
        If sVal > 0 Then
            sVal = CSng(Math.Round(sVal, 0))
        Else
            sVal = -CSng(Math.Round(-sVal, 0))

        End If
        Return CInt(sVal)
    End Function
    ''' <summary>
    ''' Sign-symmetric rounding to one decimal place, so -1.26 becomes -1.3.
    ''' </summary>
    Public Function fRoundMe1(sVal As Single) As Single
        If sVal > 0 Then
            sVal = CSng(Math.Round(sVal, 1))
        Else
            sVal = -CSng(Math.Round(-sVal, 1))

        End If
        Return sVal
    End Function

    ''' <summary>
    ''' Unlike the XML save, opening and writing sit in one Try. A formatter error is also counted
    ''' and retried, up to 10 failures. Each retry recreates the file from empty.
    ''' </summary>
    Public Sub SerializeBinary(ByRef sObj As Object, sFile As String)

        ' pass in an Object type and a file name to save to
        Dim bOK As Boolean = False
        Dim errCount As Integer = 0
        Dim output As IO.FileStream
        Dim blnFileOpen As Boolean = False
        Do
            Dim blnErr As Boolean = False


            Try

                output = New IO.FileStream(sFile, IO.FileMode.Create, _
                            IO.FileAccess.Write, IO.FileShare.None)
                blnFileOpen = True
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                formatter.Serialize(output, sObj)
                output.Close()


            Catch ex As Exception
                MsgBox("File Error - " & sFile & vbCr & "Information only.  The program will try again")
                errCount += 1
                blnErr = True

            Finally
                ' The stream is closed here only after a failure. On success it was already closed
                ' inside the Try.
                If Not blnErr Then
                    bOK = True
                Else
                    If blnFileOpen = True Then
                        Try
                            output.Close()

                        Catch

                        End Try
                    End If

                End If
            End Try
            DoEvents()

        Loop Until bOK Or errCount = 10

        If Not bOK Then
            MsgBox("File Error - " & sFile)
        End If 'tried to write 10 times

    End Sub
    ''' <summary>
    ''' Reading is retried on any error, up to 10 failures. A missing file leaves sObj unchanged
    ''' without a message.
    ''' </summary>
    Public Sub DeSerializeBinary(ByRef sObj As Object, sFile As String)

        Dim bOK As Boolean = False
        Dim errCount As Integer = 0
        Dim input As IO.FileStream
        Dim blnFileOpen As Boolean = False

        If IO.File.Exists(sFile) Then

            Do
                DoEvents()
                Dim blnErr As Boolean = False


                Try

                    input = New IO.FileStream(sFile, IO.FileMode.Open, _
                                IO.FileAccess.Read, IO.FileShare.None)
                    blnFileOpen = True
                    Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    ' The binder checks every type named in the stream before it is built. A
                    ' rejected type throws and counts as one failure, so a file containing such a
                    ' type fails on every attempt.
                    formatter.Binder = New SaveFileBinder
                    sObj = formatter.Deserialize(input)
                    input.Close()


                Catch ex As Exception
                    MsgBox("File Error - " & sFile & vbCr & "Information only.  The program will try again")
                    errCount += 1
                    blnErr = True

                Finally
                    If Not blnErr Then
                        bOK = True
                    Else
                        If blnFileOpen = True Then
                            Try
                                input.Close()

                            Catch

                            End Try
                        End If

                    End If
                End Try
                DoEvents()

            Loop Until bOK Or errCount >= 10

            If Not bOK Then
                MsgBox("File Error - " & sFile)
            End If 'tried to write 10 times

        End If

    End Sub

    ''' <summary>
    ''' DeSerializeBinary builds only the program's own types and the values, arrays and
    ''' collections they hold. Any other type named in a file stops the load, so a save file
    ''' cannot make the formatter create and run other classes.
    ''' </summary>
    Private Class SaveFileBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            ' Type.GetType returns Nothing for a name it cannot resolve. Unknown types are
            ' therefore refused in the same way as disallowed ones.
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName)
            If t Is Nothing OrElse Not fSaveFileType(t) Then Throw New System.Runtime.Serialization.SerializationException("Type not allowed in a save file - " & typeName)
            Return t
        End Function

        Private Shared Function fSaveFileType(t As Type) As Boolean
            ' Arrays and other element-carrying types are judged by their element. For example,
            ' Integer()() reduces to Integer, which is accepted.
            If t.HasElementType Then Return fSaveFileType(t.GetElementType)
            ' Every generic argument must pass on its own. Control then falls through so the
            ' generic definition itself is also checked. For example, List(Of Integer) passes
            ' through the namespace test, but Nullable(Of Integer) fails because its namespace is
            ' System.
            If t.IsGenericType Then
                For Each a As Type In t.GetGenericArguments
                    If Not fSaveFileType(a) Then Return False
                Next
            End If
            ' Types from the assembly containing this binder are accepted, including their enums.
            ' An enum such as DayOfWeek from the System namespace is refused.
            If t.Assembly Is GetType(SaveFileBinder).Assembly Then Return True
            If t.IsPrimitive Or t Is GetType(String) Or t Is GetType(Decimal) Or t Is GetType(Date) Then Return True
            ' The whole generic collection namespaces are allowed. These also cover the comparer
            ' types that dictionaries write into the stream. Point is matched by its full name
            ' only.
            Return t.Namespace = "System.Collections.Generic" Or t.Namespace = "System.Collections.ObjectModel" Or t.FullName = "System.Windows.Point"
        End Function
    End Class
    Public Function fIsFile(sFile As String) As Boolean

        If IO.File.Exists(sFile) Then
            Return True
        Else
            Return False
        End If


    End Function
    ''' <summary>
    ''' Only files directly inside sDir are deleted; subdirectories and their contents stay. A
    ''' missing directory is created first, which makes GetFiles succeed. A file that cannot be
    ''' deleted throws and stops the loop.
    ''' </summary>
    Public Sub RemoveFiles(sDir As String)
        'deletes all files inside a directory
        Dim sF As String

        If Not Directory.Exists(sDir) Then CreateDir(sDir)

        For Each sF In Directory.GetFiles(sDir)
            File.Delete(sF)

        Next


    End Sub
    Public Sub KillFile(sFile As String)
        'deletes the file if it exists

        If My.Computer.FileSystem.FileExists(sFile) Then
            File.Delete(sFile)
        End If


    End Sub
    Public Sub CreateDir(sD As String)


        Dim Temp As Microsoft.VisualBasic.MyServices.FileSystemProxy = My.Computer.FileSystem
        If Not Temp.DirectoryExists(sD) Then Temp.CreateDirectory(sD)
        Temp = Nothing

    End Sub
    ''' <summary>
    ''' A missing directory returns immediately. Otherwise the recursive delete is tried up to 50
    ''' times in a row with no pause, and a message is shown if all attempts fail.
    ''' </summary>
    Public Sub DeleteDirectory(sDir As String)
        Dim bOK As Boolean = True
        Dim iCount As Integer = 0

        If Not Directory.Exists(sDir) Then
            Return
        End If

        Do
            bOK = True
            Try
                Directory.Delete(sDir, True)

            Catch ex As Exception
                bOK = False
                iCount += 1

            End Try

        Loop Until iCount = 50 Or bOK = True

        If bOK = False Then MsgBox("Cannot Delete Directory" & vbCr & sDir)

    End Sub
    Public Sub CopyDirectory(ByVal SourcePath As String, ByVal DestPath As String)
        Dim SourceDir As New System.IO.DirectoryInfo(SourcePath)
        Dim DestDir As New System.IO.DirectoryInfo(DestPath)

        ' the source directory must exist, otherwise throw an exception
        If DestDir.Exists = False Then
            DestDir.Create()

        End If

        ' copy all the files into the new directory
        For Each fl As System.IO.FileInfo In SourceDir.GetFiles
            Try
                ' Overwrite is False, so files already in the destination are kept. Any copy error
                ' is swallowed, and that file is skipped silently.
                fl.CopyTo(System.IO.Path.Combine(DestDir.FullName, fl.Name), False)
            Catch


            End Try

        Next

        ' copy all the sub-directories using recursion
        For Each DirSource As System.IO.DirectoryInfo In SourceDir.GetDirectories
            ' Each subdirectory is copied by a recursive call, which creates the matching
            ' destination folder through the DestDir.Exists check.
            CopyDirectory(DirSource.FullName, System.IO.Path.Combine(DestDir.FullName, DirSource.Name))
        Next
    End Sub
    ''' <summary>
    ''' The suffix comes from the last digit: 21 gives "21st", 22 gives "22nd", 23 gives "23rd". The
    ''' teens are then corrected, for example 12 gives "12th".
    ''' </summary>
    Public Function fGetTH(sTH As Integer) As String
        'gets ordinal number of day

        Select Case sTH Mod 10
            Case 1
                fGetTH = Format(sTH, "") & "st"
            Case 2
                fGetTH = Format(sTH, "") & "nd"
            Case 3
                fGetTH = Format(sTH, "") & "rd"
            Case Else
                fGetTH = Format(sTH, "") & "th"
        End Select
        ' Only exactly 11, 12 and 13 are overridden, which covers the day numbers 1 to 31.
        If sTH = 11 Or sTH = 12 Or sTH = 13 Then fGetTH = Format(sTH, "") & "th"
        Return fGetTH
    End Function
    ''' <summary>
    ''' When the current game is in AutoPlay this returns at once, so automatic play runs without
    ''' pauses.
    ''' </summary>
    Public Sub Delay(dblSecs As Double)
        'cause a delay in processing and allows for doevents (stops screen freezing)
        If glGame(glGlobal.RTSGame).AutoPlay Then Exit Sub
        Dim sLogTime As Date
        Dim sCurrTime As Date
        Dim sTestTime As Date = Now
        sTestTime.AddSeconds(0.0000115740740740741)
        sCurrTime = Now
        sCurrTime = sCurrTime.AddSeconds(0.0000115740740740741)

        sLogTime = sCurrTime.AddSeconds(dblSecs)
        ' A busy wait that polls Now until the deadline passes, calling DoEvents on each pass. The
        ' CPU is not released during the wait.
        Do
            If Now > sLogTime Then Exit Do
            DoEvents()
        Loop

    End Sub
    ''' <summary>
    ''' The same wait as Delay without the AutoPlay check, for use where no game state applies.
    ''' </summary>
    Public Sub DelayNoGame(dblSecs As Double)
        'cause a delay in processing and allows for doevents (stops screen freezing)
      
        Dim sLogTime As Date
        Dim sCurrTime As Date
        Dim sTestTime As Date = Now
        sTestTime.AddSeconds(0.0000115740740740741)
        sCurrTime = Now
        sCurrTime = sCurrTime.AddSeconds(0.0000115740740740741)

        sLogTime = sCurrTime.AddSeconds(dblSecs)
        Do
            If Now > sLogTime Then Exit Do
            DoEvents()
        Loop

    End Sub

    ''' <summary>
    ''' With no return type declared, the function returns Object holding an Integer. The width band
    ''' is chosen first, and the height band then overwrites it, so height alone decides the base
    ''' size. For example, a 1296×864 window with the default 16 gives 14 from the width, then 11
    ''' from the height.
    ''' </summary>
    Public Function GetFontSize(Optional iSize As Integer = 16, Optional bPBP As Boolean = False)
        'returns the font size to set the global text to depending on the setup of the screen
        Dim iTText As Integer = iSize
        With glSeasonW
            If .ActualWidth < 800 Then
                iTText = iSize - 5
            ElseIf .ActualWidth >= 800 And .ActualWidth <= 1024 Then
                iTText = iSize - 4
            ElseIf .ActualWidth >= 1025 And .ActualWidth <= 1279 Then
                iTText = iSize - 3
            ElseIf .ActualWidth >= 1280 And .ActualWidth <= 1400 Then
                iTText = iSize - 2
            Else
                iTText = iSize
            End If
            If .ActualHeight < 600 Then
                iTText = iSize - 5
            ElseIf .ActualHeight >= 600 And .ActualHeight <= 767 Then
                iTText = iSize - 4
            ElseIf .ActualHeight >= 768 And .ActualHeight <= 1024 Then
                iTText = iSize - 5
            Else
                iTText = iSize
            End If
        End With

        'sample font size is 12
        'if screen resultion = 1296 * 864 then size = 11
        iTText += glUserOpt.FontAdd
        If bPBP Then iTText += glUserOpt.PBPFontAdd

        ' User offsets are added before the floor, so a negative FontAdd can lower the size to 5
        ' but no further.
        If iTText < 5 Then iTText = 5
        Return iTText
    End Function

    ''' <summary>
    ''' Scales a thickness designed for a 1080-pixel-high window to the current height, rounded to a
    ''' whole number with a minimum of 1. For example, 4 at 720 high gives 2.67, which rounds to 3.
    ''' </summary>
    Public Function GetThickness(iThick As Double) As Double
        Dim g As Integer = CInt((iThick / 1080) * glSeasonW.ActualHeight)
        If g < 1 Then g = 1
        Return g

    End Function

    ''' <summary>
    ''' Scales against a 1936 base height with no minimum, so small values can become 0. For
    ''' example, 20 at 1080 high gives 11.
    ''' </summary>
    Public Function fGetMargin(iM As Integer) As Integer
        Dim i As Integer = CInt((iM / 1936) * glSeasonW.ActualHeight)
        Return i

    End Function

    ''' <summary>
    ''' The colour is read as R + G×256 + B×65536. For example, 197121 gives R = 1 in this function,
    ''' with the other two returning G = 2 and B = 3. A negative Value gives a negative remainder,
    ''' and CByte throws OverflowException.
    ''' </summary>
    Public Function fRGB_R(Value As Long) As Byte
        'takes a color code and returns the R value
        Return CByte(Value Mod 256)

    End Function

    ''' <summary>
    ''' Int drops the fraction after dividing by 256. For 197121 that gives 770, and 770 Mod 256 is
    ''' 2.
    ''' </summary>
    Public Function fRGB_G(Value As Long) As Byte
        'takes a color code and returns the G value
        Return CByte(Int(Value / 256) Mod 256)

    End Function

    ''' <summary>
    ''' Dividing by 65536 keeps the third byte. For 197121 that gives 3.
    ''' </summary>
    Public Function fRGB_B(Value As Long) As Byte
        'takes a color code and returns the B value
        Return CByte(Int(Value / 256 / 256) Mod 256)

    End Function
    ''' <summary>
    ''' Loads the picture from a path or URI and adds it, centred with a scaled margin, to the given
    ''' grid cell and span. Any load or placement error shows a message, and nothing is added to the
    ''' grid.
    ''' </summary>
    Public Sub AddGridImage(g As System.Windows.Controls.Grid, Pic As String, Optional iRow As Integer = 0, Optional iCol As Integer = 0, Optional iRowspan As Integer = 1, Optional iColSpan As Integer = 1, Optional iMaxHeight As Integer = 0, Optional iHeight As Integer = 0)
        'the image to be used
        Dim bi As New System.Windows.Controls.Image
        Try
            Dim bi3 As New System.Windows.Media.Imaging.BitmapImage()
            bi3.BeginInit()
            ' OnLoad reads the whole image during EndInit, so the file is not held open
            ' afterwards. A missing file also fails inside this Try.
            bi3.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
            ' Pic must be an absolute path or URI; a relative string throws UriFormatException,
            ' which is caught below.
            bi3.UriSource = New Uri(Pic)
            bi3.EndInit()
            bi.Source = bi3
            ' Zero, the default, leaves the size to the grid layout. Only positive values set
            ' MaxHeight or Height.
            If iMaxHeight > 0 Then bi.MaxHeight = iMaxHeight
            If iHeight > 0 Then bi.Height = iHeight
            bi.Margin = New System.Windows.Thickness(GetThickness(4))
            bi.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
            bi.VerticalAlignment = System.Windows.VerticalAlignment.Center
            System.Windows.Controls.Grid.SetRow(bi, iRow)
            System.Windows.Controls.Grid.SetRowSpan(bi, iRowspan)
            System.Windows.Controls.Grid.SetColumn(bi, iCol)
            System.Windows.Controls.Grid.SetColumnSpan(bi, iColSpan)
            g.Children.Add(bi)
        Catch
            MsgBox("Error with picture " & Pic)

        End Try

    End Sub
        ''' <summary>
        ''' Same placement as AddGridImage, but for an image already loaded by the caller, so
        ''' nothing is read from disk. There is no error handling and no fixed Height option.
        ''' </summary>
        Public Sub AddGridImageF(g As System.Windows.Controls.Grid, Pic As System.Windows.Media.Imaging.BitmapImage, iRow As Integer, iCol As Integer, iRowspan As Integer, iColSpan As Integer, Optional iMaxHeight As Integer = 0)
        'the image to be used
        Dim bi As New System.Windows.Controls.Image
        bi.Source = Pic
        If iMaxHeight > 0 Then bi.MaxHeight = iMaxHeight
        bi.Margin = New System.Windows.Thickness(GetThickness(4))
        bi.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        bi.VerticalAlignment = System.Windows.VerticalAlignment.Center
        System.Windows.Controls.Grid.SetRow(bi, iRow)
        System.Windows.Controls.Grid.SetRowSpan(bi, iRowspan)
        System.Windows.Controls.Grid.SetColumn(bi, iCol)
        System.Windows.Controls.Grid.SetColumnSpan(bi, iColSpan)
        g.Children.Add(bi)


    End Sub

End Module
