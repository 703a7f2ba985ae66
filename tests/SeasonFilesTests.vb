Imports System.Collections.ObjectModel
Imports Xunit
Imports Second_and_Ten

''' <summary>
''' Season files on disk, through the program's own save, load and copy routines
''' (Library_AllProjects). Each test works in a fresh folder under the temp path.
''' </summary>
Public Class SeasonFilesTests

    Private Shared Function NewDir() As String
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "s10test_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ''' <summary>
    ''' One object of every table LoadSaveSeason writes, and the global options, go out through
    ''' LSBinary and come back equal; rules.xml and global.xml go through the XML pair as
    ''' LoadSaveSeason, the main screen and the options loader use it.
    ''' </summary>
    <Fact> Public Sub SeasonTablesSaveAndLoadBack()
        Dim sDir As String = NewDir()
        Dim team As New c_TeamDB With {.Name = "Riverton", .Nickname = "Otters"}
        Dim player As New c_PlayersDB With {.sName = "Smith", .Team = 1}
        Dim tables As Object() = {
            New Collection(Of c_PlayersDB) From {Nothing, player},
            New Collection(Of c_PlayersDefDB) From {New c_PlayersDefDB},
            New Collection(Of c_UIDDB) From {New c_UIDDB},
            New Collection(Of c_TeamDB) From {Nothing, team},
            New Collection(Of c_ScheduleDB) From {New c_ScheduleDB},
            New Collection(Of Integer) From {0, 7},
            New Collection(Of c_Week) From {New c_Week},
            New Collection(Of c_DivDB) From {New c_DivDB},
            New Collection(Of c_ConfDB) From {New c_ConfDB},
            New Single(2, 3) {},
            New ObservableCollection(Of c_Stats1_COL) From {New c_Stats1_COL(90)},
            New c_BestGames(1, 1) {{New c_BestGames, Nothing}, {Nothing, Nothing}},
            New c_BestPlays(1, 1) {{New c_BestPlays, Nothing}, {Nothing, Nothing}},
            New Collection(Of c_StandingsDB) From {New c_StandingsDB},
            New c_SeasonOptionsDB With {.Exhibition = True},
            New c_RTSDB,
            New c_GlobalOptionsDB}

        For i As Integer = 0 To tables.Length - 1
            Dim sFile As String = IO.Path.Combine(sDir, i & ".s10")
            LSBinary(tables(i), sFile, False)
            Dim loaded As Object = Nothing
            LSBinary(loaded, sFile, True)
            ' Saved again, the loaded table must give the same bytes as the original.
            Dim sAgain As String = sFile & ".again"
            LSBinary(loaded, sAgain, False)
            Assert.Equal(IO.File.ReadAllBytes(sFile), IO.File.ReadAllBytes(sAgain))
        Next

        Dim teams As Object = Nothing
        LSBinary(teams, IO.Path.Combine(sDir, "3.s10"), True)
        Assert.Equal("Otters", teams(1).Nickname)

        Dim rules As Object = New c_SeasonRulesDB With {.FGYL = 37, .GPBack = True}
        Serializexml(rules, IO.Path.Combine(sDir, "rules.xml"))
        Dim rulesIn As Object = New c_SeasonRulesDB
        LSxml(rulesIn, IO.Path.Combine(sDir, "rules.xml"), True)
        Assert.Equal(37, rulesIn.FGYL)
        Assert.True(rulesIn.GPBack)
        Dim opts As Object = New c_GlobalOptionsDB With {.SATLineGames = 7}
        LSxml(opts, IO.Path.Combine(sDir, "global.xml"), False)
        Dim optsIn As Object = New c_GlobalOptionsDB
        DeSerializexml(optsIn, IO.Path.Combine(sDir, "global.xml"))
        Assert.Equal(7, optsIn.SATLineGames)
        IO.Directory.Delete(sDir, True)
    End Sub

    ''' <summary>
    ''' A corrupt xml file fails to load without keeping the file open, so the season can write
    ''' it again.
    ''' </summary>
    <Fact> Public Sub ACorruptXmlFileIsReleasedWhenItFailsToLoad()
        Dim sDir As String = NewDir()
        Dim sFile As String = IO.Path.Combine(sDir, "rules.xml")
        IO.File.WriteAllText(sFile, "<c_SeasonRulesDB><FGYL>")
        Dim rules As Object = New c_SeasonRulesDB
        Assert.ThrowsAny(Of Exception)(Sub() LSxml(rules, sFile, True))
        IO.File.Open(sFile, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None).Close()
        IO.Directory.Delete(sDir, True)
    End Sub

    ''' <summary>
    ''' A file that is not there loads nothing: what is in memory stays (a season without
    ''' rules.xml keeps its defaults).
    ''' </summary>
    <Fact> Public Sub LoadingAMissingFileKeepsWhatIsInMemory()
        Dim sDir As String = NewDir()
        Dim opt As Object = New c_SeasonOptionsDB With {.Exhibition = True}
        LSBinary(opt, IO.Path.Combine(sDir, "options.s10"), True)
        Assert.True(opt.Exhibition)
        Dim rules As Object = New c_SeasonRulesDB With {.FGYL = 37}
        LSxml(rules, IO.Path.Combine(sDir, "rules.xml"), True)
        Assert.Equal(37, rules.FGYL)
        IO.Directory.Delete(sDir, True)
    End Sub

    ''' <summary>
    ''' A save file that holds a type the program never saves is refused: nothing is built from
    ''' it and what is in memory stays.
    ''' </summary>
    <Fact> Public Sub ASaveFileHoldingAnotherTypeIsRefused()
        Dim sDir As String = NewDir()
        Dim sFile As String = IO.Path.Combine(sDir, "options.s10")
        Dim other As Object = New Text.StringBuilder("not a season")
        LSBinary(other, sFile, False)
        Dim opt As Object = New c_SeasonOptionsDB With {.Exhibition = True}
        Try
            LSBinary(opt, sFile, True)
        Catch
        End Try
        Assert.IsType(Of c_SeasonOptionsDB)(opt)
        IO.Directory.Delete(sDir, True)
    End Sub

    ''' <summary>
    ''' Importing the earlier version's songs and pictures (season tools) copies each folder with
    ''' its sub-folders and leaves a file the user already has.
    ''' </summary>
    <Fact> Public Sub CopyDirectoryCopiesTheTreeAndKeepsExistingFiles()
        Dim sDir As String = NewDir()
        Dim sFrom As String = IO.Path.Combine(sDir, "V9")
        Dim sTo As String = IO.Path.Combine(sDir, "Cheer")
        IO.Directory.CreateDirectory(IO.Path.Combine(sFrom, "Pro"))
        IO.File.WriteAllText(IO.Path.Combine(sFrom, "a.png"), "new")
        IO.File.WriteAllText(IO.Path.Combine(sFrom, "b.png"), "new")
        IO.File.WriteAllText(IO.Path.Combine(sFrom, "Pro", "c.png"), "sub")
        IO.Directory.CreateDirectory(sTo)
        IO.File.WriteAllText(IO.Path.Combine(sTo, "a.png"), "mine")

        CopyDirectory(sFrom, sTo)

        Assert.Equal("mine", IO.File.ReadAllText(IO.Path.Combine(sTo, "a.png")))
        Assert.Equal("new", IO.File.ReadAllText(IO.Path.Combine(sTo, "b.png")))
        Assert.Equal("sub", IO.File.ReadAllText(IO.Path.Combine(sTo, "Pro", "c.png")))
        IO.Directory.Delete(sDir, True)
    End Sub

End Class
