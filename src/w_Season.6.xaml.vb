Imports System.IO.Path
Imports System.IO.Directory
Imports System.IO.File
Imports System.Xml.XPath
Imports System.Windows.Threading

Partial Public Class w_Season
    Inherits System.Windows.Window

#Region "UI"

#End Region

End Class
