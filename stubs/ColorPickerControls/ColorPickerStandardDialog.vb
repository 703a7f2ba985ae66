' STAND-IN for the ColorPickerControls library (a WPF colour-picker control set that no package
' registry here serves). Only its standard dialog is kept, with the members the program uses:
' InitialColor and SelectedColor (ShowDialog and WindowStartupLocation are the Window's own).
' The dialog is built in code: a row of basic colours, a slider for each of red, green and blue,
' and a swatch with the colour's hex value. OK closes it with True, Cancel with False.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace ColorPickerControls.Dialogs

    Public Class ColorPickerStandardDialog
        Inherits Window

        Private ReadOnly mSliders(2) As Slider
        Private ReadOnly mValues(2) As TextBlock
        Private ReadOnly mSwatch As New Border
        Private ReadOnly mHex As New TextBlock
        Private mInitial As Color = Colors.White
        Private mSelected As Color = Colors.White
        Private mShowing As Boolean

        Public Sub New()
            Title = "Select a Colour"
            SizeToContent = SizeToContent.WidthAndHeight
            ResizeMode = ResizeMode.NoResize
            ShowInTaskbar = False

            Dim stk As New StackPanel With {.Margin = New Thickness(10)}

            Dim wrpBasic As New WrapPanel With {.Width = 8 * 26}
            For Each c As Color In {Colors.Black, Colors.Gray, Colors.Silver, Colors.White, Colors.Maroon, Colors.Red, Colors.Orange, Colors.Gold,
                                    Colors.Yellow, Colors.Olive, Colors.Green, Colors.Lime, Colors.Teal, Colors.Navy, Colors.Blue, Colors.Purple}
                Dim btn As New Button With {.Width = 22, .Height = 22, .Margin = New Thickness(2), .Background = New SolidColorBrush(c), .Tag = c}
                AddHandler btn.Click, Sub(sender, e) ShowColor(CType(CType(sender, Button).Tag, Color))
                wrpBasic.Children.Add(btn)
            Next
            stk.Children.Add(wrpBasic)

            Dim grd As New Grid With {.Margin = New Thickness(0, 10, 0, 10)}
            grd.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
            grd.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(160)})
            grd.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(32)})
            Dim aNames() As String = {"Red", "Green", "Blue"}
            For i As Integer = 0 To 2
                grd.RowDefinitions.Add(New RowDefinition)
                Dim tb As New TextBlock With {.Text = aNames(i), .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(0, 0, 6, 0)}
                mSliders(i) = New Slider With {.Minimum = 0, .Maximum = 255, .TickFrequency = 1, .IsSnapToTickEnabled = True, .SmallChange = 1, .LargeChange = 16, .Margin = New Thickness(0, 3, 0, 3)}
                AddHandler mSliders(i).ValueChanged, AddressOf Slider_Changed
                mValues(i) = New TextBlock With {.VerticalAlignment = VerticalAlignment.Center, .TextAlignment = TextAlignment.Right}
                Grid.SetRow(tb, i) : Grid.SetRow(mSliders(i), i) : Grid.SetRow(mValues(i), i)
                Grid.SetColumn(mSliders(i), 1) : Grid.SetColumn(mValues(i), 2)
                grd.Children.Add(tb) : grd.Children.Add(mSliders(i)) : grd.Children.Add(mValues(i))
            Next
            stk.Children.Add(grd)

            mSwatch.Height = 40
            mSwatch.BorderBrush = Brushes.Black
            mSwatch.BorderThickness = New Thickness(1)
            mHex.HorizontalAlignment = HorizontalAlignment.Center
            mHex.VerticalAlignment = VerticalAlignment.Center
            mSwatch.Child = mHex
            stk.Children.Add(mSwatch)

            Dim stkButtons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 10, 0, 0)}
            Dim btnOK As New Button With {.Content = "OK", .Width = 70, .IsDefault = True, .Margin = New Thickness(0, 0, 6, 0)}
            AddHandler btnOK.Click, Sub(sender, e) DialogResult = True
            Dim btnCancel As New Button With {.Content = "Cancel", .Width = 70, .IsCancel = True}
            stkButtons.Children.Add(btnOK)
            stkButtons.Children.Add(btnCancel)
            stk.Children.Add(stkButtons)

            Content = stk
            ShowColor(mInitial)
        End Sub

        ''' <summary>
        ''' The colour the dialog opens with; setting it also makes it the selected colour.
        ''' </summary>
        Public Property InitialColor As Color
            Get
                Return mInitial
            End Get
            Set(value As Color)
                mInitial = value
                ShowColor(value)
            End Set
        End Property

        ''' <summary>
        ''' The colour chosen, always opaque.
        ''' </summary>
        Public ReadOnly Property SelectedColor As Color
            Get
                Return mSelected
            End Get
        End Property

        Private Sub ShowColor(ByVal c As Color)
            mSelected = Color.FromRgb(c.R, c.G, c.B)
            mShowing = True
            mSliders(0).Value = c.R
            mSliders(1).Value = c.G
            mSliders(2).Value = c.B
            mShowing = False
            mValues(0).Text = CStr(c.R)
            mValues(1).Text = CStr(c.G)
            mValues(2).Text = CStr(c.B)
            mSwatch.Background = New SolidColorBrush(mSelected)
            mHex.Text = String.Format("#{0:X2}{1:X2}{2:X2}", c.R, c.G, c.B)
            ' Dark text on light colours, light text on dark ones.
            mHex.Foreground = If(c.R * 299 + c.G * 587 + c.B * 114 > 128000, Brushes.Black, Brushes.White)
        End Sub

        Private Sub Slider_Changed(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
            If mShowing Then Return
            ShowColor(Color.FromRgb(CByte(mSliders(0).Value), CByte(mSliders(1).Value), CByte(mSliders(2).Value)))
        End Sub

    End Class

End Namespace
