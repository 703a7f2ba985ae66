Imports System.Collections.ObjectModel
Imports Xunit
Imports Second_and_Ten

''' <summary>
''' The data files shipped beside the program, read through the loaders the start path
''' (InitialLoad, LoadTime) uses. A loader that can't read a file leaves the object as it was,
''' so each check looks for a value only the file gives.
''' </summary>
Public Class DataFilesTests

    Private Shared Function DataFile(ByVal sName As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", sName)
    End Function

    <Fact> Public Sub StartTablesLoadThroughTheProgramsReaders()
        Dim options As Object = New c_Options
        LSxml(options, DataFile("Options.xml"), True)
        ' Player values are divided by these spreads.
        Assert.DoesNotContain(0.0!, CType(options.PVSTD, Single()))

        Dim mvp As Object = New c_MVP
        LSxml(mvp, DataFile("MVP.xml"), True)
        Assert.NotEqual(" ", CStr(mvp.Rushing))

        Dim timing As Object = New c_Timing
        DeSerializexml(timing, DataFile("Timing4.xml"))
        Assert.True(timing.S36 > 0)

        Dim comm As Object = New Collection(Of c_CommD)
        DeSerializeBinary(comm, DataFile("CommD.s10"))
        Assert.True(comm.Count > 1)
    End Sub

    <Fact> Public Sub ShippedCommentaryAndWeatherCoverWhatGamesAskFor()
        ' End-of-game lines (ShowFinish) and the "-Coach" variants GetCoach asks for.
        Dim head As Object = New Collection(Of c_CommH)
        DeSerializeBinary(head, DataFile("CommH.s10"))
        Dim names As New List(Of String)
        For Each h As c_CommH In CType(head, Collection(Of c_CommH))
            names.Add(h.File & "|" & h.Section)
        Next
        For Each n In {"GameEnd|Result15-28Pts", "GameEndNick|Result29+", "GameEnd|PSFinal", "GameEndNick|PSSemi", "GameEnd|HomeTeamRecordWin", "GameEndNick|VisitingTeamLoseStreak", "Timeout|ForcedTO-Coach", "Timeout|ForcedTODef-Coach", "Down|4thDown-Coach", "Punt|Punt-Coach", "Fumble|DummyYes-Coach"}
            Assert.Contains(n, names)
        Next

        ' Stadium profiles start at 1 (0 is "none"); Optimize reads line Weather * 12 + month.
        Dim profiles As Object = New ObservableCollection(Of c_WeatherProfile)
        DeSerializeBinary(profiles, DataFile("Weatherprofiles.dat"))
        Assert.True(profiles.Count > 1)
        Assert.Equal(profiles.Count * 12, IO.File.ReadAllLines(DataFile("WeatherAverages.dat")).Length)
    End Sub

End Class
