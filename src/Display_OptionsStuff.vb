' Builds themed WPF option controls (labels, sliders, text boxes, check boxes, radio buttons and
' boxed sub-grids) and binds them to one of several global option objects. Row helpers add a new
' row to the caller's Grid and stamp the control with that row index, so each call stacks below
' the previous one. GetOptionsStackPanel adds its panel to the grid itself, while GetOptionsSlider
' and GetOptionsCheckbox only set the row and return the control for the caller to add. An integer
' code picks the binding source, and the code sets are not identical across helpers.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Interop
Imports System.Runtime.InteropServices
Imports System.Windows.Threading

Module Display_OptionsStuff

    ''' <summary>
    ''' Adds a TextBlock to stk, styled by the single-character flags in Note, and returns nothing.
    ''' InStr is case-sensitive here, so only uppercase letters act as flags. When flags conflict,
    ''' the later test wins: with "RC" the text ends up centred.
    ''' </summary>
    Public Sub AddStkTB(ByVal stk As StackPanel, ByVal sText As String, Optional ByVal w As Integer = 0, Optional Note As String = "", Optional ToolTip As String = "")
        'Ok add a textblock that does stuff
        'Notes: C=Center; R=Right; O = Opacity .5; U = Underline; I=Italics; B = Bold; A = Big; H = Head3; + or M = Margins; T=Tag; F = Field; ^ = RED; Z=Centered
        '   X = Exclamation Like (white in front of red); $=Black, ^ = Red, Y = High
        Dim TB As New TextBlock
        TB.Text = sText
        TB.TextAlignment = TextAlignment.Left
        TB.FontSize = GetFontSize(16, False)
        TB.Foreground = New SolidColorBrush(glSkin.Fore)
        If InStr(Note, "R") > 0 Then TB.TextAlignment = TextAlignment.Right
        If InStr(Note, "C") > 0 Then TB.TextAlignment = TextAlignment.Center
        If InStr(Note, "O") > 0 Then TB.Opacity = 0.5
        If InStr(Note, "U") > 0 Then TB.TextDecorations = TextDecorations.Underline
        If InStr(Note, "I") > 0 Then TB.FontStyle = FontStyles.Italic
        ' Bold also shrinks the font to 15, but "A" or any "-" flag tested afterwards replaces
        ' that size.
        If InStr(Note, "B") > 0 Then TB.FontWeight = FontWeights.Bold : TB.FontSize = GetFontSize(15, False)
        If InStr(Note, "A") > 0 Then TB.FontSize = GetFontSize(18, False) : TB.Margin = New Thickness(2) : TB.Padding = New Thickness(0) : TB.FontWeight = FontWeights.Bold
        If InStr(Note, "Y") > 0 Then TB.Margin = New Thickness(2) : TB.Padding = New Thickness(0) : TB.FontWeight = FontWeights.Bold : TB.Foreground = New SolidColorBrush(glSkin.High)
        If InStr(Note, "H") > 0 Then TB.Margin = New Thickness(2) : TB.Padding = New Thickness(0) : TB.FontWeight = FontWeights.Bold : TB.Foreground = New SolidColorBrush(glSkin.High)
        If InStr(Note, "K") > 0 Then TB.Background = New SolidColorBrush(Colors.Black) : TB.Background.Opacity = 0.75
        ' A run of dashes is a substring test, so "--" also matches "-" and "---" matches all
        ' three. For example, "---" sets 14, then 12, then 10, and the last assignment stands.
        If InStr(Note, "-") > 0 Then TB.FontSize = GetFontSize(14, False)
        If InStr(Note, "--") > 0 Then TB.FontSize = GetFontSize(12, False)
        If InStr(Note, "---") > 0 Then TB.FontSize = GetFontSize(10, False)
        ' The width goes through GetFontSize, so it scales the same way the font sizes do, not as
        ' a raw pixel value.
        If w > 0 Then TB.Width = GetFontSize(w, False)
        TB.SnapsToDevicePixels = True
        ' Any margin set earlier by A, Y or H is replaced at this point. Only the F, +, M and X
        ' flags below decide the final margin, with the last matching one winning.
        TB.Margin = New Thickness(0)
        TB.TextWrapping = TextWrapping.Wrap
        TB.VerticalAlignment = System.Windows.VerticalAlignment.Center
        TB.Padding = New Thickness(0)
        TB.Margin = New Thickness(4, 0, 4, 0)
        If InStr(Note, "F") > 0 Then TB.Margin = New Thickness(10, 0, 4, 0)
        If InStr(Note, "+") > 0 Then TB.Margin = New Thickness(10, 10, 10, 10)
        If InStr(Note, "Z") > 0 Then TB.HorizontalAlignment = HorizontalAlignment.Center
        If InStr(Note, "M") > 0 Then TB.Margin = New Thickness(10)
        If InStr(Note, "X") > 0 Then TB.Margin = New Thickness(5, 0, 0, 0) : TB.Background = Brushes.White : TB.Foreground = Brushes.DarkRed
        If InStr(Note, "$") > 0 Then TB.Foreground = Brushes.Black
        If InStr(Note, "^") > 0 Then TB.Foreground = Brushes.DarkRed
        ' Caps the block at a quarter of glSeasonW's current rendered width, so that window must
        ' already be laid out for the cap to be non-zero.
        If InStr(Note, "W") > 0 Then TB.MaxWidth = glSeasonW.ActualWidth / 4 : TB.VerticalAlignment = System.Windows.VerticalAlignment.Top
        ' V, E, D and P turn the block into a clickable, underlined link that runs the attached
        ' handler on MouseDown. Each flag wires a different handler.
        If InStr(Note, "V") > 0 Then AddHandler TB.MouseDown, AddressOf OnPadres_Click : TB.Foreground = glGlobal.hbrush : TB.TextDecorations = TextDecorations.Underline : TB.Cursor = Cursors.Hand
        If InStr(Note, "E") > 0 Then AddHandler TB.MouseDown, AddressOf OnDraranix_Click : TB.Foreground = glGlobal.hbrush : TB.TextDecorations = TextDecorations.Underline : TB.Cursor = Cursors.Hand
        If InStr(Note, "D") > 0 Then AddHandler TB.MouseDown, AddressOf OnDataDir_Click : TB.Foreground = glGlobal.hbrush : TB.TextDecorations = TextDecorations.Underline : TB.Cursor = Cursors.Hand
        If InStr(Note, "P") > 0 Then AddHandler TB.MouseDown, AddressOf OnProgramDir_Click : TB.Foreground = Brushes.Blue : TB.TextDecorations = TextDecorations.Underline : TB.Cursor = Cursors.Hand
        If ToolTip <> "" Then
            ' ToolTip is expected as two parts joined by a colon. The first and second pieces
            ' become the first two arguments of GetToolTip.
            Dim X() As String = Split(ToolTip, ":")
            'Add The Tip
            If glUserOpt.ToolTips Then TB.ToolTip = GetToolTip(X(0), X(1), "", "")
        End If
        stk.Children.Add(TB)
        'Done.
    End Sub


    ''' <summary>
    ''' Builds a vertical panel with Text1 on top and a horizontal row underneath holding Text2, a
    ''' slider and Text3. The panel is placed in a new last row of g, and the caller must add the
    ''' returned panel to g.
    ''' </summary>
    Public Function GetOptionsSlider(ByVal g As Grid, ByVal Text1 As String, ByVal Text2 As String, ByVal Text3 As String, ByVal Bind As String, ByVal BindType As Integer, Optional ByVal iStart As Integer = 0, Optional ByVal iFinish As Integer = 1) As StackPanel
        'We have a nifty function that runs two lines of text and a slider all in one stackpanel

        Dim stk1 As New StackPanel
        Dim stkMain As New StackPanel
        stkMain.Orientation = Orientation.Vertical
        stk1.Orientation = Orientation.Horizontal
        'Ok add a row
        g.RowDefinitions.Add(New RowDefinition)
        ' The row index is the count after the Add, minus one. The first call on an empty grid
        ' therefore lands in row 0.
        Grid.SetRow(stkMain, g.RowDefinitions.Count - 1)
        'Add Label One
        AddStkTB(stkMain, Text1)
        'Add Label Two
        AddStkTB(stk1, Text2)

        'Add the Sliders
        Dim S As New Slider
        With S
            .Maximum = iFinish
            .Minimum = iStart
            .FontSize = GetFontSize(20, False)
            .Margin = New Thickness(GetThickness(5))
            .Width = glSeasonW.ActualWidth / 6

            Dim myBinding As New Binding(Bind)
            'Is the bind a user thing or a season thing
            Select Case BindType
                Case 1
                    myBinding.Source = glUserOpt
                Case 3
                    myBinding.Source = glGlobalOpt
                Case 4
                    myBinding.Source = glSeasonOpt
                Case 2
                    myBinding.Source = glSeasonRules
            End Select
            .SetBinding(Slider.ValueProperty, myBinding)
            .TickFrequency = 1
            ' Only a 0-100 style range gets coarser ticks. For example, 0 to 100 gives 11 ticks,
            ' while 0 to 1 keeps a tick at every whole step.
            If iFinish = 100 Then .TickFrequency = 10
            .Foreground = New SolidColorBrush(glSkin.Fore)
            .TickPlacement = System.Windows.Controls.Primitives.TickPlacement.BottomRight
            stk1.Children.Add(S)
        End With

        'Add Label Three
        AddStkTB(stk1, Text3)


        'Add the second stack to the main one
        stkMain.Children.Add(stk1)

        'All Done, 
        Return stkMain

    End Function


    ''' <summary>
    ''' Returns an unplaced, bold TextBox bound two-way to the Bind property. Width becomes the
    ''' minimum width, and ActWidth, when positive, fixes the actual width.
    ''' </summary>
    Public Function GetOptionsTextBox(ByVal Bind As String, ByVal BindTo As Integer, ByVal Width As Integer, ByVal bLeft As Boolean, Optional ActWidth As Integer = 0, Optional Note As String = "") As TextBox

        'Add the TextBox
        Dim T As New TextBox
        T.Background = New SolidColorBrush(glSkin.Back_VD)
        T.Foreground = New SolidColorBrush(glSkin.Fore)
        T.VerticalAlignment = Windows.VerticalAlignment.Bottom
        T.HorizontalAlignment = Windows.HorizontalAlignment.Left
        T.FontSize = GetFontSize(16, False)

        If bLeft Then
            T.HorizontalContentAlignment = Windows.HorizontalAlignment.Left
        Else
            T.HorizontalContentAlignment = Windows.HorizontalAlignment.Right
        End If
        T.Margin = New Thickness(GetThickness(5))
        If ActWidth > 0 Then T.Width = ActWidth

        'Bind to Accept Changes
        Dim myBinding As Binding
        myBinding = New Binding(Bind)

        ' Same source codes as the slider, plus 5 for glEnc. Unlisted codes fall back to the
        ' DataContext.
        Select Case BindTo
            Case 1 : myBinding.Source = glUserOpt
            Case 3 : myBinding.Source = glGlobalOpt
            Case 4 : myBinding.Source = glSeasonOpt
            Case 2 : myBinding.Source = glSeasonRules
            Case 5 : myBinding.Source = glEnc
        End Select
        myBinding.Mode = BindingMode.TwoWay

        T.SetBinding(TextBox.TextProperty, myBinding)
        T.MinWidth = Width
        ' Bind doubles as the element Name, so it must also be a legal WPF name. A dotted path
        ' would be rejected when Name is set.
        T.Name = Bind
        T.FontWeight = FontWeights.Bold

        T.SelectAll()
        Return T
    End Function

    ''' <summary>
    ''' Wraps a new Grid in a dark, rounded Border, appends it to stk and returns the inner Grid so
    ''' the caller can keep adding rows beneath the header.
    ''' </summary>
    Public Function AddGridStructureOption(ByVal text As String, ByVal stk As System.Windows.Controls.StackPanel, ByVal w As Object) As Object

        'Make a border
        Dim B As New Border
        With B
            .BorderBrush = New SolidColorBrush(glSkin.Fore)
            .BorderThickness = New Thickness(GetThickness(1))
            .CornerRadius = New CornerRadius(2)
            .Background = New SolidColorBrush(Colors.Black)
            .VerticalAlignment = System.Windows.VerticalAlignment.Top
            .Background.Opacity = 0.6
            .Margin = New Thickness(5)
            .Padding = New Thickness(2)
        End With

        'Now a grid
        Dim G As New Grid
        With G
            .SnapsToDevicePixels = False
            .VerticalAlignment = System.Windows.VerticalAlignment.Top
            ' Sizes the grid 8 below the stack's explicit width. For example, a 400-wide stack
            ' gives 392. If stk has no set Width, the result is NaN, which WPF treats as auto
            ' sizing.
            .Width = stk.Width - 8
            .Margin = New Thickness(0, 5, 0, 5)
            .Background = Brushes.Transparent
            ' Row 0 is always created at header height, even when no header text is added. Callers
            ' that add rows will therefore start below it.
            .RowDefinitions.Add(New RowDefinition)
            .RowDefinitions(0).Height = New GridLength(GetFontSize(25, False))
        End With

        'Add the Text Header
        Dim TH As New TextBlock
        With TH
            .FontSize = GetFontSize(17, False)
            .Margin = New Thickness(4, 0, 0, 0)
            .Padding = New Thickness(0)
            .TextAlignment = TextAlignment.Left
            .FontWeight = FontWeights.Bold
            .Foreground = New SolidColorBrush(glSkin.High)
            .Background = New SolidColorBrush(Colors.Transparent)
            .HorizontalAlignment = HorizontalAlignment.Left
            .Width = G.Width
            .Text = text
        End With
        ' The header sits in row 0 by default, because no row is set on it.
        If text <> "" Then G.Children.Add(TH)

        'Add th grid
        B.Child = G
        stk.Children.Add(B)
        'Done
        Return G

    End Function


    ''' <summary>
    ''' Unlike the slider and check box helpers, this one adds the horizontal panel to g itself, in
    ''' a new last row. Callers fill the returned panel without adding it again.
    ''' </summary>
    Public Function GetOptionsStackPanel(ByVal g As Grid) As StackPanel
        'This is basicallt ALL this function does. It sets up a Grid and a Stack
        'We could get larger margins, etc

        Dim Stk As New StackPanel
        'Ok add a row
        g.RowDefinitions.Add(New RowDefinition)
        Stk.Orientation = Orientation.Horizontal
        Grid.SetRow(Stk, g.RowDefinitions.Count - 1)
        g.Children.Add(Stk)
        Return Stk
    End Function

    ''' <summary>
    ''' Creates a themed, unbound, unplaced RadioButton. Its content is a wrapping TextBlock, so
    ''' long titles wrap instead of widening the button.
    ''' </summary>
    Public Function GetOptionsRadioButton(ByVal Title As String) As RadioButton
        'Vairable named radio on stack with Title that we'll bind later as we like
        Dim r As New RadioButton
        r.Foreground = New SolidColorBrush(glSkin.Fore)
        r.Margin = New Thickness(GetThickness(5)) : r.FontSize = GetFontSize(16, False)
        r.VerticalAlignment = System.Windows.VerticalAlignment.Center
        r.VerticalContentAlignment = System.Windows.VerticalAlignment.Center
        Dim t As New TextBlock
        t.FontSize = GetFontSize(16, False)
        t.TextWrapping = TextWrapping.Wrap
        t.VerticalAlignment = System.Windows.VerticalAlignment.Center
        t.TextAlignment = TextAlignment.Left

        t.Text = Title
        r.Content = t
        Return r
    End Function

    ''' <summary>
    ''' Sets the check box to a new last row of g but does not add it. The caller must add it to g's
    ''' children for it to appear.
    ''' </summary>
    Public Function GetOptionsCheckbox(ByVal g As Grid, ByVal Title As String, ByVal Bind As String, ByVal BindTo As Integer, Optional ByVal ResetClick As Boolean = False, Optional ToolTip As String = "") As CheckBox
        'We can do checkboxes two ways. The Title Path binds to the text as well, meaning clicking it reports. So, we set up our own textblock.
        'And this is also useful when Titles are long.

        Dim c As New CheckBox
        'Ok add a row
        g.RowDefinitions.Add(New RowDefinition)
        Grid.SetRow(c, g.RowDefinitions.Count - 1)
        c.Foreground = New SolidColorBrush(glSkin.Fore)
        c.VerticalAlignment = Windows.VerticalAlignment.Bottom
        c.Margin = New Thickness(GetThickness(5))
        Dim t As New TextBlock
        t.Foreground = New SolidColorBrush(glSkin.Fore)
        t.TextWrapping = TextWrapping.Wrap
        t.FontSize = GetFontSize(16, False)
        t.VerticalAlignment = System.Windows.VerticalAlignment.Center
        t.TextAlignment = TextAlignment.Left

        t.Text = Title
        c.Content = t

        Dim myBinding As Binding
        myBinding = New Binding(Bind)
        ' The glEnc source uses code 99 here, where GetOptionsTextBox uses 5. Codes 5 and other
        ' unlisted values fall back to the DataContext.
        Select Case BindTo
            Case 1 : myBinding.Source = glUserOpt
            Case 3 : myBinding.Source = glGlobalOpt
            Case 4 : myBinding.Source = glSeasonOpt
            Case 2 : myBinding.Source = glSeasonRules
            Case 99 : myBinding.Source = glEnc
        End Select
        myBinding.Mode = BindingMode.TwoWay
        c.SetBinding(CheckBox.IsCheckedProperty, myBinding)

        If ToolTip <> "" Then
            ' Tool tips are attached only when the user option for tool tips is on at build time.
            ' Changing that option later does not update controls that already exist.
            If glUserOpt.ToolTips Then c.ToolTip = GetToolTipNew(ToolTip)
        End If


        Return c
    End Function


End Module
