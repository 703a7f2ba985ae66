''' <summary>
''' Announces the defensive call from glGame(glGlobal.RTSGame).Defense: a key for the scheme, then
''' lines for the run key, pass key, coverage and outside setting. Player names come from the roster
''' of the team in possession, indexed by the player numbers stored in Defense. The three blitz
''' schemes first call ShowCommBlitzDepth, so its line comes before the scheme line.
''' </summary>
Module Comm_Defense

    Public Sub CommDefense()
        Dim szCall As String

        Dim AA As String = ""
        With glGame(glGlobal.RTSGame)
            Select Case .Defense.DDefense
                Case 1
                    AA = "SY"
                Case 2
                    AA = "Run"
                Case 3
                    AA = "AP"
                Case 4
                    AA = "BMP"
                Case 5
                    AA = "APT"
                Case 6
                    AA = "SoftMan"
                Case 7
                    AA = "DZone"
                Case 8
                    ShowCommBlitzDepth()
                    AA = "BLBSACK"
                Case 9
                    ShowCommBlitzDepth()
                    AA = "BFSSACK"
                Case 10
                    ShowCommBlitzDepth()
                    AA = "BALL"
                Case 11
                    AA = "Prevent"
                Case 12
                    AA = "BLRUN"
                Case 13
                    AA = "IRUN"
                Case 14
                    AA = "ORUN"
                Case 15
                    AA = "StdMAN"
                Case 16
                    AA = "StdZONE"
            End Select
            ' D2DB adds a suffix to the scheme key, so DDefense 1 becomes SYDB.
            If .Defense.D2DB Then AA &= "DB"
            ShowComm("Defense\Defense", AA, "", False, False)
            If .Defense.RunKey > 0 Then
                ' When the run key is the possessing team's quarterback, the RKQB line is used
                ' instead of RK.
                If .QB(.Poss) = .Defense.RunKey Then
                    szCall = .Players(.Poss).Players(.QB(.Poss)).sName
                    ShowComm("Defense\Defense", "RKQB", szCall, False, False)
                Else
                    szCall = .Players(.Poss).Players(.Defense.RunKey).sName
                    ShowComm("Defense\Defense", "RK", szCall, False, False)
                End If
            End If
            szCall = ""
            If .Defense.PassKey > 0 Then szCall = .Players(.Poss).Players(.Defense.PassKey).sName
            If szCall <> "" Then
                ' PKDB needs both D2DB and DCRB; either alone gives PK.
                If .Defense.D2DB And .Play.DCRB Then
                    ShowComm("Defense\Defense", "PKDB", szCall, False, False)
                Else
                    ShowComm("Defense\Defense", "PK", szCall, False, False)
                End If
            End If
            szCall = ""
            If .Defense.DC(1) > 0 Then
                szCall = .Players(.Poss).Players(.Defense.DC(1)).sName
            End If
            ' A non-zero DC(2) gives the 2DC line with both names joined by and; otherwise the
            ' single name uses TC when TRP is set, else DC.
            If .Defense.DC(2) Then
                szCall &= " and " & .Players(.Poss).Players(.Defense.DC(2)).sName
                If szCall = "" Then szCall = ""
                ShowComm("Defense\Defense", "2DC", szCall, False, False)
            Else
                If szCall <> "" Then
                    If .Defense.TRP Then
                        ShowComm("Defense\Defense", "TC", szCall, False, False)
                    Else
                        ShowComm("Defense\Defense", "DC", szCall, False, False)
                    End If
                End If
            End If
            ' The outside line comes last and does not depend on the other calls.
            If .Defense.Outside Then ShowComm("Defense\Defense", "Outside", "", False, False)
        End With
    End Sub

    ''' <summary>
    ''' BLT chooses between the StdMAN and APT keys, the same ones DDefense 15 and 5 use.
    ''' </summary>
    Sub ShowCommBlitzDepth()
        Dim sShow As String = ""
        With glGame(glGlobal.RTSGame)

            Select Case .Defense.BLT
                Case False
                    sShow = "StdMAN"
                Case True
                    sShow = "APT"
            End Select
            ShowComm("Defense\Defense", sShow, "", False, False)
        End With
    End Sub
End Module
