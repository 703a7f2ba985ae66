' Prepares the application at startup by choosing the user data folder, creating its folder tree,
' seeding missing user files, and loading the options, lookup tables, stadium lists and graphics
' that later screens read from shared globals. InitialLoad runs the steps in a fixed order: user
' path first, then the folder tree, then the timers, options and tables, and finally the skin
' brushes. Install data is read from glPath and user data from glUserPath, so a wrong user path
' sends every later read or write to the wrong place. SortStadiums keeps index arrays that must be
' rebuilt whenever the stadium lists change. The remaining routines are standalone helpers that
' fetch roster pages, print team summaries to debug output, or append stadium rows.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.IO
Imports System.IO.Compression
Imports System.Net


Module m_Startup_InitialLoad
    ''' <summary>
    ''' Fills the shared path globals, folders and tables in one pass. Each later step depends on
    ''' glUserPath and glPath being settled first, so steps should not be moved above the path
    ''' resolution block.
    ''' </summary>
    Public Sub InitialLoad()
        Dim glPath1 As String
        Dim glPath2 As String
        Dim glAppDataDir As String

        ' Turns off hardware-accelerated rendering for every WPF window in the process, so all
        ' drawing goes through the software renderer.
        System.Windows.Media.RenderOptions.ProcessRenderMode = Interop.RenderMode.SoftwareOnly


        '================================== Create User folders

        glPath = AppDomain.CurrentDomain.BaseDirectory
        ' glSATV9Path stays a Program Files subfolder only when the expected executable is present
        ' there; otherwise it becomes an empty string, which other code can test to see whether
        ' that install exists.
        glSATV9Path = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\Second and Ten V7\"
        '===== Check that SAT is installed
        If Not IO.File.Exists(glSATV9Path & "SecondandTenv9.exe") Then glSATV9Path = ""
        glUserPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Second and Ten\" 'This generally unused but used if there is a redirect.
        glGraphicsPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Second and Ten\"
        ' The roaming AppData folder has priority: when its subfolder exists, it becomes the user
        ' path, and both the redirect file and the user-directory file are ignored, while graphics
        ' stay under My Documents.
        glAppDataDir = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)

        '==== Check for AppData
        If IO.Directory.Exists(glAppDataDir & "\Second and Ten\") Then
            ' The path is kept with a trailing backslash, like the My Documents default, because
            ' several later concatenations such as "data\Pool.txt" and "Test1" add no separator of
            ' their own.
            glUserPath = glAppDataDir & "\Second and Ten\"

        Else
            '================================== Check if we have a redirect

            If IO.File.Exists(glUserPath & "Redirect.txt") Then
                ' Only the first line of Redirect.txt is read and used exactly as written, so a
                ' stored path without a trailing separator makes the logo check below look in the
                ' wrong folder.
                Dim f0 As New FileStream(glUserPath & "Redirect.txt", FileMode.Open)
                Dim r0 As New StreamReader(f0)
                glUserPath = r0.ReadLine
                r0.Close()
                f0.Close()
                ' Graphics follow the redirect only when the redirected folder already holds at
                ' least one PNG logo; Dir returns an empty string when nothing matches, and in
                ' that case glGraphicsPath stays under My Documents.
                glPath1 = Dir(glUserPath & "pictures\logos\*.png")
                If glPath1 <> "" Then glGraphicsPath = glUserPath
            End If

            ' SATUserDirectory.txt is checked after the redirect file, so when both exist, its
            ' first line replaces the redirected path.
            glPath2 = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\"
            Dim glPath3 = glPath2 & "SATUserDirectory.txt"


            '==== Check user folder

            If IO.File.Exists(glPath3) Then
                Dim f0 As New FileStream(glPath3, FileMode.Open)
                Dim r0 As New StreamReader(f0)
                glUserPath = r0.ReadLine
                r0.Close()
                f0.Close()
                ' The Master and Master_C folders are created before CopyMasterFilesMain, which
                ' copies files into them and needs both targets to exist.
                CreateDir(glUserPath & "\Master")
                CreateDir(glUserPath & "\Master_C")
                CopyMasterFilesMain()
                glPath1 = Dir(glUserPath & "pictures\logos\*.png")
                If glPath1 <> "" Then glGraphicsPath = glUserPath
            End If


        End If

        ' The register object is built only after the user path is final, so RegisterAppSen runs
        ' against the chosen folder.
        glRegister = New c_Register
        RegisterAppSen()

        '==================================

        CreateDir(glUserPath)
        ' The whole user tree is created on every start. Each call is made even when the folder
        ' already exists, so the list must stay tolerant of folders that are already present.
        CreateDir(glUserPath & "\CrashDump")
        CreateDir(glUserPath & "\Encyclopedia")

        CreateDir(glUserPath & "\data")
        CreateDir(glUserPath & "\data\Franchises")
        CreateDir(glUserPath & "\ScheduleImport")
        CreateDir(glUserPath & "\ScheduleImportC")

        CreateDir(glUserPath & "\seasons")
        CreateDir(glUserPath & "\Seasons_C")

        CreateDir(glUserPath & "\TempTeam")
        CreateDir(glUserPath & "\TempTeam_C")

        CreateDir(glUserPath & "\StatTeam")
        CreateDir(glUserPath & "\StatTeam_C")

        CreateDir(glUserPath & "\Draft")
        CreateDir(glUserPath & "\Draft_C")

        CreateDir(glUserPath & "\DraftPool")
        CreateDir(glUserPath & "\DraftPool_C")

        ' Windows file names ignore case, so "Teams" and the "teams\..." paths below resolve to
        ' the same folder, and the year subfolders land inside it.
        CreateDir(glUserPath & "\Teams")

        CreateDir(glUserPath & "\teams_C")
        CreateDir(glUserPath & "\teams_C\Other")
        CreateDir(glUserPath & "\teams_C\1900-1949")
        CreateDir(glUserPath & "\teams_C\1950-1959")
        CreateDir(glUserPath & "\teams_C\1960-1969")
        CreateDir(glUserPath & "\teams_C\1970-1979")
        CreateDir(glUserPath & "\teams_C\1980-1989")
        CreateDir(glUserPath & "\teams_C\1980-1989")
        CreateDir(glUserPath & "\teams_C\1990-1994")
        CreateDir(glUserPath & "\teams_C\1995-1999")
        CreateDir(glUserPath & "\teams_C\2000")
        CreateDir(glUserPath & "\teams_C\2001")
        CreateDir(glUserPath & "\teams_C\2002")
        CreateDir(glUserPath & "\teams_C\2003")
        CreateDir(glUserPath & "\teams_C\2004")
        CreateDir(glUserPath & "\teams_C\2005")
        CreateDir(glUserPath & "\teams_C\2006")
        CreateDir(glUserPath & "\teams_C\2007")
        CreateDir(glUserPath & "\teams_C\2008")
        CreateDir(glUserPath & "\teams_C\2009")
        CreateDir(glUserPath & "\teams_C\2010")
        CreateDir(glUserPath & "\teams_C\2011")
        CreateDir(glUserPath & "\teams_C\2012")
        CreateDir(glUserPath & "\teams_C\2013")
        CreateDir(glUserPath & "\teams_C\2014")
        CreateDir(glUserPath & "\teams_C\2015")
        CreateDir(glUserPath & "\teams_C\2016")
        CreateDir(glUserPath & "\teams_C\2017")
        CreateDir(glUserPath & "\teams_C\2018")
        CreateDir(glUserPath & "\teams_C\2019")
        CreateDir(glUserPath & "\teams_C\2020")
        CreateDir(glUserPath & "\teams_C\2021")
        CreateDir(glUserPath & "\teams_C\2022")
        CreateDir(glUserPath & "\teams_C\2023")
        CreateDir(glUserPath & "\teams_C\2024")
        CreateDir(glUserPath & "\teams_C\2025")

        CreateDir(glUserPath & "\teams\Other")
        CreateDir(glUserPath & "\teams\1900-1949")
        CreateDir(glUserPath & "\teams\1950-1959")
        CreateDir(glUserPath & "\teams\1960-1969")
        CreateDir(glUserPath & "\teams\1970-1979")
        CreateDir(glUserPath & "\teams\1980-1989")
        CreateDir(glUserPath & "\teams\1980-1989")
        CreateDir(glUserPath & "\teams\1990-1994")
        CreateDir(glUserPath & "\teams\1995-1999")
        CreateDir(glUserPath & "\teams\2000")
        CreateDir(glUserPath & "\teams\2001")
        CreateDir(glUserPath & "\teams\2002")
        CreateDir(glUserPath & "\teams\2003")
        CreateDir(glUserPath & "\teams\2004")
        CreateDir(glUserPath & "\teams\2005")
        CreateDir(glUserPath & "\teams\2006")
        CreateDir(glUserPath & "\teams\2007")
        CreateDir(glUserPath & "\teams\2008")
        CreateDir(glUserPath & "\teams\2009")
        CreateDir(glUserPath & "\teams\2010")
        CreateDir(glUserPath & "\teams\2011")
        CreateDir(glUserPath & "\teams\2012")
        CreateDir(glUserPath & "\teams\2013")
        CreateDir(glUserPath & "\teams\2014")
        CreateDir(glUserPath & "\teams\2015")
        CreateDir(glUserPath & "\teams\2016")
        CreateDir(glUserPath & "\teams\2017")
        CreateDir(glUserPath & "\teams\2018")
        CreateDir(glUserPath & "\teams\2019")
        CreateDir(glUserPath & "\teams\2020")
        CreateDir(glUserPath & "\teams\2021")
        CreateDir(glUserPath & "\teams\2022")
        CreateDir(glUserPath & "\teams\2023")
        CreateDir(glUserPath & "\teams\2024")
        CreateDir(glUserPath & "\teams\2025")

        CreateDir(glUserPath & "\Internet_Files")

        CreateDir(glUserPath & "\Backup")
        CreateDir(glUserPath & "\Backup_C")
        ' Master and Master_C are requested again here because only the user-directory branch
        ' created them earlier; on the AppData and default paths this is where they first appear.
        CreateDir(glUserPath & "\Master")
        CreateDir(glUserPath & "\Master_C")

        CreateDir(glUserPath & "\Import_V9")
        CreateDir(glUserPath & "\Import_V9C")

        CreateDir(glUserPath & "\Pictures")

        CreateDir(glUserPath & "\Pictures\Cheer")
        CreateDir(glUserPath & "\Pictures\Coaches")
        CreateDir(glUserPath & "\Pictures\Fields")
        CreateDir(glUserPath & "\Pictures\Helmets")
        CreateDir(glUserPath & "\Pictures\Logos")
        CreateDir(glUserPath & "\Pictures\Players")
        CreateDir(glUserPath & "\Pictures\PlayersC")
        CreateDir(glUserPath & "\Pictures\Stadiums")
        CreateDir(glUserPath & "\Pictures\Uniforms")
        CreateDir(glUserPath & "\Pictures\Commentary")
        CreateDir(glUserPath & "\Pictures\Splash")

        CreateDir(glUserPath & "\Sounds")
        CreateDir(glUserPath & "\Sounds\Songs")
        CreateDir(glUserPath & "\Sounds\Commercials")
        CreateDir(glUserPath & "\Sounds\Program_Intros")
        CreateDir(glUserPath & "\Sounds\Game_Intros")
        CreateDir(glUserPath & "\Sounds\Touchdown")
        CreateDir(glUserPath & "\Sounds\Custom")


        '================================== Set up Timer ticks

        AddHandler gltmr_Signal.Tick, AddressOf Signal_Tick
        ' Handlers are attached with AddHandler and never removed, so calling InitialLoad a second
        ' time would attach each tick handler twice and run it twice per tick.
        AddHandler gltmr_SATIntro.Tick, AddressOf SATIntro_Tick
        AddHandler gltmr_Animate.Tick, AddressOf Animate_Tick
        AddHandler gltmr_Splash.Tick, AddressOf Splash_Tick
        AddHandler gltmr_Internet.Tick, AddressOf Internet_Tick


        ' The draft pool file is seeded from the installed franchise data only when the user has
        ' none, so an existing user copy is never overwritten.
        If Not IO.File.Exists(glUserPath & "data\Pool.txt") Then FileCopy(glPath & "data\Draft\ProFranchises.dat", glUserPath & "data\Pool.txt")


        LoadGlobalOptions()

        '================================== Setup player abilities of SetSpeed

        glGlobal.PenCount = New Integer(30, 1) {}

        LoadBass()
        SetDemo()
        ' LSxml is called with True here, as for the other loads in this module; Fix2019Stadiums
        ' calls the binary counterpart with False after appending rows, to write the list back.
        glOptions = New c_Options()
        LSxml(glOptions, glPath & "Data\Options.xml", True)

        ' The encyclopedia switch is forced on and saved right away, so a stored off value does
        ' not survive a restart.
        LoadUserOptions()
        glUserOpt.EncON = True 'Encyclopeda switched on by default
        SaveUserOptions()

        ' LoadTables reads only from the install folder and throws if any expected table file is
        ' missing, which stops the rest of startup.
        LoadTables()
        GetSeasons()

        ' The test flag is true only when a "Test1" folder sits directly under the user path; this
        ' relies on the trailing separator on glUserPath.
        glGlobal.Test = IO.Directory.Exists(glUserPath & "Test1")

        ' Both commentary data sets come from the install folder, not the user folder.
        DeSerializeBinary(glCommD, glPath & "data\CommD.s10")
        DeSerializeBinary(glCommH, glPath & "data\CommH.s10")

        'Load StadiumsDB

        glPath1 = glUserPath & "Data\StadiumsP.s10"
        Dim Strng As String
        ' The pro stadium list lives in the user folder. When the file is absent, the list is
        ' reset to a single blank entry at index 0, and all real stadiums are 1-based.
        If File.Exists(glPath1) Then
            LSBinary(glStadiumsPDB, glPath1, True)
            For i = 1 To glStadiumsPDB.Count - 1
                ' Dome is clamped into 0..1; for example, a stored 3 becomes 1 and -2 becomes 0.
                ' Index 0 is skipped because it is the blank placeholder.
                If glStadiumsPDB(i).Dome < 0 Then glStadiumsPDB(i).Dome = 0
                If glStadiumsPDB(i).Dome > 1 Then glStadiumsPDB(i).Dome = 1
                ' Builds a comma-separated line of index, name, city, team and years for each
                ' stadium, which goes only to debug output.
                Strng = Format(i)
                With glStadiumsPDB(i)
                    Strng = Strng & "," & .Name & "," & .City & "," & .Team & "," & .Years
                End With
                Debug.Print(Strng)
            Next
        Else
            ' With just the placeholder, Count is 1, so SortStadiums exits early and the sort
            ' array holds only zeros.
            glStadiumsPDB.Clear()
            glStadiumsPDB.Add(New c_StadiumDB())
        End If

        ' The sort index must be rebuilt after every load or change of the stadium list, because
        ' it stores positions into the list.
        SortStadiums(False)

        ' The college stadium list follows the same rules as the pro list: user-folder file, blank
        ' entry at index 0, Dome clamped to 0..1.
        glPath1 = glUserPath & "Data\StadiumsC.s10"
        If File.Exists(glPath1) Then
            LSBinary(glStadiumsCDB, glPath1, True)
            For i = 1 To glStadiumsCDB.Count - 1
                If glStadiumsCDB(i).Dome < 0 Then glStadiumsCDB(i).Dome = 0
                If glStadiumsCDB(i).Dome > 1 Then glStadiumsCDB(i).Dome = 1
                Strng = Format(i)
                With glStadiumsCDB(i)
                    Strng = Strng & "," & .Name & "," & .City & "," & .Team & "," & .Years
                End With
            Next
        Else
            glStadiumsCDB.Clear()
            glStadiumsCDB.Add(New c_StadiumDB())
        End If

        ' College stadiums are ordered by team name, while pro stadiums are ordered by city.
        SortStadiums(True)
        ' Both weather profile sets are read from the install folder, the college set first and
        ' then the pro set.
        DeSerializeBinary(glWeatherProfilesC, glPath & "Data\WeatherprofilesC.dat")

        For id = 1 To glWeatherProfilesC.Count - 1
        Next

        DeSerializeBinary(glWeatherProfilesP, glPath & "Data\Weatherprofiles.dat")


        ' Graphics are loaded after the tables and options because LoadGraphics reads from the
        ' install pictures folder through glPath.
        LoadGraphics()
        ' The upper bounds give 401 by 9, 101 by 21 and 101 by 21 elements, and every cell starts
        ' at zero on each start.
        glTestPunt = New Integer(400, 8) {}
        glTestPuntNew = New Integer(100, 20) {}
        glTestPuntSuccess = New Integer(100, 20) {}
        Dim Path As String = glPath & "Data\Skin.xml"
        LSxml(glSkin, Path, True)

        ' The brushes are built from the skin colours just loaded, so this block must stay after
        ' the skin load; a later change to glSkin does not update these brushes.
        With glGlobal
            .fBrush = New SolidColorBrush(glSkin.Fore)
            .hBrush = New SolidColorBrush(glSkin.High)
            .bBrush = New SolidColorBrush(glSkin.Back_D)

        End With

    End Sub


    ''' <summary>
    ''' Sends one .saz file from the user folder to an FTP folder by reading the whole file into
    ''' memory and writing it to the request stream in a single call.
    ''' </summary>
    Public Sub TestFTPUPload()
        Dim _FileName As String = "TestUploadNew.saz"
        Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create("ftp://ftp.gb.stackcp.com/public_html/sat_internet/" & _FileName), FtpWebRequest)

        request.Credentials = New NetworkCredential("FTP_USERNAME", "FTP_PASSWORD")
        request.Method = WebRequestMethods.Ftp.UploadFile

        ' ReadAllBytes throws if the named file is not in the user folder, before any network
        ' request data is written.
        Dim bFile() As Byte = System.IO.File.ReadAllBytes(glUserPath & "2021 FCS.saz")

        Dim reqStream As Stream = request.GetRequestStream()

        reqStream.Write(bFile, 0, bFile.Length)

        reqStream.Close()
        reqStream.Dispose()
    End Sub
    ''' <summary>
    ''' Downloads one remote file and always saves it as Internet.zip in the user folder, whatever
    ''' the remote name is.
    ''' </summary>
    Public Sub DownloadFileTest()
        Dim bFileName As String

        ' These ServicePointManager settings apply to every later web request in the process, not
        ' only to this download.
        ServicePointManager.Expect100Continue = True
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        bFileName = "http://www.gamefiles.example/sat_internet/TestUploadNew.saz"


        'Delete the file from the folder
        KillFile(glUserPath & "Internet.zip")


        ' The old copy is deleted first, so a failed download leaves no stale Internet.zip behind.
        Dim bFilePath As String = glUserPath & "Internet.zip"

        'Download from URL


        Dim myWebClient As New System.Net.WebClient
        myWebClient.DownloadFile(bFileName, bFilePath)

    End Sub

    Public Sub ExportForATR()
        Dim fs1 As FileStream

        Dim s1 As StreamWriter
    End Sub

    ''' <summary>
    ''' Reads a saved page from ourlads.txt in the user folder and prints one "code,id" pair per
    ''' roster link to debug output. It returns at once when the file is absent.
    ''' </summary>
    Public Sub OurLads()

        Dim FS1 As FileStream
        Dim S1 As StreamReader

        If IO.File.Exists(glUserPath & "ourlads.txt") = False Then Exit Sub

        FS1 = New FileStream(glUserPath & "ourlads.txt", FileMode.Open)
        S1 = New StreamReader(FS1)

        While Not S1.EndOfStream

            Dim SArray() As String
            Dim StDB As New c_StadiumDB
            ' Element 0 is the text before the first "Roster" marker, so the loop starts at 1. For
            ' example, a piece holding "href='roster.aspx?s=ABC&id=123'>" splits to
            ' "ABC&id=123'>", then to "ABC" and "123'>", and prints "ABC,123".
            SArray = Split(S1.ReadLine, "Roster")
            For vl1 As Integer = 1 To UBound(SArray)
                ' Each piece after a marker must contain the href prefix and "&id=", or indexing
                ' element 1 throws.
                Dim SArray1() As String = Split(SArray(vl1), "href='roster.aspx?s=", -1, vbBinaryCompare)
                Dim SArray2() As String = Split(SArray1(1), "&id=", -1, vbBinaryCompare)
                SArray2(1) = Replace(SArray2(1), "'>", "", 1, -1, vbBinaryCompare)
                Debug.Print(SArray2(0) & "," & SArray2(1))
            Next
        End While

        S1.Close()
        FS1.Close()
    End Sub

    ''' <summary>
    ''' For each "code,name" line in the pro codes file, it fetches that team's roster page once,
    ''' extracts player rows from it, and appends them to one shared all.txt file.
    ''' </summary>
    Public Sub DownLoadTestPro()

        Dim FS0 As FileStream = New FileStream(glUserPath & "ourladcodespro.txt", FileMode.Open)
        Dim S0 As StreamReader = New StreamReader(FS0)

        While Not S0.EndOfStream

            Dim SArray() As String
            Dim StDB As New c_StadiumDB
            ' Each input line needs at least two comma fields: field 0 goes into the page address
            ' and field 1 names the cached file and fills the last output column.
            SArray = Split(S0.ReadLine, ",")


            'Get team file

            Dim TLink As String = "https://www.ourlads.com/nfldepthcharts/roster/" & SArray(0)
            ' Pages are cached by team name in a fixed subfolder of the user path, and that folder
            ' and its "small" subfolder must already exist.
            Dim TFileName As String = glUserPath & "Ourlads - 2025-Pro\" & SArray(1) & ".html"
            ServicePointManager.Expect100Continue = True
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ' A page is downloaded only when no cached copy exists, with a 2000 ms timeout and
            ' overwrite allowed, so rerunning reuses earlier downloads.
            If File.Exists(TFileName) = False Then
                My.Computer.Network.DownloadFile(TLink, TFileName, "", "", False, 2000, True)

            End If


            Dim FS1 As New FileStream(TFileName, FileMode.Open) 'Create stubs file
            Dim S1 As New StreamReader(FS1)
            Dim bFound As Boolean = False
            ' Scanning stops at the first line holding the table-body marker, so only that line's
            ' rows are extracted from each page.
            While Not S1.EndOfStream And Not bFound

                Dim line As String = S1.ReadLine

                If InStr(line, "ctl00_phContent_dcTBody") > 0 Then
                    ' Splitting on the player link prefix leaves one piece per player link; only
                    ' pieces starting with "/" are real links, while element 0 is the text before
                    ' the first link.
                    Dim SArray1() As String = Split(line, "https://www.ourlads.com/nfldepthcharts/player", , vbBinaryCompare)

                    ' The output is opened in Append mode, so every run adds to all.txt, and
                    ' repeated runs repeat rows.
                    Dim FS2 As New FileStream(glUserPath & "Ourlads - 2025-Pro\small\all.txt", FileMode.Append) 'Create stubs file
                    Dim S2 As New StreamWriter(FS2)

                    For vl As Integer = 0 To UBound(SArray1)
                        If Left(SArray1(vl), 1) = "/" Then
                            Dim SArray2() As String = Split(SArray1(vl), ">")
                            ' For example, the piece "/a>B</a>c>d>E</td>" splits on ">" into "/a",
                            ' "B</a", "c", "d", "E</td" and "", and writes "B,E,<team name>"; a
                            ' piece with fewer than five ">" throws.
                            Dim SLine As String = Replace(SArray2(1), "</a", "") & "," & Replace(SArray2(4), "</td", "") & "," & SArray(1)
                            If SLine <> "" Then S2.WriteLine(SLine)
                        End If
                    Next

                    S2.Close()
                    FS2.Close()
                    bFound = True
                End If

            End While
            S1.Close()
            FS1.Close()


        End While


        S0.Close()
        FS0.Close()

    End Sub

    ''' <summary>
    ''' College counterpart of DownLoadTestPro: the page address uses both input fields, the cache
    ''' and output are named by field 0, and each team gets its own output file.
    ''' </summary>
    Public Sub DownLoadTest()

        Dim FS0 As FileStream = New FileStream(glUserPath & "ourladcodes.txt", FileMode.Open)
        Dim S0 As StreamReader = New StreamReader(FS0)

        While Not S0.EndOfStream

            Dim SArray() As String
            Dim StDB As New c_StadiumDB
            SArray = Split(S0.ReadLine, ",")


            'Get team file

            Dim TLink As String = "https://www.ourlads.com/ncaa-football-depth-charts/roster/" & SArray(0) & "/" & SArray(1)
            ' Each input line needs at least two comma fields, because both go into the address;
            ' the cached page is named by field 0 only.
            Dim TFileName As String = glUserPath & "Ourlads - 2025\" & SArray(0) & ".html"
            ServicePointManager.Expect100Continue = True
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            If File.Exists(TFileName) = False Then
                My.Computer.Network.DownloadFile(TLink, TFileName, "", "", False, 2000, True)

            End If


            Dim FS1 As New FileStream(TFileName, FileMode.Open) 'Create stubs file
            Dim S1 As New StreamReader(FS1)
            Dim bFound As Boolean = False
            While Not S1.EndOfStream And Not bFound

                Dim line As String = S1.ReadLine

                If InStr(line, "ctl00_phContent_dcTBody") > 0 Then
                    Dim SArray1() As String = Split(line, "https://www.ourlads.com/ncaa-football-depth-charts/player", , vbBinaryCompare)

                    ' FileMode.Create replaces the team's file on each run, so unlike the pro
                    ' routine, repeated runs do not pile up rows.
                    Dim FS2 As New FileStream(glUserPath & "Ourlads - 2025\small\" & SArray(0) & ".txt", FileMode.Create) 'Create stubs file
                    Dim S2 As New StreamWriter(FS2)

                    For vl As Integer = 0 To UBound(SArray1)
                        If Left(SArray1(vl), 1) = "/" Then
                            Dim SArray2() As String = Split(SArray1(vl), ">")
                            ' Takes the text after the first ">" and the seventh ">" segment
                            ' (index 6), so each linked piece needs at least six ">" characters;
                            ' no team column is added.
                            Dim SLine As String = Replace(SArray2(1), "</a", "") & "," & Replace(SArray2(6), "</td", "")
                            If SLine <> "" Then S2.WriteLine(SLine)
                        End If
                    Next

                    S2.Close()
                    FS2.Close()
                    bFound = True
                End If

            End While
            S1.Close()
            FS1.Close()


        End While


        S0.Close()
        FS0.Close()

    End Sub

    ''' <summary>
    ''' Copies .saz files from the Documents master folders into the current user path, adding only
    ''' names the user path lacks. This never overwrites a user copy, and both target folders must
    ''' already exist.
    ''' </summary>
    Public Sub CopyMasterFilesMain()

        Dim strpath2 = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Second and Ten\"
        ' The comparison ignores case, so when the user path is the Documents folder itself, there
        ' is nothing to copy and the routine returns.
        If LCase(glUserPath) = LCase(strpath2) Then Exit Sub

        Debug.Print(glUserPath)
        Debug.Print(strpath2)
        '===== Check that there are getFiles

        If IO.Directory.Exists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Second and Ten") = False Then Exit Sub

        '================== Copy master files from documents\second and ten to appdata

        Dim DirInfo1 As DirectoryInfo
        Dim FileInfo1 As FileInfo()
        Dim File1 As FileInfo

        ' The master and master_c subfolders must exist under the Documents folder, because
        ' DirectoryInfo.GetFiles throws on a missing directory.
        DirInfo1 = New DirectoryInfo(strpath2 & "master")
        FileInfo1 = DirInfo1.GetFiles("*.saz")
        For Each File1 In FileInfo1
            ' Existing files in the user path win. A changed master file with the same name is not
            ' copied again.
            If File.Exists(glUserPath & "master\" & File1.Name) = False Then
                FileCopy(strpath2 & "master\" & File1.Name, glUserPath & "master\" & File1.Name)
            End If
        Next


        DirInfo1 = New DirectoryInfo(strpath2 & "master_c")
        FileInfo1 = DirInfo1.GetFiles("*.saz")
        For Each File1 In FileInfo1
            If File.Exists(glUserPath & "master_c\" & File1.Name) = False Then
                FileCopy(strpath2 & "master_c\" & File1.Name, glUserPath & "master_c\" & File1.Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scans the college team folders and prints, for each distinct team key, how many .T10 files
    ''' it has and which years they cover.
    ''' </summary>
    Public Sub GetTeamList()
        Dim strPath As String = glUserPath & "Teams_C\"

        ' Row 0 holds the team key, row 1 the file count as text, and rows 1900 to 2030 a "Y" mark
        ' per year. Columns are teams in order of first sight, up to 1000.
        Dim InArray(2030, 1000) As String

        Dim InNewTeam = 0
        For vl1 As Integer = 1 To 23

            Dim DirInfo1 As DirectoryInfo
            Dim FileInfo1 As FileInfo()
            Dim File1 As FileInfo

            ' The folder names come from Display_Exhibition.TeamDir for indexes 1 to 23, and every
            ' one must exist under Teams_C or GetFiles throws.
            DirInfo1 = New DirectoryInfo(strPath & Display_Exhibition.TeamDir(vl1))
            FileInfo1 = DirInfo1.GetFiles()
            For Each File1 In FileInfo1

                ' The extension test is case-sensitive, so a file ending in lower-case "t10" is
                ' skipped.
                If Right(File1.Name, 3) = "T10" Then
                    ' For example, "1985_Alpha_1.T10" splits into "1985", "Alpha" and "1.T10": the
                    ' key is "Alpha" and row 1985 of that column is marked. A name without an
                    ' underscore throws on element 1.
                    Dim SArray() As String = Split(File1.Name, "_")
                    Dim index = 0
                    For vl2 As Integer = 1 To InNewTeam
                        If InArray(0, vl2) = SArray(1) Then
                            index = vl2
                            Exit For
                        End If
                    Next
                    If index = 0 Then
                        InNewTeam = InNewTeam + 1
                        index = InNewTeam
                    End If
                    InArray(0, index) = SArray(1)
                    ' Each file raises the stored count by one. Val reads the earlier text and the
                    ' sum is stored back as text, so after two files the cell holds "2".
                    InArray(1, index) = Val(InArray(1, index)) + 1
                    InArray(Val(SArray(0)), index) = "Y"

                End If

            Next



        Next

        For vl1 As Integer = 1 To InNewTeam
            Dim strLine As String = InArray(0, vl1) & ":" & InArray(1, vl1) & ":"
            Dim strYears As String = ""
            ' Only rows 1900 and above are printed, so years are listed in ascending order, for
            ' example "Alpha:2:1985, 1990".
            For vl2 As Integer = 1900 To UBound(InArray, 1)
                If InArray(vl2, vl1) = "Y" Then
                    If strYears <> "" Then strYears = strYears & ", "
                    strYears = strYears & vl2
                End If
            Next
            Debug.Print(strLine & strYears)


        Next


    End Sub

    Public Sub Fix2019Stadiums()
        Dim Strng As String = glUserPath & "Data\StadiumsC.s10"
        LSBinary(glStadiumsCDB, Strng, True)

        Dim FS1 As New FileStream(glUserPath & "StatTeam_C\Data_2019\Stadiums.txt", FileMode.Open)
        Dim S1 As New StreamReader(FS1)

        Dim StSplit() As String
        While Not S1.EndOfStream
            Dim StDB As New c_StadiumDB
            ' Each line must hold eight colon-separated fields: name, city, capacity, surface,
            ' dome, weather, years, team. A shorter line throws, and Val turns non-numeric fields
            ' into 0.
            StSplit = Split(S1.ReadLine, ":")
            With StDB
                .Name = StSplit(0)
                .City = StSplit(1)
                .Capacity = Val(StSplit(2))
                .Surface = Val(StSplit(3))
                .Dome = Val(StSplit(4))
                .Weather = Val(StSplit(5))
                .Years = StSplit(6)
                .Team = StSplit(7)
            End With
            glStadiumsCDB.Add(StDB)

        End While


        S1.Close()
        FS1.Close()

        ' The list is written back in full. Running this twice appends the same rows twice, and
        ' Dome values are clamped only on the next load in InitialLoad.
        LSBinary(glStadiumsCDB, Strng, False)

    End Sub

    ''' <summary>
    ''' Builds a 1-based index array into the college or pro stadium list, ordered
    ''' case-insensitively by team (college) or by city (pro); the lists themselves are not
    ''' reordered.
    ''' </summary>
    Public Sub SortStadiums(ByVal bCollege As Boolean)
        If bCollege Then
            ' This first resize leaves a zeroed two-slot array when only the placeholder exists,
            ' so callers always find an array to index.
            ReDim glStadiumSortC(1)
            If glStadiumsCDB.Count = 1 Then Exit Sub
            ReDim glStadiumSortC(glStadiumsCDB.Count - 1)
            ' Each slot starts by pointing at its own list position; slot 0 is unused, matching
            ' the blank stadium at index 0.
            For vl As Integer = 1 To glStadiumsCDB.Count - 1
                glStadiumSortC(vl) = vl
            Next

            Dim bsorted As Boolean = False
            ' This is a bubble sort over indexes that repeats until a pass makes no swap. For
            ' example, teams "b", "A", "c" at 1..3 start as 1,2,3; the first pass swaps to 2,1,3
            ' and the second pass confirms the order A, b, c.
            Do
                bsorted = True
                For vl As Integer = 1 To glStadiumsCDB.Count - 1 - 1
                    Dim bSwap As Boolean = False
                    'Set bSwap = True if order differs
                    If LCase(glStadiumsCDB(glStadiumSortC(vl)).Team) > LCase(glStadiumsCDB(glStadiumSortC(vl + 1)).Team) Then bSwap = True
                    If bSwap Then
                        Dim Temp As Integer = glStadiumSortC(vl)
                        glStadiumSortC(vl) = glStadiumSortC(vl + 1)
                        glStadiumSortC(vl + 1) = Temp
                        bsorted = False
                    End If
                Next
            Loop Until bsorted


        Else
            ' The pro branch mirrors the college one but compares lower-cased City values instead
            ' of Team.
            ReDim glStadiumSortP(1)
            If glStadiumsPDB.Count = 1 Then Exit Sub
            ReDim glStadiumSortP(glStadiumsPDB.Count - 1)
            For vl As Integer = 1 To glStadiumsPDB.Count - 1
                glStadiumSortP(vl) = vl
            Next

            Dim bsorted As Boolean = False
            Do
                bsorted = True
                For vl As Integer = 1 To glStadiumsPDB.Count - 1 - 1
                    Dim bSwap As Boolean = False
                    'Set bSwap = True if order differs
                    If LCase(glStadiumsPDB(glStadiumSortP(vl)).City) > LCase(glStadiumsPDB(glStadiumSortP(vl + 1)).City) Then bSwap = True
                    If bSwap Then
                        Dim Temp As Integer = glStadiumSortP(vl)
                        glStadiumSortP(vl) = glStadiumSortP(vl + 1)
                        glStadiumSortP(vl + 1) = Temp
                        bsorted = False
                    End If
                Next
            Loop Until bsorted

        End If
    End Sub
    Public Sub LoadGraphics()


        '=====================================================================

        LoadFootballs()

        ' The penalty flag image is read from the install pictures folder, and a missing file
        ' throws during startup.
        glGlobal.Flag = New BitmapImage(New Uri(glPath & "pictures\penalty_flag.png"))
    End Sub
    ''' <summary>
    ''' Loads every install-folder lookup table into shared globals. Many tables are read with fixed
    ''' line counts, so each data file must have at least that many lines in the expected order;
    ''' ReadLine past the end yields Nothing, and Val of that gives 0.
    ''' </summary>
    Public Sub LoadTables()

        Dim Fs0 As FileStream
        Dim s0 As StreamReader
        Dim Ln0 As String
        Dim i, j, vl1, vl2 As Integer
        Dim Strng As String

        ' Player report files store eight lines per entry: title, two header lines, stats, team
        ' stats, DP, sort value and qualify value. glRep is cleared first and has no placeholder,
        ' so its entries start at index 0.
        glRep.Clear()
        Fs0 = New FileStream(glPath + "data\Stats\PlayerRepDB.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        While Not s0.EndOfStream
            glRep.Add(New c_Rep)
            glRep(glRep.Count - 1).Title = s0.ReadLine
            glRep(glRep.Count - 1).Header(0) = s0.ReadLine
            glRep(glRep.Count - 1).Header(1) = s0.ReadLine
            glRep(glRep.Count - 1).Stats = s0.ReadLine
            glRep(glRep.Count - 1).TStats = s0.ReadLine
            glRep(glRep.Count - 1).DP = s0.ReadLine
            glRep(glRep.Count - 1).Sort = Val(s0.ReadLine)
            glRep(glRep.Count - 1).Qualify = Val(s0.ReadLine)
        End While
        s0.Close()
        Fs0.Close()
        '================================================= Load GoForIt table

        ReDim glTables.GoForIt(0)
        ' The array is grown by one slot per line with Preserve, which leaves slot 0 empty and
        ' makes the table 1-based.
        Fs0 = New FileStream(glPath & "data\Tables\AIGoForItNew.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        i = 0
        While Not s0.EndOfStream
            i = i + 1
            ReDim Preserve glTables.GoForIt(i)
            glTables.GoForIt(i) = s0.ReadLine

        End While
        s0.Close()
        Fs0.Close()


        i = 0
        ' Each line gives a title and three numbers. For example, "Passing,10,5,1" fills
        ' glEncIndTitleMenu(i) with "Passing" and glEncIndMin(i,0..2) with 10, 5 and 1. These
        ' arrays are sized elsewhere, so a file longer than their bound throws.
        Fs0 = New FileStream(glPath & "data\Encyclopedia\IndMinimum.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        While Not s0.EndOfStream
            i = i + 1
            Ln0 = s0.ReadLine
            Dim SArray() As String = Split(Ln0, ",")
            glEncIndTitleMenu(i) = SArray(0)
            For j = 1 To 3
                glEncIndMin(i, j - 1) = Val(SArray(j))
            Next
        End While
        s0.Close()
        Fs0.Close()


        i = 0
        Fs0 = New FileStream(glPath & "data\Encyclopedia\IndTitles.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        While Not s0.EndOfStream
            i = i + 1
            Ln0 = s0.ReadLine
            Dim SArray() As String = Split(Ln0, ",")
            glEncIndTitleMain(i) = SArray(0)
        End While
        s0.Close()
        Fs0.Close()

        '================================================= Load TeamMinimum table

        i = 0
        Fs0 = New FileStream(glPath & "data\Encyclopedia\TeamMinimum.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        While Not s0.EndOfStream
            i = i + 1
            Ln0 = s0.ReadLine
            Dim SArray() As String = Split(Ln0, ",")
            glEncTeamTitleMenu(i) = SArray(0)
            For j = 1 To 3
                glEncTeamMin(i, j - 1) = Val(SArray(j))
            Next
        End While
        s0.Close()
        Fs0.Close()


        i = 0
        Fs0 = New FileStream(glPath & "data\Encyclopedia\TeamTitles.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        While Not s0.EndOfStream
            i = i + 1
            Ln0 = s0.ReadLine
            Dim SArray() As String = Split(Ln0, ",")
            glEncTeamTitleMain(i) = SArray(0)

        End While
        s0.Close()
        Fs0.Close()
        '=====================================================Load Season Tables
        '=====================================================Load Super Seasons

        glRepSSP.Clear()
        ' Unlike glRep, the super-season list gets a blank entry at index 0 first, so its real
        ' entries start at 1.
        glRepSSP.Add(New c_Rep)
        Fs0 = New FileStream(glPath + "data\Stats\SSPlayerRepDB.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        While Not s0.EndOfStream
            glRepSSP.Add(New c_Rep)
            glRepSSP(glRepSSP.Count - 1).Title = s0.ReadLine
            glRepSSP(glRepSSP.Count - 1).Header(0) = s0.ReadLine
            glRepSSP(glRepSSP.Count - 1).Header(1) = s0.ReadLine
            glRepSSP(glRepSSP.Count - 1).Stats = s0.ReadLine
            glRepSSP(glRepSSP.Count - 1).TStats = s0.ReadLine
            glRepSSP(glRepSSP.Count - 1).DP = s0.ReadLine
            glRepSSP(glRepSSP.Count - 1).Sort = Val(s0.ReadLine)
            glRepSSP(glRepSSP.Count - 1).Qualify = Val(s0.ReadLine)
        End While
        s0.Close()
        Fs0.Close()

        ' Exactly 1329 lines fill slots 0 to 1328; this table alone is 0-based.
        Fs0 = New FileStream(glPath & "data\ScheduleFF.net", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 0 To 1328

            glLFSchedule(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()


        '=============== Load Profile table

        Fs0 = New FileStream(glPath + "data\Tables\Profile.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        i = 1
        Dim SArray1() As String
        With glTables
            ' There are nine rows of thirteen comma values, and the value at position j-1 on a row
            ' lands in column j, so the table is 1-based on both axes.
            For i = 1 To 9
                SArray1 = Split(s0.ReadLine, ",")
                For j = 1 To 13
                    .Profile(i, j) = Val(SArray1(j - 1))
                Next
            Next
        End With
        s0.Close()
        Fs0.Close()

        '=============== Load Stat Rep table

        Fs0 = New FileStream(glPath + "data\Stats\TSRep.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        ' The fixed counts that follow (30, 34, 115, 24, 52) must match the line counts of their
        ' files, and extra lines at the end are ignored.
        For i = 1 To 30
            glTables.TSRep(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()

        '=============== Load Stat Rep Team table

        Fs0 = New FileStream(glPath + "data\Stats\TSRepTeam.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 34
            glTables.TSRepTeam(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()
        '=============== Load Best Games table

        Fs0 = New FileStream(glPath + "data\Stats\BestGames.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 115
            glTables.BestGames(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()

        '=============== Load Best Team table

        Fs0 = New FileStream(glPath + "data\Stats\BestTeams.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 24
            glTables.BestTeams(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()
        '=============== Load Best Player table

        Fs0 = New FileStream(glPath + "data\Stats\BestPlayers.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 52
            glTables.BestPlayers(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()

        glRepReal.Clear()
        Fs0 = New FileStream(glPath + "data\Stats\PlayerRepDBReal.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        While Not s0.EndOfStream
            glRepReal.Add(New c_Rep)
            glRepReal(glRepReal.Count - 1).Title = s0.ReadLine
            glRepReal(glRepReal.Count - 1).Header(0) = s0.ReadLine
            glRepReal(glRepReal.Count - 1).Header(1) = s0.ReadLine
            glRepReal(glRepReal.Count - 1).Stats = s0.ReadLine
            glRepReal(glRepReal.Count - 1).TStats = s0.ReadLine
            glRepReal(glRepReal.Count - 1).DP = s0.ReadLine
            glRepReal(glRepReal.Count - 1).Sort = Val(s0.ReadLine)
            glRepReal(glRepReal.Count - 1).Qualify = Val(s0.ReadLine)
        End While
        s0.Close()
        Fs0.Close()


        glRepTO.Clear()
        ' Team report files use six lines per entry, with no team stats or qualify line, so they
        ' cannot share the eight-line player reader.
        Fs0 = New FileStream(glPath + "data\Stats\TeamRepDBO.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        While Not s0.EndOfStream
            glRepTO.Add(New c_Rep)
            glRepTO(glRepTO.Count - 1).Title = s0.ReadLine
            glRepTO(glRepTO.Count - 1).Header(0) = s0.ReadLine
            glRepTO(glRepTO.Count - 1).Header(1) = s0.ReadLine
            glRepTO(glRepTO.Count - 1).Stats = s0.ReadLine
            glRepTO(glRepTO.Count - 1).DP = s0.ReadLine
            glRepTO(glRepTO.Count - 1).Sort = Val(s0.ReadLine)
        End While
        s0.Close()
        Fs0.Close()


        glRepTOReal.Clear()
        Fs0 = New FileStream(glPath + "data\Stats\TeamRepDBOReal.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        While Not s0.EndOfStream
            glRepTOReal.Add(New c_Rep)
            glRepTOReal(glRepTOReal.Count - 1).Title = s0.ReadLine
            glRepTOReal(glRepTOReal.Count - 1).Header(0) = s0.ReadLine
            glRepTOReal(glRepTOReal.Count - 1).Header(1) = s0.ReadLine
            glRepTOReal(glRepTOReal.Count - 1).Stats = s0.ReadLine
            glRepTOReal(glRepTOReal.Count - 1).DP = s0.ReadLine
            glRepTOReal(glRepTOReal.Count - 1).Sort = Val(s0.ReadLine)
        End While
        s0.Close()
        Fs0.Close()

        glRepTDReal.Clear()
        Fs0 = New FileStream(glPath + "data\Stats\TeamRepDBDReal.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        While Not s0.EndOfStream
            glRepTDReal.Add(New c_Rep)
            glRepTDReal(glRepTDReal.Count - 1).Title = s0.ReadLine
            glRepTDReal(glRepTDReal.Count - 1).Header(0) = s0.ReadLine
            glRepTDReal(glRepTDReal.Count - 1).Header(1) = s0.ReadLine
            glRepTDReal(glRepTDReal.Count - 1).Stats = s0.ReadLine
            glRepTDReal(glRepTDReal.Count - 1).DP = s0.ReadLine
            glRepTDReal(glRepTDReal.Count - 1).Sort = Val(s0.ReadLine)
        End While
        s0.Close()
        Fs0.Close()

        glRepTD.Clear()
        Fs0 = New FileStream(glPath + "data\Stats\TeamRepDBD.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        While Not s0.EndOfStream
            glRepTD.Add(New c_Rep)
            glRepTD(glRepTD.Count - 1).Title = s0.ReadLine
            glRepTD(glRepTD.Count - 1).Header(0) = s0.ReadLine
            glRepTD(glRepTD.Count - 1).Header(1) = s0.ReadLine
            glRepTD(glRepTD.Count - 1).Stats = s0.ReadLine
            glRepTD(glRepTD.Count - 1).DP = s0.ReadLine
            glRepTD(glRepTD.Count - 1).Sort = Val(s0.ReadLine)
        End While
        s0.Close()
        Fs0.Close()


        Fs0 = New FileStream(glPath + "data\tables\Weather.txt", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 49
            glTables_Weather(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()

        Fs0 = New FileStream(glPath + "data\tables\SOS.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 60
            glTables.SOSCollege(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()

        Fs0 = New FileStream(glPath + "data\tables\AIFormation.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 32
            glTables.AIFormation(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()
        '============================================================================================================= load MVP file

        LSxml(glMVP, glPath & "Data\MVP.xml", True)

        ' Unlike LSxml elsewhere in this module, AIRec is loaded through DeSerializexml, which
        ' takes no direction argument.
        DeSerializexml(glTables.AIRec, glPath & "Data\Tables\AIRec.xml")


        Fs0 = New FileStream(glPath + "data\tables\OffPen.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)

        With glTables.OffPen
            .Clear()

            ' A blank entry at index 0 makes the penalty rows 1-based; each file line becomes one
            ' row whose comma values fill Data from index 0.
            .Add(New c_Stats1_COL(7))
            While Not s0.EndOfStream
                Dim Strng3() As String = Split(s0.ReadLine, ",")
                .Add(New c_Stats1_COL(7))
                For vl1 = 0 To UBound(Strng3)
                    glTables.OffPen(.Count - 1).Data(vl1) = Val(Strng3(vl1))
                Next


            End While
        End With
        s0.Close()
        Fs0.Close()

        '============================================================================================================= Load HGF
        '==== Load goes for it tables

        Fs0 = New FileStream(glPath & "data\tables\HGF.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)

        ' The first fifty lines are comma rows stored from column 1, since value vl2 goes to
        ' column vl2+1. The next 21 lines hold one number each for the punt table.
        For vl1 = 1 To 50
            Dim Strng3() As String = Split(s0.ReadLine, ",")
            For vl2 = 0 To UBound(Strng3)
                glTables.HGFGFI(vl1, vl2 + 1) = Val(Strng3(vl2))
            Next

        Next
        For vl1 = 1 To 21
            glTables.HGFPunt(vl1) = Val(s0.ReadLine)
        Next
        s0.Close()
        Fs0.Close()

        Fs0 = New FileStream(glPath + "data\tables\DefPen.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)

        With glTables.DefPen
            .Clear()

            .Add(New c_Stats1_COL(7))
            While Not s0.EndOfStream
                Dim Strng3() As String = Split(s0.ReadLine, ",")
                .Add(New c_Stats1_COL(7))
                For vl1 = 0 To UBound(Strng3)
                    glTables.DefPen(.Count - 1).Data(vl1) = Val(Strng3(vl1))
                Next


            End While
        End With
        s0.Close()
        Fs0.Close()

        Fs0 = New FileStream(glPath + "data\TBDiv.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        ' Both tiebreak lists are read until end of file into slots starting at 1, so the length
        ' comes from the file, limited by the array bound.
        vl1 = 0
        While Not s0.EndOfStream
            vl1 = vl1 + 1
            glTBDivN(vl1) = s0.ReadLine
        End While
        s0.Close()
        Fs0.Close()

        Fs0 = New FileStream(glPath + "data\TBWC.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        vl1 = 0
        While Not s0.EndOfStream
            vl1 = vl1 + 1
            glTBWCN(vl1) = s0.ReadLine
        End While
        s0.Close()
        Fs0.Close()

        '=================================================Load KOR Table

        Fs0 = New FileStream(glPath + "data\tables\KORtable.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 19
            glTables.KOR(i) = s0.ReadLine

        Next
        s0.Close()
        Fs0.Close()
        '=================================================Load Blitz Table

        Fs0 = New FileStream(glPath + "data\tables\BlitzD.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 12
            glTables.Blitz(i) = s0.ReadLine

        Next
        s0.Close()
        Fs0.Close()
        '=================================================Load Punt Table

        Fs0 = New FileStream(glPath + "data\tables\Punttable.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 32
            glTables.Punt(i) = s0.ReadLine

        Next
        s0.Close()
        Fs0.Close()

        Fs0 = New FileStream(glPath + "data\QBPassMatrix.txt", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        ' Columns are stored in reverse: on the line "a,b,c,d,e", a goes to column 5 and e to
        ' column 1.
        For vl1 = 1 To 16
            Dim SArray() As String = Split(s0.ReadLine, ",")
            For vl2 = 0 To 4
                glQBMatrix(vl1, 5 - vl2) = Val(SArray(vl2))
            Next

        Next
        s0.Close()
        Fs0.Close()

        '=================================================Load Scramble Table

        Fs0 = New FileStream(glPath + "data\tables\Scrambletable.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 11
            glTables.Scramble(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()

        '=================================================Load Sack Table

        Fs0 = New FileStream(glPath + "data\tables\Sacktable.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 8
            glTables.Sack(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()

        '=================================================Load Pass Rush Table

        Fs0 = New FileStream(glPath + "data\tables\PRtable.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 18
            glTables.PR(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()


        Fs0 = New FileStream(glPath + "data\tables\PYdsTable.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 12
            glTables.PComp(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()


        Fs0 = New FileStream(glPath + "data\tables\APDef.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 10
            glTables.APDef(i) = Val(s0.ReadLine)
        Next
        s0.Close()
        Fs0.Close()
        Fs0 = New FileStream(glPath + "data\tables\SYTable.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 21
            glTables.SY(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()
        '=================================================Load EAR Table

        Fs0 = New FileStream(glPath + "data\tables\EARTable.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 14
            glTables.EAR(i) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()

        '=================================================Load Rush Table

        Fs0 = New FileStream(glPath + "data\tables\RUNTable.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 34
            glTables.Rush(i) = s0.ReadLine

        Next
        s0.Close()
        Fs0.Close()

        '=================================================Load Defense Table

        Fs0 = New FileStream(glPath + "data\tables\DefenseTable.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 11
            glTables.Def(i) = s0.ReadLine

        Next
        s0.Close()
        Fs0.Close()

        Fs0 = New FileStream(glPath + "data\tables\PassDAdj.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        For i = 1 To 10
            SArray1 = Split(s0.ReadLine, ",")
            glTables.PassD(i, 1) = Val(SArray1(0))
            glTables.PassD(i, 2) = Val(SArray1(1))
            glTables.PassD(i, 3) = Val(SArray1(2))
        Next
        s0.Close()
        Fs0.Close()

        '=================================================== Load AIRP tables


        Fs0 = New FileStream(glPath + "data\tables\AIRP.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        ' The outer loop runs over the second index, so the file holds four blocks of twelve
        ' lines, and the first block fills (1..12, 1).
        For vl1 = 1 To 4
            For vl2 = 1 To 12
                glTables.AIRP(vl2, vl1) = s0.ReadLine
            Next
        Next
        s0.Close()
        Fs0.Close()

        '=================================================== Load Kicking tables

        Fs0 = New FileStream(glPath + "data\tables\KickingNew.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        ' The same file holds four kicker lines followed by six average lines, so their order in
        ' the file matters.
        For vl1 = 1 To 4
            glTables.Kicker(vl1) = s0.ReadLine
        Next
        For vl1 = 1 To 6
            glTables.KickerAvg(vl1) = s0.ReadLine
        Next
        s0.Close()
        Fs0.Close()

        '=================================================== Load Defensive Notes

        Fs0 = New FileStream(glPath + "data\defense\DefNotes.txt", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)
        ' There are 160 single-number lines, read as sixteen groups of ten.
        For vl1 = 1 To 16
            For vl2 = 1 To 10
                Strng = s0.ReadLine
                glDefNotes(vl1, vl2) = Val(Strng)
            Next
        Next
        s0.Close()
        Fs0.Close()
        '=================================================== Load Defensive Mixes

        Fs0 = New FileStream(glPath + "data\defense\defense.dat", FileMode.Open, FileAccess.Read)
        s0 = New StreamReader(Fs0)


        ' The defense file is fixed-width with three-character fields. Its 64 mix lines each give
        ' the first three and last three characters; for example, "025 075" yields 25 and 75.
        ' Every later block depends on this exact line count.
        For vl1 = 1 To 8
            For vl2 = 1 To 8
                Strng = s0.ReadLine
                glAIDef.DefMix(vl1, vl2, 1) = Val(Left(Strng, 3))
                glAIDef.DefMix(vl1, vl2, 2) = Val(Right(Strng, 3))
            Next
        Next
        Strng = s0.ReadLine
        For vl1 = 1 To 8
            ' Eight values are packed into one line at positions 1, 4, 7 and onward; for example,
            ' value 3 starts at 1+(3-1)*3 = 7. Mid returns an empty string past the end of a short
            ' line, and Val turns that into 0.
            glAIDef.Blitz(vl1) = Val(Mid(Strng, 1 + (vl1 - 1) * 3, 3))
        Next
        Strng = s0.ReadLine
        For vl1 = 1 To 8
            glAIDef.BlitzMix(vl1) = Val(Mid(Strng, 1 + (vl1 - 1) * 3, 3))
        Next
        For vl1 = 1 To 5
            Strng = s0.ReadLine
            glAIDef.BlitzDefMix(vl1, 1) = Val(Left(Strng, 3))
            glAIDef.BlitzDefMix(vl1, 2) = Val(Right(Strng, 3))
        Next
        Strng = s0.ReadLine
        For vl1 = 1 To 8
            glAIDef.PassMix(vl1) = Val(Mid(Strng, 1 + (vl1 - 1) * 3, 3))
        Next
        ' Ten lines of four packed values each, at character positions 1, 4, 7 and 10.
        For vl1 = 1 To 10
            Strng = s0.ReadLine
            glAIDef.PassDefMix(vl1, 1) = Val(Mid(Strng, 1, 3))
            glAIDef.PassDefMix(vl1, 2) = Val(Mid(Strng, 4, 3))
            glAIDef.PassDefMix(vl1, 3) = Val(Mid(Strng, 7, 3))
            glAIDef.PassDefMix(vl1, 4) = Val(Mid(Strng, 10, 3))
        Next
        Strng = s0.ReadLine
        For vl1 = 1 To 8
            glAIDef.RunMix(vl1) = Val(Mid(Strng, 1 + (vl1 - 1) * 3, 3))
        Next
        For vl1 = 1 To 10
            Strng = s0.ReadLine
            glAIDef.RunDefMix(vl1, 1) = Val(Mid(Strng, 1, 3))
            glAIDef.RunDefMix(vl1, 2) = Val(Mid(Strng, 4, 3))
        Next
        ' The last two lines hold three and then five packed values; the whole file is read in one
        ' fixed order, with no markers to resynchronise on.
        Strng = s0.ReadLine
        glAIDef.NewBlitzChance(1) = Val(Mid(Strng, 1, 3))
        glAIDef.NewBlitzChance(2) = Val(Mid(Strng, 4, 3))
        glAIDef.NewBlitzChance(3) = Val(Mid(Strng, 7, 3))
        Strng = s0.ReadLine
        glAIDef.BLT(1) = Val(Mid(Strng, 1, 3))
        glAIDef.BLT(2) = Val(Mid(Strng, 4, 3))
        glAIDef.BLT(3) = Val(Mid(Strng, 7, 3))
        glAIDef.BLT(4) = Val(Mid(Strng, 10, 3))
        glAIDef.BLT(5) = Val(Mid(Strng, 13, 3))
        s0.Close()
        Fs0.Close()

    End Sub


End Module
