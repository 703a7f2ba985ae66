Module Comm_Fire

    'the SAPI voice that reads the commentary aloud, made on first use
    Private mVoice As Object = Nothing

    ''' <summary>
    ''' Puts on screen the lines that ShowComm, ShowComm1 and StraightComm queued in the game's Comm
    ''' list. Every line not yet Shown goes into stk_comm in its colour code, plays its sound, is
    ''' read aloud when the speech option is on, and the next line waits for its Delay (tenths
    ''' already turned to seconds) scaled by the PBP speed option: 4 keeps it, 0 doubles it and 7
    ''' cuts it to a quarter. Only a game on screen (ShowComm) shows anything, but the lines are
    ''' marked Shown either way, so a second call in the same play adds only what came since.
    ''' bCLS empties the panel first. bEndPlay marks the call that closes a play: its dice and notes
    ''' are stored in the film header and, with the dice panels on, shown beside the commentary. A
    ''' flagged play leaves that display to PenaltyDecision.
    ''' </summary>
    Public Sub FireComm(Optional ByVal bCLS As Boolean = False, Optional ByVal bEndPlay As Boolean = False)
        Dim i As Integer = 0
        Dim sDelay As Single
        With glGame(glGlobal.RTSGame)
            ' The cheerleader picture (ShowCheer) holds the commentary until Signal_Tick clears
            ' PauseCommentary and stops gltmr_Signal.
            Do While glGlobal.PauseCommentary And gltmr_Signal.IsEnabled
                DoEvents()
            Loop
            If bCLS And .ShowComm Then Comm_Game.CommCLS()

            ' The list is read by index and its count checked on every pass, because the DoEvents
            ' inside the delay can let a click clear it.
            Do While i < .Comm.Count
                With .Comm(i)
                    If Not .Shown Then
                        .Shown = True
                        If glGame(glGlobal.RTSGame).ShowComm Then
                            If Trim(.Store) <> "" Then
                                glSeasonW.stk_comm.Children.Add(CommLine(.Store, .Colour))
                                glSeasonW.sv_comm.ScrollToBottom()
                                If .Sound > 0 Then PlaySound(.Sound)
                                If glUserOpt.Speech And glUserOpt.Sound Then SpeakComm(.Store)
                            End If
                            sDelay = .Delay * (8 - glUserOpt.PBPSpeed) / 4
                            If sDelay > 0 Then DelayNoGame(sDelay) Else DoEvents()
                        End If
                    End If
                End With
                i += 1
            Loop

            If bEndPlay Then
                If glSeasonOpt.GameFilm And Not glGlobal.Preview And glGA(glGlobal.RTSGame).FilmHeader.Count > 0 Then Stadium_OpenEngine.StorePlayTestDice()
                If .ShowComm And glGlobal.ShowDice And Not .Play.FlagDown Then
                    Stadium_OpenEngine.ShowPlayTest()
                    Stadium_OpenEngine.ShowPlayDice()
                End If
            End If

            ' The referee's call for a kick, safety or try result is made once, after its lines.
            If .NewSpeech > 0 And .ShowComm Then
                Engine_Speech.PlaySpeech()
                .NewSpeech = 0
            End If
        End With
    End Sub

    ''' <summary>
    ''' One commentary line. Colour codes as set by ActuallyShowComm: -1 highlight, 2 a black band,
    ''' 3 a dark teal band and 4 a dark pink band, the last two fading to grey, and -2 white text
    ''' fading to grey. Any other code, the film-only ones included, is plain text.
    ''' </summary>
    Private Function CommLine(ByVal sText As String, ByVal lColour As Long) As TextBlock
        Dim tb As New TextBlock
        tb.Text = sText
        tb.TextWrapping = TextWrapping.Wrap
        tb.FontSize = GetFontSize(16, True)
        tb.Padding = New Thickness(4, 1, 4, 1)
        tb.Foreground = New SolidColorBrush(glSkin.Fore)
        Select Case lColour
            Case -1
                tb.Foreground = New SolidColorBrush(glSkin.High)
                tb.FontWeight = FontWeights.Bold
            Case -2
                tb.Foreground = New SolidColorBrush(Colors.White)
                tb.Foreground.BeginAnimation(SolidColorBrush.ColorProperty, New Animation.ColorAnimation(Colors.Gray, New Duration(TimeSpan.FromSeconds(3))))
            Case 2
                tb.Background = New SolidColorBrush(Colors.Black)
            Case 3, 4
                If lColour = 3 Then tb.Background = New SolidColorBrush(Color.FromRgb(0, 96, 96)) Else tb.Background = New SolidColorBrush(Color.FromRgb(128, 0, 80))
                tb.Background.BeginAnimation(SolidColorBrush.ColorProperty, New Animation.ColorAnimation(Colors.DimGray, New Duration(TimeSpan.FromSeconds(3))))
        End Select
        Return tb
    End Function

    ''' <summary>
    ''' Reads a line with the voice, rate and volume chosen in the options, without waiting for it
    ''' to finish (flag 1), so lines queue behind each other. A missing speech engine stays silent.
    ''' </summary>
    Private Sub SpeakComm(ByVal sText As String)
        Try
            If mVoice Is Nothing Then mVoice = CreateObject("SAPI.spvoice")
            mVoice.Voice = mVoice.GetVoices().Item(glUserOpt.Voice)
            mVoice.rate = glUserOpt.SpeechRate : mVoice.volume = glUserOpt.SpeechVolume
            mVoice.speak(sText, 1)
        Catch
            mVoice = Nothing
        End Try
    End Sub

End Module
