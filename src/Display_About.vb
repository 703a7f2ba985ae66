Imports System.Windows.Controls
Imports System.Windows.Input

Module Display_About


  ''' <summary>
  ''' Holds the dialog that ShowAboutScreen builds, so that GetUserDirectory and About_Close can
  ''' close it later. ShowAboutScreen replaces it on every call.
  ''' </summary>
  Private msg As New w_message

  Public Sub ShowAboutScreen()
    msg = New w_message
    With msg
      .bdr_message.Child = Nothing
      SetMsgFormat(msg)
      .Width = glSeasonW.ActualWidth / 3
      ' The dialog height is 12 slices of one 28th of the main window's height, which matches the
      ' 12 rows of that height given to the grid. For example, a 700 px window gives 25 px rows
      ' and a 300 px dialog.
      .Height = glSeasonW.ActualHeight / 28 * 12

      Dim gdMessage As New Grid
      .bdr_message.Child = gdMessage
      SetGrid(gdMessage, 12, 1, glSeasonW.ActualHeight / 28, "1")

      AddGridTB(gdMessage, "Second and Ten Version X Information.", glGlobal.hbrush, 0, 0, "CB", 18, 1, 1, "", "", 0, 0, 0)

      Dim mtext As String = "Second and Ten Version X Information."
      mtext = "Version: " & My.Application.Info.Version.ToString
      AddGridTB(gdMessage, mtext, glGlobal.fBrush, 1, 0, "C", 16, 1, 1, "", "", 0, 0, 0)

      mtext = "Program Directory"
      AddGridTB(gdMessage, mtext, glGlobal.hbrush, 2, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
      mtext = glPath
      AddGridTB(gdMessage, mtext, glGlobal.fBrush, 3, 0, "CIU", 16, 1, 1, "", "", -1, 0, 0)

      mtext = "Data Directory"
      AddGridTB(gdMessage, mtext, glGlobal.hbrush, 4, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
      mtext = glUserPath
      AddGridTB(gdMessage, mtext, glGlobal.fBrush, 5, 0, "CIU", 16, 1, 1, "", "", -2, 0, 0)
      gdMessage.Children.Add(AddButton("Change Data Directory", "333", 333, 6, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 8), 1, False, False, False, False, 1, ""))

      mtext = "E-mail contact"
      AddGridTB(gdMessage, mtext, glGlobal.hbrush, 7, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
      AddGridTB(gdMessage, "contact@mail.example", glGlobal.fBrush, 8, 0, "CIU", 16, 1, 1, "", "", -3, 0, 0)

      gdMessage.Children.Add(AddButton("Close", "", -1, 11, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, ""))
      ' DimScreen runs before the modal ShowDialog, which blocks until the dialog closes.
      ' About_Close undoes it with BrightScreen.
      DimScreen()
      .Width = glSeasonW.ActualWidth / 3
      .Owner = glSeasonW
      .ShowDialog()
    End With
  End Sub

  Public Sub GetUserDirectory()
    ' Closes the About dialog first, so the directory-change routine runs without the modal dialog
    ' still open.
    msg.Close()
    GetUserDirectoryNew()
  End Sub

  Public Sub OnDataDir_Click()
    ' The wait cursor only covers the Process.Start call and is cleared as soon as that call
    ' returns, not when Explorer finishes opening.
    Mouse.OverrideCursor = Cursors.Wait
    Dim t As Process = System.Diagnostics.Process.Start("explorer.exe", glUserPath)
    Mouse.OverrideCursor = Nothing
  End Sub

  Public Sub OnPadres_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
    Try
      System.Diagnostics.Process.Start("http://www.mods.example")
    Catch ex As Exception
    End Try

  End Sub

  Public Sub OnDraranix_Click()
    Mouse.OverrideCursor = Cursors.Wait

    OpenEmail("support@mail.example", "Second and Ten X Support Issue", "")

    Mouse.OverrideCursor = Nothing
  End Sub

  Public Sub About_Close()
    msg.Close()
    BrightScreen()
  End Sub

  Public Function OpenEmail(ByVal EmailAddress As String, Optional Subject As String = "", Optional Body As String = "") As Boolean
    OpenEmail = True
    Dim mLaunch As String = EmailAddress
    ' Adds the scheme only when it is missing, compared case-insensitively. "MAILTO:x" stays as it
    ' is, while "x" becomes "mailto:x".
    If LCase(Left(mLaunch, 7)) <> "mailto:" Then mLaunch = "mailto:" & mLaunch
    If Subject <> "" Then mLaunch = mLaunch & "?subject=" & Subject
    If Body <> "" Then
      ' Uses "?" when no subject was appended and "&" otherwise, so only one "?" appears. Address
      ' "a" with body "b" gives "mailto:a?body=b".
      mLaunch = mLaunch & IIf(Subject = "", "?", "&")
      mLaunch = mLaunch & "body=" & Body
    End If
    Try
      System.Diagnostics.Process.Start(mLaunch)
    Catch
      ' The result stays True unless the shell fails to start the link.
      OpenEmail = False
    End Try
  End Function

  Public Sub OnProgramDir_Click()
    Mouse.OverrideCursor = Cursors.Wait
    ' Same pattern as OnDataDir_Click, but it opens the program directory.
    Dim t As Process = System.Diagnostics.Process.Start("explorer.exe", glPath)
    Mouse.OverrideCursor = Nothing
  End Sub

End Module
