Imports Microsoft.Win32
Imports System.Xml.XPath
Imports System.Windows.Threading
Imports System.Windows.Controls

Partial Public Class w_Season
    Inherits System.Windows.Window

#Region "Global Variables"

#End Region

#Region "Window Loading"

#End Region

#Region "Window Functionality"


#End Region

#Region "Keyboard Commands"

#End Region

End Class
