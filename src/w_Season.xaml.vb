#Region " Options "

' Strictly disallow implicit type conversions between all types (e.g. Object to String, Double to Integer, etc.).
' This makes the language type-safe.
Option Strict On

' Disallow the declaration of any variable without an explicit data type
' (i.e. prohibit a Dim statement that declares a variable without an As clause).
' This avoids the bug-prone default data type.
Option Explicit On

Option Infer On

#End Region

#Region " Imports "

Imports System.IO.Packaging
Imports Un4seen.Bass
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.IO.Directory
Imports System.IO.File
Imports System.IO.Path
Imports System.Xml.Serialization
Imports System.Xml.XPath

#End Region

Partial Public Class w_Season
    Inherits System.Windows.Window

#Region " Declarations "

    ''' <summary>
    ''' Both flags start as False, because Visual Basic gives a Boolean field that default. Any
    ''' check of mFirstNew or mResized sees False until some code sets it.
    ''' </summary>
    Dim mFirstNew As Boolean
    Dim mResized As Boolean

#End Region

End Class
