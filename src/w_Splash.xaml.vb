' Shows the splash picture from the pictures folder under the application's base directory,
' recording that directory in glPath. Once it renders, it opens the season window and closes
' itself.
Imports System.Windows.Media.Imaging
Partial Public Class w_Splash

    Private Sub w_Splash_ContentRendered(sender As Object, e As System.EventArgs) Handles Me.ContentRendered

        Dim wndSeason As New w_Season

        wndSeason.Show()

        Me.Close()

    End Sub

    Private Sub w_Splash_Initialized(sender As Object, e As System.EventArgs) Handles Me.Initialized

        glPath = System.AppDomain.CurrentDomain.BaseDirectory

        Dim bitmap As New BitmapImage()
        bitmap.BeginInit()
        bitmap.UriSource = New Uri(glPath & "pictures\main.png")
        ' OnLoad reads the whole image at EndInit.
        bitmap.CacheOption = BitmapCacheOption.OnLoad
        bitmap.EndInit()
        Me.imgSplash.Source = bitmap

    End Sub

End Class
