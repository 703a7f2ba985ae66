Imports System.Windows.Controls

Partial Public Class w_Season
    Inherits System.Windows.Window

    Private _contentLoaded As Boolean

End Class
