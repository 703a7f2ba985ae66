' Shows a modal reset dialog over glSeasonW with two options and three buttons, then replaces that
' same window's content with a status panel while a season reset or refresh runs. The module field
' msg carries the open dialog from Reset_Click to Reset_Yes, Reset_No and Refresh_Click, so those
' three work only while it is open. Each of them closes the dialog, clears the field and calls
' BrightScreen to undo the DimScreen done before showing it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_Reset
    Dim msg As New w_message

    ''' <summary>
    ''' Row heights scale with the season window: at 900 pixels tall, each of the seven rows is 30
    ''' high, and the single column is a quarter of the window's width. Row 0 holds the title, rows
    ''' 1 and 2 the check boxes, row 4 the refresh button and row 5 the reset and cancel buttons;
    ''' rows 3 and 6 stay empty as spacing.
    ''' </summary>
    Public Sub Reset_Click()
        msg = New w_message
        With msg
            Dim gd As New Grid

            SetMsgFormat(msg)
            .bdr_message.Child = gd
            .AllowsTransparency = True
            .Background = New SolidColorBrush(Colors.Transparent)

            Dim chk As CheckBox
            Dim tbk As TextBlock
            Dim stk As StackPanel

            For iCount = 0 To 6
                Dim rdf As New RowDefinition
                rdf.Height = New GridLength(glSeasonW.ActualHeight / 30)
                gd.RowDefinitions.Add(rdf)
            Next

            gd.ColumnDefinitions.Add(New ColumnDefinition)
            gd.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 4)

            AddGridTB(gd, "Season Reset", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)

            chk = New CheckBox
            Grid.SetRow(chk, 1)
            gd.Children.Add(chk)
            chk.Foreground = glGlobal.fBrush
            chk.VerticalAlignment = VerticalAlignment.Bottom
            chk.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
            tbk = New TextBlock
            tbk.TextWrapping = TextWrapping.Wrap
            tbk.FontSize = GetFontSize(16, False)
            tbk.TextWrapping = TextWrapping.Wrap
            tbk.VerticalAlignment = VerticalAlignment.Center
            tbk.TextAlignment = TextAlignment.Left
            tbk.Text = "Keep Manual Injuries"
            chk.Content = tbk
            ' IsChecked is set from the option before the handlers are attached, so this initial
            ' value does not fire Inj_Click and flip the option.
            chk.IsChecked = glSeasonOpt.KeepInj
            ' Both the Checked and Unchecked events go to one toggle handler, which works because
            ' each event means the box changed state.
            AddHandler chk.Checked, AddressOf Inj_Click
            AddHandler chk.Unchecked, AddressOf Inj_Click

            chk = New CheckBox
            Grid.SetRow(chk, 2)
            gd.Children.Add(chk)
            chk.Foreground = glGlobal.fBrush
            chk.VerticalAlignment = VerticalAlignment.Bottom
            chk.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
            tbk = New TextBlock
            tbk.TextWrapping = TextWrapping.Wrap
            tbk.FontSize = GetFontSize(16, False)
            tbk.TextWrapping = TextWrapping.Wrap
            tbk.VerticalAlignment = VerticalAlignment.Center
            tbk.TextAlignment = TextAlignment.Left
            tbk.Text = "Keep QB Starts"
            chk.Content = tbk
            chk.IsChecked = glSeasonOpt.KeepQBStarts
            ' Same pattern as above: the initial IsChecked is assigned before the handlers, so
            ' only user clicks toggle KeepQBStarts.
            AddHandler chk.Checked, AddressOf QBS_Click
            AddHandler chk.Unchecked, AddressOf QBS_Click

            stk = New StackPanel
            Grid.SetRow(stk, 5)
            stk.Orientation = Orientation.Horizontal
            stk.HorizontalAlignment = HorizontalAlignment.Center
            gd.Children.Add(stk)
            stk.Children.Add(AddButton("Reset", "0", 912, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, True, False, False, 1, ""))
            stk.Children.Add(AddButton("Cancel", "", 913, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))

            stk = New StackPanel
            Grid.SetRow(stk, 4)
            stk.Orientation = Orientation.Horizontal
            stk.HorizontalAlignment = HorizontalAlignment.Center
            gd.Children.Add(stk)
            stk.Children.Add(AddButton("Refresh Season", "0", 914, 0, 0, True, False, False, True, 1, 0, glSeasonW.ActualWidth / 12, 1, False, False, False, False, 1, ""))

            .SizeToContent = System.Windows.SizeToContent.WidthAndHeight
        End With
        ' The owner window is dimmed before ShowDialog blocks; the matching BrightScreen runs in
        ' whichever handler closes the dialog.
        DimScreen()
        msg.Owner = glSeasonW
        msg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Flips the option rather than reading the box, which relies on the option starting in step
    ''' with IsChecked.
    ''' </summary>
    Public Sub Inj_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        glSeasonOpt.KeepInj = Not (glSeasonOpt.KeepInj)
    End Sub

    Public Sub QBS_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        glSeasonOpt.KeepQBStarts = Not (glSeasonOpt.KeepQBStarts)
    End Sub

    Public Sub Reset_No()
        msg.Close()
        msg = Nothing
        BrightScreen()
    End Sub

    ''' <summary>
    ''' Rebuilds the open dialog's content as a four-row status panel, then runs the reset with the
    ''' two options chosen in the check boxes.
    ''' </summary>
    Public Sub Reset_Yes()
        With msg
            .bdr_message.Child = Nothing
            Dim gd As New Grid
            .bdr_message.Child = gd
            For iCount = 0 To 3
                Dim rdf As New RowDefinition
                rdf.Height = New GridLength(glSeasonW.ActualHeight / 30)
                gd.RowDefinitions.Add(rdf)
            Next
            gd.ColumnDefinitions.Add(New ColumnDefinition)
            gd.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 5)
            AddGridTB(gd, "Season Reset", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gd, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
            ' The empty text block just added in row 2 is the last child, and it is stored in
            ' glGlobal.ResetMsg so that other code can reach it while the work below runs.
            glGlobal.ResetMsg = gd.Children(gd.Children.Count - 1)
        End With

        ResetSeason(glSeasonOpt.KeepInj, glSeasonOpt.KeepQBStarts, False, True, False)
        msg.Close()
        msg = Nothing
        ' After the dialog is gone, the schedule is redrawn and the season menu reset before the
        ' screen is brightened.
        ShowSchedule(False, False)
        SetSeasonMenu(1)
        BrightScreen()
    End Sub

    Public Sub Refresh_Click()
        With msg
            .bdr_message.Child = Nothing
            Dim gd As New Grid
            .bdr_message.Child = gd
            For iCount = 0 To 4
                Dim rdf As New RowDefinition
                rdf.Height = New GridLength(glSeasonW.ActualHeight / 30)
                gd.RowDefinitions.Add(rdf)
            Next
            gd.ColumnDefinitions.Add(New ColumnDefinition)
            gd.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 5)
            AddGridTB(gd, "Season Refresh", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gd, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.ResetMsg = gd.Children(gd.Children.Count - 1)
        End With

        ' Unlike Reset_Yes, both keep flags are passed as True whatever the check boxes say, and
        ' the third argument is also True; box scores are then refreshed before the dialog closes.
        ResetSeason(True, True, True, True, False)
        Refresh_BoxScores(False, True)
        msg.Close()
        msg = Nothing
        ShowSchedule(False, False)
        BrightScreen()
    End Sub

End Module
