''' <summary>
''' The program's crash-dump class. Globals.vb declares Dump As MiniDump (the user folder gets a
''' CrashDump folder at start); nothing assigns Dump or calls a member on it, so the class holds
''' no members.
''' </summary>
Public Class MiniDump
End Class
