Module AI_PlayCall

    ''' <summary>
    ''' Appends one line only when TrackAI is on and not in AutoPlay.
    ''' </summary>
    Sub TrackOffense(ByVal sText As String)
        'PURPOSE: tracks the Offensive test; this tracks prob and bonus to choosing a formation or playcall
        'NOTE: Do not track when on autoplay

        If glGame(glGlobal.RTSGame).AutoPlay Then Exit Sub
        If glUserOpt.TrackAI Then
            glTest.OffenseText += sText & vbCr
        End If
    End Sub

    Sub TrackGFI(ByVal sText As String)
        'PURPOSE:tracks the GFI choice
        'NOTE:do not track when on autoplay
        If glGame(glGlobal.RTSGame).AutoPlay Then Exit Sub
        If glUserOpt.TrackAI Then
            glTest.GFIText += sText & vbCr
        End If
    End Sub

    ''' <summary>
    ''' Resets both logs to their headers; AutoPlay leaves them untouched.
    ''' </summary>
    Public Sub ClearTrackAI()
        'PURPOSE: clears out my Offensive and GFI tracking
        'CALLED FROM: form1, modules
        If glGame(glGlobal.RTSGame).AutoPlay Then Exit Sub
        If glUserOpt.TrackAI Then
            glTest.OffenseText = "OFFENSE" & vbCr
            glTest.GFIText = "GFI" & vbCr
        End If
    End Sub

    ''' <summary>
    ''' Order matters: onside checks come first, then the hurry squib. FreeKick overrides both. The
    ''' last block runs only while KoType is still 1.
    ''' </summary>
    Sub GetAIKOType()
        'PURPOSE: Chooses my kickoff type; normal, onside, squib, free

        Dim iSit As Integer = GetSituation()
        Dim iSecondsCheck As Integer
        Dim iL As Integer
        Dim bKRTD As Boolean
        Dim l As Integer, m As Integer
        With glGame(glGlobal.RTSGame)
            .Play.Player = .KOKick(.Poss)
            .KoType = 1 'normal kick off
            ' Onside with 12 seconds or less left in an even quarter, only without KO2024.
            If glGA(glGlobal.RTSGame).Quarter Mod 2 = 0 And glSeasonRules.KO2024 = False Then
                If Not .Seconds > 12 Then
                    .KoType = 2 'this is onside
                End If
            End If
            ' Example: Data(61) 1 and stat 0 give 10 + (2 - 1) * 10 = 20.
            l = 10 + (glGA(glGlobal.RTSGame).GAStats(1 - .Poss).Data(61) * 2 + glTStatsO(86, .Teams(1 - .Poss).ID) - 1) * 10
            ' Index 0 is skipped. The first uninjured returner with a KR TD sets bKRTD and ends
            ' the loop.
            For m = 1 To .Teams(1 - .Poss).KRNos.Count - 1

                With .Players(1 - .Poss).Players(.Teams(1 - .Poss).KRNos(m))
                    If Not .InjNew_Inj Then
                        If .KR.TD > 0 Then
                            bKRTD = True
                            If glSeasonOpt.DraftRP = True Then
                                l += 10
                            End If
                            Exit For
                        End If
                    End If

                End With

            Next

            If bKRTD And l > 0 Then
                If Not glSeasonOpt.HTH Then
                    If Not glSeasonRules.KO2024 Then
                        ' Onside when the fRand roll is not above l.
                        If Not fRand(100, 0) > l Then
                            .KoType = 2 'onside
                        End If
                    End If
                End If
            End If

            If fGetHurry() Then
                GetSituation()
                ' Example: 1 timeout left and iSit -4 give 120 + 60 + 90 = 270 seconds.
                iSecondsCheck = 120 + (3 - .TimeOuts(.Poss)) * 30
                If iSit < -2 Then    'win by more than a FG
                    iSecondsCheck += 90
                End If
                If glGA(glGlobal.RTSGame).Quarter = 4 Then
                    If Not .Seconds > iSecondsCheck Then
                        If iSit < 0 Then
                            If Not (iSit = -6 And .Seconds < 120) Then 'take a shot at an FG
                                .KoType = 3 'this is short kick
                            End If
                        End If
                    End If
                End If
            End If

            If .FreeKick Then
                .KoType = 4 'free kick
            End If

            ' Runs only when Data(56) is 0. Each random check can switch a trailing team to a
            ' squib.
            If .KoType = 1 And glGA(glGlobal.RTSGame).GAStats(.Poss).Data(56) = 0 And glSeasonRules.KO2024 = False Then
                If glGA(glGlobal.RTSGame).Quarter = 3 Then
                    If glGA(glGlobal.RTSGame).Pts(0, .Poss) < glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                        If fRand(100, 0) = 1 Then .KoType = 3
                    End If
                End If
                iL = .YardLine - (45 - glSeasonRules.KOYL * 5)         'kick from YL
                If iL > 10 Then 'only 5 yard difference anyhow
                    'NOTE: need them to be penalized (or defense have high number) (1-Poss) lowers the chance of kicking the football
                    'Me being behind also lowers the chance of kicking the football
                    If glGA(glGlobal.RTSGame).Pts(0, .Poss) < glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                        If fRand(10, 0) = 1 Then .KoType = 3
                    End If
                End If
            End If

        End With
    End Sub

End Module
