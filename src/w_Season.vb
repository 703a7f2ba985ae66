Imports System.IO.Path
Imports System.Xml.Serialization
Imports Microsoft.Win32
Partial Public Class w_Season

End Class
