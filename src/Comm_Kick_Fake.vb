''' <summary>
''' Turns the outcome of a fake kick into commentary under "Kick\FakeKick" or "Kick\KickerRun",
''' keyed by the gain in ReturnYds. Both methods band the gain and add an in- or out-of-bounds
''' variant from PlayOB. Gains of 9 to 20 get their own line after a "Long" opener, and larger gains
''' go to Comm_LongGain.LongGainV4 after that opener. A rushing touchdown ends with Comm_Touchdown
''' and a "TDRun" line unless the play-by-play entry marks a fumble touchdown. CommKickerRun also
''' checks a pending flag before and after the run, and the NewFlagThrown mark keeps it to one call.
''' </summary>
Module Comm_Kick_Fake

    ''' <summary>
    ''' The bands are: below -3 big loss, -3 to -1 loss, 0, 1 to 3, 4 to 8, then long. For example,
    ''' ReturnYds -2 with PlayOB set plays "Loss-OB". sFumb only reaches LongGainV4.
    ''' </summary>
    Public Sub CommFakeFG(Optional ByVal sFumb As Boolean = False)
        'Print the Fake Ball Comm

        Dim iSpeedMeasure As Integer
        Dim bRunDef As Boolean
        Dim bCold As Boolean

        With glGame(glGlobal.RTSGame)

            iSpeedMeasure = .ToGo


            'Include the Return Yards Amount for clarification
            If .Play.ReturnYds < -3 Then
                ' A safety replaces both loss lines whatever the boundary.
                If .Play.SAF Then
                    ShowComm("Kick\FakeKick", "Safety", "", False, False)
                Else
                    If .Play.PlayOB Then
                        ShowComm("Kick\FakeKick", "BigLoss-OB", "", False, False)
                    Else
                        ShowComm("Kick\FakeKick", "BigLoss-IB", "", False, False)
                    End If
                End If
            ElseIf .Play.ReturnYds < 0 Then
                If .Play.SAF Then
                    ShowComm("Kick\FakeKick", "Safety", "", False, False)
                Else
                    If .Play.PlayOB Then
                        ShowComm("Kick\FakeKick", "Loss-OB", "", False, False)
                    Else
                        ShowComm("Kick\FakeKick", "Loss-IB", "", False, False)
                    End If
                End If
            ElseIf .Play.ReturnYds = 0 Then
                ' Stuff replaces both boundary variants of no gain.
                If .Play.Stuff Then
                    ShowComm("Kick\FakeKick", "Stuff", "", False, False)
                Else
                    If .Play.PlayOB Then
                        ShowComm("Kick\FakeKick", "NoGain-OB", "", False, False)
                    Else
                        ShowComm("Kick\FakeKick", "NoGain-IB", "", False, False)
                    End If
                End If
            ElseIf .Play.ReturnYds >= 1 And .Play.ReturnYds <= 3 Then
                ' Within a band, a touchdown line takes precedence over the boundary variant.
                If .Play.RushTD Then
                    ShowComm("Kick\FakeKick", "Small-TD", "", False, False)
                Else
                    If .Play.PlayOB Then
                        ShowComm("Kick\FakeKick", "Small-OB", "", False, False)
                    Else
                        ShowComm("Kick\FakeKick", "Small-IB", "", False, False)
                    End If
                End If
            ElseIf .Play.ReturnYds >= 4 And .Play.ReturnYds <= 8 Then
                If .Play.RushTD Then
                    ShowComm("Kick\FakeKick", "Medium-TD", "", False, False)
                Else
                    If .Play.PlayOB Then
                        ShowComm("Kick\FakeKick", "Medium-OB", "", False, False)
                    Else
                        ShowComm("Kick\FakeKick", "Medium-IB", "", False, False)
                    End If
                End If
            Else
                ' "Long" opens every gain above 8. A gain of 9 to 20 adds a closing line, and a
                ' larger one, such as 35, goes to LongGainV4 with sFumb.
                ShowComm("Kick\FakeKick", "Long", "", False, False)
                Select Case .Play.ReturnYds
                    Case 9 To 20
                        If .Play.RushTD Then
                            ShowComm("Kick\FakeKick", "Long920-TD", "", False, False)
                        ElseIf .Play.PlayOB Then
                            If bRunDef Then
                                ShowComm("Kick\FakeKick", "LongRunDef2-OB", "", False, False)
                            Else
                                ShowComm("Kick\FakeKick", "Long920-OB", "", False, False)
                            End If
                        Else
                            ShowComm("Kick\FakeKick", "Long920-IB", "", False, False)
                        End If
                    Case Else
                        Comm_LongGain.LongGainV4("Kick\FakeKick", bRunDef, sFumb)
                End Select
            End If

            If bCold Then ShowComm("Analyst\Cold", "Cold", "", False, False)

            ' The touchdown call follows any long-gain lines and is skipped when the play-by-play
            ' entry records a fumble touchdown.
            If .Play.RushTD And Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD Then
                Comm_Touchdown(-1, False) : ShowComm("Kick\FakeKick", "TDRun", "", False, False)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Unlike the fake kick, every gain of zero or less shares the NoGain lines, with no loss,
    ''' safety or stuff variants. Gains over 20 always pass True and False to LongGainV4.
    ''' </summary>
    Public Sub CommKickerRun()
        'Run School

        'Print the Fake Ball Comm

        With glGame(glGlobal.RTSGame)
            ' A holding flag due at point 2 is called before the run is described, but only when
            ' the game is watched: not autoplay, viewing, or game film. Setting NewFlagThrown to
            ' -1 stops the closing check from repeating it; under unwatched autoplay it stays 0.
            If (.Play.HoldingPen = True) And (.Play.NewFlagWhen = 2) And (.Play.NewFlagThrown = 0) Then
                'fire the flag if appropriate
                If (.AutoPlay = False) Or (.Viewing = True) Or (glSeasonOpt.GameFilm = True) Then
                    ShowComm("penalty\Flag", "Flag", "", False, False)
                    .Play.NewFlagThrown = -1
                End If
            End If
            ' Gains of 0 or less, 1-3, 4-8 and 9-20 have their own lines; everything else goes to the
            ' long-gain routine after "Long".
            Select Case .Play.ReturnYds
                Case Is <= 0
                    If .Play.PlayOB Then
                        ShowComm("Kick\KickerRun", "NoGain-OB", "", False, False)
                    Else
                        ShowComm("Kick\KickerRun", "NoGain-IB", "", False, False)
                    End If
                Case 1 To 3
                    If .Play.RushTD Then
                        ShowComm("Kick\KickerRun", "Small-TD", "", False, False)
                    Else
                        If .Play.PlayOB Then
                            ShowComm("Kick\KickerRun", "Small-OB", "", False, False)
                        Else
                            ShowComm("Kick\KickerRun", "Small-IB", "", False, False)
                        End If
                    End If
                Case 4 To 8
                    If .Play.RushTD Then
                        ShowComm("Kick\KickerRun", "Medium-TD", "", False, False)
                    Else
                        If .Play.PlayOB Then
                            ShowComm("Kick\KickerRun", "Medium-OB", "", False, False)
                        Else
                            ShowComm("Kick\KickerRun", "Medium-IB", "", False, False)
                        End If
                    End If
                Case Else
                    ShowComm("Kick\KickerRun", "Long", "", False, False)
                    Select Case .Play.ReturnYds
                        Case 9 To 20
                            If .Play.RushTD Then
                                ShowComm("Kick\KickerRun", "Long920-TD", "", False, False)
                            ElseIf .Play.PlayOB Then
                                ShowComm("Kick\KickerRun", "Long920-OB", "", False, False)
                            Else
                                ShowComm("Kick\KickerRun", "Long920-IB", "", False, False)
                            End If
                        Case Else
                            Comm_LongGain.LongGainV4("Kick\KickerRun", True, False)
                    End Select
            End Select

            'end with a potential Flag
            'optional flag
            If (.Play.NewFlagWhen = 2) And (.Play.NewFlagThrown = 0) Then
                'fire the flag if appropriate
                If (.AutoPlay = False) Or (.Viewing = True) Or (glSeasonOpt.GameFilm = True) Then
                    ' Any other flag due at point 2 that has not been called is called here, under
                    ' the same watched-game test.
                    ShowComm("penalty\Flag", "Flag", "", False, False)
                    .Play.NewFlagThrown = -1
                End If
            End If

            If .Play.RushTD And Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD Then
                Comm_Touchdown(-1, False) : ShowComm("Kick\KickerRun", "TDRun", "", False, False)
            End If

        End With
    End Sub

End Module
