''' <summary>
''' Narrates the marker-by-marker run of a long gain from .Play.OriginalYardLine and
''' .Play.ReturnYds, followed by the lines that close it. LongGainV4 takes a commentary file, a stop
''' flag and a fumble flag. The stop flag suppresses the breakaway, tackle and gain lines, and the
''' fumble flag switches the in-bounds tackle line to the file's -F or -FWR form, chosen by a
''' weather roll.
''' </summary>
Module Comm_LongGain
    Public Sub LongGainV4(Optional ByVal sFile As String = "", Optional ByVal sStop As Boolean = False, Optional ByVal sFumb As Boolean = False)

        If sFile = "" Then sFile = "Long\Long"

        Dim I As Integer
        Dim bCold As Integer
        Dim J As Integer
        Dim i2 As Integer
        Dim sLoss As Integer
        Dim cFile As String

        With glGame(glGlobal.RTSGame)

            cFile = sFile & "-F"

            If .Play.Weather_Fumble = True Then
                sLoss = fRand(.Weather(6, 0))
                If sLoss <= .Weather(6, 1) Then bCold = True Else cFile = sFile & "-FWR"
            End If

            ' i2 is the end spot rounded down to a ten, one ten lower when the units digit is
            ' under 4; 63 gives 50 and 67 gives 60. The walk stops at the first marker past i2.
            i2 = .Play.OriginalYardLine + .Play.ReturnYds

            If i2 Mod 10 < 4 Then
                i2 = Int(i2 / 10) * 10 - 10
            Else
                i2 = Int(i2 / 10) * 10
            End If

            For I = 10 To 90 Step 10

                If fRand(3) = 1 Then Call ThrowFlagOnField()

                If .Play.OriginalYardLine < I Then

                    If i2 >= I Then
                        If I = 50 Then
                            Call ShowComm("Long\Long", "OverMidField")
                        ElseIf I = 90 And .Play.OriginalYardLine + .Play.ReturnYds >= 100 Then
                            Call ShowComm("Long\Long", "TD")
                        ElseIf I < 50 Then
                            Call ShowComm("Long\Long", "Over", Format(I))
                        Else
                            Call ShowComm("Long\Long", "Into", Format(100 - I))
                        End If
                        ' J counts the markers called. From the third marker on, a scoring run not
                        ' held by sStop breaks off with the Gone line when fRand(10) is at most J.
                        ' The odds grow with each marker, and Gone ends the walk early.
                        J += 1
                        If J > 2 Then
                            If .Play.RushTD And sStop = False Then
                                If glInternet.Connected Then Call IRN("Comm Long Gain Long Gone")
                                If fRand(10) <= J Then
                                    Call ShowComm(sFile, "Gone")
                                    Exit For
                                End If
                            End If
                        End If
                    Else
                        Exit For
                    End If

                End If

            Next

            ' A scoring or Good play gets no tackle line. The cold line still follows, and then
            ' the routine returns before the gain line.
            If sStop = False Then
                If .Play.RushTD = False And .Play.Good = False Then
                    If .Play.PlayOB Then
                        Call ShowComm(sFile, "TackledOB")
                    Else
                        If sFumb = True Then
                            Call ShowComm(cFile, "TackledIB")
                        Else
                            Call ShowComm(sFile, "TackledIB")
                        End If
                    End If
                End If
            End If

            If bCold Then Call ShowComm("Analyst\Cold", "Cold")

            If .Play.RushTD = True Or .Play.Good = True Then Exit Sub

            If sFumb = False And sStop = False Then
                Select Case .Play.ReturnYds
                    Case Is < 30
                        Call ShowComm("Long\Long", "Gain30")
                    Case Is < 50
                        Call ShowComm("Long\Long", "Gain50")
                    Case Is < 70
                        Call ShowComm("Long\Long", "Gain70")
                    Case Else
                        Call ShowComm("Long\Long", "Gain100")
                End Select
            End If

        End With

    End Sub

End Module
