' Wraps System.Drawing calls that draw boxes, lines and text onto a printed page through the
' PrintPageEventArgs graphics. The three text routines differ only in how they read X1: as the
' left edge, the centre or the right edge. All three centre the text vertically within a row of
' height RowH, so callers can lay out rows with a cursor without measuring text themselves.
Imports System.Drawing

Module Print_General

''' <summary>
''' Font family name, reset to Arial on every text call and changed to Courier New when
''' glGlobal.FontOverRide is set.
''' </summary>
Private mFont As String = "Arial"

Sub PrintRectangle(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal X1 As Single, ByVal Y1 As Single, ByVal Width As Single, ByVal Height As Single)
    ' Rectangle takes whole numbers, so the Single coordinates are rounded on conversion.
    Dim myrec As New Rectangle(X1, Y1, Width, Height)
    e.Graphics.DrawRectangle(Pens.Black, myrec)
End Sub

Sub PrintHighlightLine(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal X1 As Single, ByVal Y1 As Single, ByVal Width As Single, ByVal Height As Single)
    Dim myrec As New Rectangle(X1, Y1, Width, Height)
    e.Graphics.FillRectangle(Brushes.LightGray, myrec)
    e.Graphics.DrawRectangle(Pens.LightGray, myrec)
End Sub

Sub PrintRectangleFill(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal X1 As Single, ByVal Y1 As Single, ByVal Width As Single, ByVal Height As Single)
    Dim myrec As New Rectangle(X1, Y1, Width, Height)
    ' The white fill blanks anything already drawn under the box before the black border goes on.
    e.Graphics.FillRectangle(Brushes.White, myrec)
    e.Graphics.DrawRectangle(Pens.Black, myrec)
End Sub

''' <summary>
''' Width and Height are offsets from the start point, so a horizontal line passes a Height of 0.
''' </summary>
Sub PPLine(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal X1 As Single, ByVal Y1 As Single, ByVal Width As Single, ByVal Height As Single)
    e.Graphics.DrawLine(Pens.Black, X1, Y1, X1 + Width, Y1 + Height)
End Sub

Sub PrintText(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal Text As String, ByVal X1 As Single, ByVal Y1 As Single, ByVal bBold As Boolean, ByVal bItalic As Boolean, ByVal bUnderline As Boolean, ByVal FS As Integer, ByVal RowH As Single)
    Dim font As Font
    Dim fB As FontStyle = FontStyle.Regular, fI As FontStyle = FontStyle.Regular, fU As FontStyle = FontStyle.Regular
    If bBold = True Then fB = FontStyle.Bold
    If bItalic = True Then fI = FontStyle.Italic
    If bUnderline = True Then fU = FontStyle.Underline

    mFont = "Arial"
    If glGlobal.FontOverRide = True Then mFont = "Courier New"
    ' FS is a size in points, and the style flags are combined with Or, so any mix of bold, italic
    ' and underline works.
    font = New Font(mFont, FS, fB Or fI Or fU)
    ' Centres the text in its row: with a RowH of 13.4 and a measured height of 16, the text moves
    ' up 1.3.
    Y1 = Y1 + (RowH - e.Graphics.MeasureString(Text, font).Height) / 2
    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
    e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
    e.Graphics.DrawString(Text, font, Brushes.Black, X1, Y1)
    ' The font is created on each call and disposed here after drawing.
    font.Dispose()
End Sub

Sub PrintTextC(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal Text As String, ByVal X1 As Single, ByVal Y1 As Single, ByVal bBold As Boolean, ByVal bItalic As Boolean, ByVal bUnderline As Boolean, ByVal FS As Integer, ByVal RowH As Single)
    Dim font As Font
    Dim fB As FontStyle = FontStyle.Regular, fI As FontStyle = FontStyle.Regular, fU As FontStyle = FontStyle.Regular
    If bBold = True Then fB = FontStyle.Bold
    If bItalic = True Then fI = FontStyle.Italic
    If bUnderline = True Then fU = FontStyle.Underline

    mFont = "Arial"
    If glGlobal.FontOverRide = True Then mFont = "Courier New"
    font = New Font(mFont, FS, fB Or fI Or fU)
    ' X1 is read as the centre, so half the measured width is subtracted; text 40 wide placed at
    ' 300 starts at 280.
    X1 = X1 - (e.Graphics.MeasureString(Text, font).Width) / 2
    Y1 = Y1 + (RowH - e.Graphics.MeasureString(Text, font).Height) / 2
    e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
    e.Graphics.DrawString(Text, font, Brushes.Black, X1, Y1)
    font.Dispose()
End Sub

Sub PrintTextR(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal Text As String, ByVal X1 As Single, ByVal Y1 As Single, ByVal bBold As Boolean, ByVal bItalic As Boolean, ByVal bUnderline As Boolean, ByVal FS As Integer, ByVal RowH As Single)
    Dim font As Font
    Dim fB As FontStyle = FontStyle.Regular, fI As FontStyle = FontStyle.Regular, fU As FontStyle = FontStyle.Regular
    If bBold = True Then fB = FontStyle.Bold
    If bItalic = True Then fI = FontStyle.Italic
    If bUnderline = True Then fU = FontStyle.Underline

    mFont = "Arial"
    If glGlobal.FontOverRide = True Then mFont = "Courier New"
    font = New Font(mFont, FS, fB Or fI Or fU)
    ' X1 is read as the right edge, so the full measured width is subtracted and columns of
    ' numbers line up on their last digit.
    X1 = X1 - (e.Graphics.MeasureString(Text, font).Width)
    Y1 = Y1 + (RowH - e.Graphics.MeasureString(Text, font).Height) / 2
    e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
    e.Graphics.DrawString(Text, font, Brushes.Black, X1, Y1)
    font.Dispose()
End Sub

End Module
