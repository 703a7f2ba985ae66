Imports System.Data.SqlClient
Imports System.Windows.Threading
Imports System.Windows.Media.Animation


Partial Public Class w_Season
    Inherits System.Windows.Window

End Class
