Partial Module Engine_Pass_SecRec
    Public Function fIsSecRec(ByVal sD2 As Integer) As Boolean

        'Simplify the secondary receivers...
        Dim rv As Boolean = False
        Dim dw As Integer

        With glGame(glGlobal.RTSGame)

            ' Defences 8-10 always return False.
            If .Defense.DDefense > 7 And .Defense.DDefense < 11 Then
                'Is man-to-man...we aren't interested in man to man
            Else
                'Is this due to a max effect only?
                dw = fGetDefEffect(.Play.PlayNumber, .Defense.DDefense, False)
                ' Otherwise the result is True only for a negative defence effect with sD2 of 9.
                If dw < 0 Then
                    'Due to a max effect...
                    If sD2 = 9 Then rv = True
                End If
            End If
        End With

        fIsSecRec = rv

    End Function

End Module
