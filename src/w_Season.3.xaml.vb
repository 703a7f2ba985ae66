Partial Public Class w_Season
    Inherits System.Windows.Window

#Region "Generated Declarations"

#End Region

End Class
