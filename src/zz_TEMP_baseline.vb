' TEMPORARY baseline placeholders - to be replaced by the real classes (issue 10) and deleted.
Public Class MiniDump
End Class
Public Class MTRandom
End Class
Namespace SEN10L2
    Public Class Registration
    End Class
End Namespace
