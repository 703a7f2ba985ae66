' Builds WPF tooltips for the season window. GetToolTip stacks a bold underlined title over a
' wrapped message, optionally followed by a second pair, in a panel capped at one eighth of the
' window width. GetToolTipNew looks up a title and body by id in the tooltips XML file and passes
' them to GetToolTip.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml

Module Display_ToolTips


    Public Function GetToolTip(Title As String, Message As String, Optional Title1 As String = "", Optional Message1 As String = "") As ToolTip
        Dim tt As New ToolTip
        ' When tooltips are turned off in the user options, an empty ToolTip is still returned, so
        ' callers can assign the result without checking it.
        If glUserOpt.ToolTips = False Then Return tt


        Dim sp As New StackPanel
        Dim tb As New TextBlock

        tb.FontSize = GetFontSize(16, False)
        tb.FontWeight = FontWeights.Bold
        tb.Text = Title
        tb.TextWrapping = TextWrapping.Wrap
        tb.TextDecorations = TextDecorations.Underline
        tb.TextAlignment = TextAlignment.Left
        sp.Children.Add(tb)
        tb = New TextBlock
        tb.FontSize = GetFontSize(14, False)
        tb.Text = Message
        tb.TextWrapping = TextWrapping.Wrap
        tb.TextAlignment = TextAlignment.Left
        ' Both timing values are in milliseconds, so 120000 is two minutes.
        ToolTipService.SetBetweenShowDelay(tt, 120000)
        ToolTipService.SetHasDropShadow(tt, True)
        ToolTipService.SetShowDuration(tt, 120000)
        tt.StaysOpen = True
        sp.Children.Add(tb)

        ' The second title and message are added only when Title1 is non-empty. Message1 on its
        ' own is ignored.
        If Title1 <> "" Then
            tb = New TextBlock
            tb.FontSize = GetFontSize(14, False)
            tb.FontWeight = FontWeights.Bold
            tb.Text = Title1
            tb.TextWrapping = TextWrapping.Wrap
            tb.TextDecorations = TextDecorations.Underline
            tb.TextAlignment = TextAlignment.Left
            sp.Children.Add(tb)
            tb = New TextBlock
            tb.FontSize = GetFontSize(14, False)
            tb.Text = Message1
            tb.TextWrapping = TextWrapping.Wrap
            tb.TextAlignment = TextAlignment.Left
            sp.Children.Add(tb)
        End If

        sp.MaxWidth = glSeasonW.ActualWidth / 8
        tt.Content = sp
        Return tt

    End Function

    ''' <summary>
    ''' Scans the file entry by entry and returns the first entry whose id attribute equals Tip. If
    ''' nothing matches, the returned ToolTip is empty.
    ''' </summary>
    Function GetToolTipNew(Tip As String) As ToolTip
        Dim tt As New ToolTip
        Dim reader As New XmlTextReader(glPath & "data\tooltips.xml")
        ' Clearing the resolver keeps the reader from fetching external resources referenced by
        ' the file.
        reader.XmlResolver = Nothing
        reader.WhitespaceHandling = WhitespaceHandling.None
        ' Two reads move past the nodes that come before the first entry, so the loop's own Read
        ' lands on each entry's start element.
        reader.Read()
        reader.Read()

        While Not reader.EOF
            reader.Read()
            ' The first node that is not a start element, such as a closing tag, ends the scan.
            If reader.IsStartElement = False Then Exit While
            Dim id As String = reader.GetAttribute("id")
            ' Stepping inside the entry lets ReadElementString consume the title and then the tip,
            ' which must appear in that order.
            reader.Read()

            Dim title As String = reader.ReadElementString("title")
            Dim body As String = reader.ReadElementString("tip")
            If id = Tip Then
                tt = GetToolTip(title, body)
                Exit While
            End If
        End While

        reader.Close()

        Return tt
    End Function
End Module
