Imports Xunit
Public Class Probe
    <Fact>
    Public Sub Rand()
        Dim r = Second_and_Ten.Library_AllProjects.fRand(6)
        Assert.InRange(CInt(r), 1, 6)
    End Sub
    <Fact>
    Public Sub GlobalsTouch()
        Dim x = Second_and_Ten.Globals.glQuick
        Assert.False(x)
    End Sub
End Class
