''' <summary>
''' Is_Def reports whether iT equals any of CrossDT(0) to CrossDT(5) of glUIDDB(iUID), stopping at
''' the first match.
''' </summary>
Module Library_Stats

    Public Function Is_Def(ByVal iUID As Integer, ByVal iT As Integer) As Boolean
        Dim bOK As Boolean = False
        For i As Integer = 0 To 5
            If glUIDDB(iUID).CrossDT(i) = iT Then
                If glUIDDB(iUID).CrossDT(i) = iT Then
                    bOK = True
                    Exit For
                End If
            End If
        Next i

        Return bOK
    End Function

End Module
