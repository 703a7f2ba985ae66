' Looks up a highlight title by numeric id in data\stats\highlights.xml. It returns "" when the id
' is absent.
Imports System.Xml
Module File_xml
    Public Function GetHighlightxml(ByVal ID As Integer) As String
        Dim HighlightTitle As String = ""
        Dim lPathAFN As String = glPath & "data\stats\highlights.xml"
        Dim xTextR As XmlTextReader = New XmlTextReader(lPathAFN)
        xTextR.XmlResolver = Nothing
        xTextR.WhitespaceHandling = WhitespaceHandling.None
        ' Two reads skip the document prologue and the root element.
        xTextR.Read()
        xTextR.Read()
        Do While Not (xTextR.EOF = True)
            xTextR.Read()
            If xTextR.IsStartElement = False Then Exit Do
            Dim lID As String = xTextR.GetAttribute("id")
            ' Moves onto the title child, which ReadElementString consumes, ready for the next
            ' record.
            xTextR.Read()
            HighlightTitle = xTextR.ReadElementString("title")
            If lID = ID Then
                Exit Do
            End If
            HighlightTitle = ""
        Loop
        xTextR.Close()
        Return HighlightTitle
    End Function
End Module
