' Shows a modal dialog where the user picks one of four tournament draw options, kept in
' glSeasonCreation.Draw. ShowTourneyDraw builds a ten-row grid with a title, four radio buttons
' each followed by a description, and a Continue/Cancel row. Checking a radio button copies its
' Tag (1 to 4) into Draw through TourneyDraw_Checked. Tourney_Draw_Click stores the clicked
' element's Tag in glGlobal.MessageReturn and closes the dialog. The shared msg field lets that
' handler close the window ShowTourneyDraw opened.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Module Create_TourneyDraw
    ''' <summary>
    ''' Replaced on each call to ShowTourneyDraw, so Tourney_Draw_Click always closes the most
    ''' recent dialog.
    ''' </summary>
    Dim msg As w_message = New w_message

    Public Sub ShowTourneyDraw()
        Dim r As Integer
        ' Sets both the grid row count and the height: with 10 rows the height is ActualHeight /
        ' 30 * 10, a third of the season window.
        Dim rws As Integer = 10
        Mouse.OverrideCursor = Nothing

        msg = New w_message

        With msg
            'w_message.bdr_message.Child = Nothing was missing displaying error on 2nd use of window, did not retain removed element
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            .Width = glSeasonW.ActualWidth / 3
            .Height = glSeasonW.ActualHeight / 30 * rws

            Dim wgrid As New Grid
            .bdr_message.Child = wgrid
            For r = 1 To rws
                Dim gRow As New RowDefinition
                wgrid.RowDefinitions.Add(gRow)
            Next

            AddGridTB(wgrid, "Tournament Draw Option", glGlobal.hbrush, 0, 0, "CB", 16)

            For r = 1 To 4
                Dim Rbutton As New RadioButton
                Rbutton.Foreground = New System.Windows.Media.SolidColorBrush(glSkin.Fore)
                Rbutton.Margin = New Thickness(GetThickness(5))
                Rbutton.FontSize = GetFontSize(16)
                Rbutton.VerticalAlignment = VerticalAlignment.Center
                Rbutton.VerticalContentAlignment = VerticalAlignment.Center

                Dim g As New TextBlock
                g.FontSize = GetFontSize(16)
                g.TextWrapping = TextWrapping.Wrap
                g.VerticalAlignment = VerticalAlignment.Center
                g.TextAlignment = TextAlignment.Left
                ' Draw is set to 1 directly because the first button is checked before its handler
                ' is attached, so TourneyDraw_Checked never runs for that default.
                glSeasonCreation.Draw = 1
                Select Case r
                    Case 1
                        g.Text = "Seeded Draw"
                        Rbutton.IsChecked = True
                    Case 2 : g.Text = "Seeded Draw - Top Seeds Home"
                    Case 3 : g.Text = "Random Draw"
                    Case 4 : g.Text = "Random Draw - Progressive"
                End Select
                Rbutton.Content = g
                Rbutton.Tag = r
                AddHandler Rbutton.Checked, AddressOf TourneyDraw_Checked
                wgrid.Children.Add(Rbutton)
                ' Buttons sit in rows 1, 3, 5 and 7, with each description in the row below; for
                ' example, r = 3 gives button row 5 and text row 6. Row 0 holds the title and row
                ' 9 the buttons.
                Grid.SetRow(Rbutton, 1 + (r - 1) * 2)

                Select Case r
                    Case 1 : AddGridTB(wgrid, "Teams will be seeded according to the order they are entered into the draw, and maintain that order throughout the draw.", glGlobal.hbrush, 2 + ((r - 1) * 2), 0, "ILW", 14)
                    Case 2 : AddGridTB(wgrid, "Teams will be seeded according to the order they are entered into the draw. In subsequent rounds the higher seed will always play at home.", glGlobal.hbrush, 2 + ((r - 1) * 2), 0, "ILW", 14)
                    Case 3 : AddGridTB(wgrid, "Teams will be randomly placed in the draw.  Subsequent rounds will also be randomly drawn.", glGlobal.hbrush, 2 + ((r - 1) * 2), 0, "ILW", 14)
                    Case 4 : AddGridTB(wgrid, "Teams will be randomly placed in the draw.  However, in subsequent rounds the teams maintain the same order.", glGlobal.hbrush, 2 + ((r - 1) * 2), 0, "ILW", 14)
                End Select
            Next

            Dim a As New StackPanel
            a.Orientation = Orientation.Horizontal
            a.HorizontalAlignment = Windows.HorizontalAlignment.Center
            Grid.SetRow(a, 9)
            Grid.SetColumnSpan(a, 8)
            wgrid.Children.Add(a)
            a.Children.Add(AddButton("Continue", "0", 65, 0, 0, True, False, False, , 1, 0, glSeasonW.ActualWidth / 15, 1))
            a.Children.Add(AddButton("Cancel", "1", 65, 0, 0, True, False, False, , 1, 0, glSeasonW.ActualWidth / 15, 1))
        End With

        msg.Owner = glSeasonW
        msg.ShowDialog()
    End Sub
    Public Sub TourneyDraw_Checked(sender As Object, e As RoutedEventArgs)
        Dim rButton As Object = DirectCast(e.Source, FrameworkElement).Tag
        ' The Tag holds the loop index r, so Val gives the draw option number 1 to 4.
        glSeasonCreation.Draw = Val(rButton)
    End Sub
    Public Sub Tourney_Draw_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        glGlobal.MessageReturn = Val(DirectCast(sender, FrameworkElement).Tag)
        ' Tag "0" is Continue and "1" is Cancel. Both close the dialog, and the caller tells them
        ' apart through MessageReturn.
        Select Case Val(DirectCast(sender, FrameworkElement).Tag)
            Case 0 : msg.Close()
            Case 1 : msg.Close()
        End Select
    End Sub

End Module
