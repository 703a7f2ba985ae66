Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' The result table of the last play in bdr_Tables. The Table button (type 5) that
''' SetForNextPlay puts under the dice opens it and closes it again; every snap closes it.
''' </summary>
Module Stadium_Tables

    Public Sub ShowTable(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If glSeasonW.bdr_Tables.Visibility = Visibility.Visible Then
            HideTable()
        Else
            DrawTable()
        End If
    End Sub

    Public Sub HideTable()
        glSeasonW.bdr_Tables.Visibility = Visibility.Collapsed
        glSeasonW.bdr_Tables.Child = Nothing
    End Sub

    ''' <summary>
    ''' Table numbers are the ones the engine sets in .Table: 1 pass completion, 2 punt, 3 kickoff
    ''' return, 4 sack, 5 end-around, 6 scramble, 7 rushing, 8 short yardage.
    ''' </summary>
    Function fGetTableRows(ByVal iTable As Integer, ByRef sTitle As String) As String()
        Select Case iTable
            Case 1 : sTitle = "PASS COMPLETION" : Return glTables.PComp
            Case 2 : sTitle = "PUNT" : Return glTables.Punt
            Case 3 : sTitle = "KICKOFF RETURN" : Return glTables.KOR
            Case 4 : sTitle = "SACK" : Return glTables.Sack
            Case 5 : sTitle = "END AROUND" : Return glTables.EAR
            Case 6 : sTitle = "SCRAMBLE" : Return glTables.Scramble
            Case 7 : sTitle = "RUSHING" : Return glTables.Rush
            Case 8 : sTitle = "SHORT YARDAGE" : Return glTables.SY
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Each table row is a three-character dice limit followed by three-character cells, one per
    ''' rating column. The row and column the play used (FinalLine and FinalRating, else the
    ''' original roll and rating) are highlighted.
    ''' </summary>
    Sub DrawTable()
        Dim sTitle As String = ""
        With glGame(glGlobal.RTSGame)
            Dim sRows() As String = fGetTableRows(.Table, sTitle)
            If sRows Is Nothing Then Exit Sub
            Dim iLine As Integer = .TableRes.FinalLine
            If iLine <= 0 Then iLine = .TableRes.OrigDR
            Dim iCol As Integer = .TableRes.FinalRating
            If iCol <= 0 Then iCol = .TableRes.OrigRat

            Dim iCols As Integer = 0
            For r As Integer = 1 To UBound(sRows)
                If sRows(r) IsNot Nothing Then iCols = Math.Max(iCols, CInt(Int((Len(sRows(r)) - 3) / 3)))
            Next

            Dim g As New Grid
            SetGrid(g, 0, iCols + 1)
            AddGridRow(g)
            AddGridTB(g, sTitle, New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, iCols + 1)
            AddGridRow(g)
            AddGridTB(g, "Roll", New SolidColorBrush(glSkin.High), 1, 0, "C", 14)
            For c As Integer = 1 To iCols
                AddGridTB(g, Format(c, ""), New SolidColorBrush(glSkin.High), 1, c, "C", 14)
            Next
            For r As Integer = 1 To UBound(sRows)
                If sRows(r) Is Nothing OrElse Len(sRows(r)) < 3 Then Continue For
                AddGridRow(g)
                Dim iRow As Integer = g.RowDefinitions.Count - 1
                If r = iLine Then AddGridBorder(g, New SolidColorBrush(glSkin.Back_L), iRow, 0, 1, iCols + 1)
                AddGridTB(g, Trim(Left(sRows(r), 3)), New SolidColorBrush(glSkin.High), iRow, 0, "C", 13)
                For c As Integer = 1 To iCols
                    Dim br As Brush = glGlobal.fBrush
                    If r = iLine And c = iCol Then
                        AddGridBorder(g, New SolidColorBrush(glSkin.Yellow), iRow, c)
                        br = New SolidColorBrush(glSkin.Back_VD)
                    End If
                    AddGridTB(g, Trim(Mid(sRows(r), 4 + (c - 1) * 3, 3)), br, iRow, c, "C", 13)
                Next
            Next

            Dim sv As New ScrollViewer
            sv.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
            sv.Content = g
            glSeasonW.bdr_Tables.Child = sv
            glSeasonW.bdr_Tables.Visibility = Visibility.Visible
        End With
    End Sub
End Module
