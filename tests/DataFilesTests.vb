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

End Class
