' Plays referee audio clips for the current game. Each routine maps a numeric code from the game
' state to a clip name, builds a path under the program's sounds\referee folder and plays the clip
' only if the file exists. Every routine returns at once unless referee sound, sound in general
' and the global sound-ready flag are all on. PlaySoundPen also rewrites its code after use, so
' callers see SpeechNo changed. All lookups use the game slot indexed by glGlobal.RTSGame.
Imports System.IO

Module Engine_Speech
    Public Sub PlaySoundTO()
        Dim soundFile As String
        Dim OldTc As Integer
        ' Any one of the three switches being off silences the timeout call entirely.
        If (glUserOpt.SoundRef = False) Or (glUserOpt.Sound = False) Or (glSoundOK = False) Then Return
        ' Reads the Timeout of the last GAPBP entry, so that list must hold at least one entry.
        ' The absolute value minus one is compared with OldPoss: a Timeout of -2 or 2 gives 1, and
        ' if OldPoss is 1 the offense clip plays.
        OldTc = Math.Abs(glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Timeout) - 1
        If OldTc = glGame(glGlobal.RTSGame).OldPoss Then
            soundFile = "Timeout Offense"
        Else
            soundFile = "Timeout Defense"
        End If
        soundFile = glPath & "sounds\referee\" & soundFile & ".mp3"
        If System.IO.File.Exists(soundFile) Then PlayStream(soundFile)
    End Sub

    Public Sub PlaySoundPen()
        Dim soundFile As String = ""
        If (glUserOpt.SoundRef = False) Or (glUserOpt.Sound = False) Or (glSoundOK = False) Then Return

        ' Several codes share one clip, for example 3 and 4 both give Holding, as do 35, 36 and 38
        ' to 42.
        Select Case glGame(glGlobal.RTSGame).Play.SpeechNo
            Case 1
                soundFile = "Encroachment"
            Case 2
                soundFile = "Offsides"
            Case 3, 4
                soundFile = "Holding"
            Case 5, 6
                soundFile = "Pass Interference"
            Case 7
                soundFile = "12 Men on the field"
            Case 8
                soundFile = "Illegal Receiver Downfield"
            Case 9, 24
                soundFile = "Roughing The Passer"
            Case 10
                soundFile = "Intentional Grounding"
            Case 11
                soundFile = "Face Mask"
            Case 12
                soundFile = "Flagrant Face Mask"
            Case 13
                soundFile = "Running into the kicker"
            Case 14
                soundFile = "Roughing the kicker"
            Case 15, 23
                soundFile = "Personal Foul"
            Case 16
                soundFile = "Running into the kicker"
            Case 17
                soundFile = "Clipping"
            Case 18
                soundFile = "illegal man downfield"
            Case 19
                soundFile = "We have offsetting penalties"
            Case 20
                soundFile = "illegal forward pass"
            Case 21
                soundFile = "delay of game"
            Case 22
                soundFile = "The Onside Kick Did Not Travel 10 Yards"
            Case 25
                soundFile = "The Kickoff Went Out of Bounds"
            Case 26
                soundFile = "Unsportsmanlike Conduct"
            Case 27
                soundFile = "Excessive Celebration"
            Case 28
                soundFile = "Neutral Zone Infraction"
            Case 29
                soundFile = "False Start"
            Case 30
                soundFile = "Illegal Motion"
            Case 31
                soundFile = "Illegal Formation"
            Case 32
                soundFile = "Illegal Shift"
            Case 33
                soundFile = "Illegal use of hands"
            Case 34
                soundFile = "Loss of Down"
            Case 35
                soundFile = "Holding"
            Case 36
                soundFile = "Holding"
            Case 37
                soundFile = "Illegal use of hands"
            Case 38
                soundFile = "Holding"
            Case 39
                soundFile = "Holding"
            Case 40
                soundFile = "Holding"
            Case 41
                soundFile = "Holding"
            Case 42
                soundFile = "Holding"
            Case 43
                soundFile = "Illegal Contact"
        End Select
        ' After the lookup, codes 35 through 42 advance by one, so 35 becomes 36 and 42 becomes
        ' 43. Any other code resets to 34, including 43 and everything below 35, and 34 maps to
        ' Loss of Down on the next call.
        If (glGame(glGlobal.RTSGame).Play.SpeechNo > 34) And (glGame(glGlobal.RTSGame).Play.SpeechNo < 43) Then
            glGame(glGlobal.RTSGame).Play.SpeechNo += 1
        Else
            glGame(glGlobal.RTSGame).Play.SpeechNo = 34
        End If
        ' The chosen name is used directly as the file name, so clip names must match the files on
        ' disk, including their letter case where the file system cares.
        soundFile = glPath & "sounds\referee\" & soundFile & ".mp3"
        If System.IO.File.Exists(soundFile) Then PlayStream(soundFile)
        Return
    End Sub

    Public Sub PlaySoundPenT()
        Dim soundFile As String = ""
        If (glUserOpt.SoundRef = False) Or (glUserOpt.Sound = False) Or (glSoundOK = False) Then Return
        ' SpeechPen codes 1 to 6 name the team a call applies to, or say OK or offsetting
        ' penalties.
        Select Case glGame(glGlobal.RTSGame).Play.SpeechPen
            Case 1
                soundFile = "Offense"
            Case 2
                soundFile = "Defense"
            Case 3
                soundFile = "Kicking Team"
            Case 4
                soundFile = "Receiving team"
            Case 5
                soundFile = "OK"
            Case 6
                soundFile = "Offsetting Penalties"
        End Select
        soundFile = glPath & "sounds\referee\" & soundFile & ".mp3"
        ' Dir serves here as the existence test that the other routines make with File.Exists.
        If Dir(soundFile) <> "" Then PlayStream(soundFile)
    End Sub

    Public Sub PlaySpeech()
        Dim SpeechText As String = ""
        If (glUserOpt.SoundRef = False) Or (glUserOpt.Sound = False) Or (glSoundOK = False) Then Return
        ' NewSpeech selects the scoring call: 1 and 3 are made kicks, 2 and 4 missed kicks, 5 a
        ' safety, and 6 and 7 two-point results.
        Select Case glGame(glGlobal.RTSGame).NewSpeech
            Case 1
                ' The rounded fRand result picks one of three phrasings, so the same event can
                ' sound different each time.
                Select Case CInt(fRand(3, 0))
                    Case 1
                        SpeechText = "The Kick is Good"
                    Case 2
                        SpeechText = "It's Good"
                    Case 3
                        SpeechText = "Good"
                End Select
            Case 2
                Select Case CInt(fRand(3, 0))
                    Case 1
                        SpeechText = "The Kick is No Good"
                    Case 2
                        SpeechText = "It's No Good"
                    Case 3
                        SpeechText = "No Good"
                End Select
            Case 4
                ' Code 4 adds a fourth, extra-point phrasing to the missed-kick choices. Code 3
                ' does the same for made kicks.
                Select Case CInt(fRand(4, 0))
                    Case 1
                        SpeechText = "The Kick is No Good"
                    Case 2
                        SpeechText = "It's No Good"
                    Case 3
                        SpeechText = "No Good"
                    Case 4
                        SpeechText = "The Extra Point is No Good"
                End Select
            Case 3
                Select Case CInt(fRand(4, 0))
                    Case 1
                        SpeechText = "The Kick is Good"
                    Case 2
                        SpeechText = "It's Good"
                    Case 3
                        SpeechText = "Good"
                    Case 4
                        SpeechText = "The Extra Point is Good"
                End Select
            Case 5
                SpeechText = "Safety"
            Case 6
                SpeechText = "The Two Point Conversion Is Good"
            Case 7
                SpeechText = "The Two Point Conversion Is No Good"
        End Select
        ' Returns when no phrase was chosen, either because NewSpeech matched no case or the
        ' random pick fell outside the listed cases.
        If SpeechText = "" Then Return
        ' The phrase text itself is the clip's file name.
        SpeechText = glPath & "sounds\referee\" & SpeechText & ".mp3"
        If System.IO.File.Exists(SpeechText) Then PlayStream(SpeechText)
    End Sub
End Module
