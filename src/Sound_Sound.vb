Option Strict Off
Option Explicit On

Imports Un4seen.Bass


''' <summary>
''' Every BASS channel here is an integer handle kept in glGlobal, where 0 means none.
''' </summary>
Module Sound_Sound

    ''' <summary>
    ''' glGame.Instance(i) and the like reach item i, as glGame(i) does everywhere else.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function Instance(Of T)(ByVal col As System.Collections.ObjectModel.Collection(Of T), ByVal i As Integer) As T
        Return col(i)
    End Function

    ''' <summary>
    ''' Plays one effect chosen by code. Nothing plays unless sound is initialized and both the
    ''' general and scrimmage options are on. For crowd codes, team 0/1 possession and the
    ''' neutral-site flag decide between cheer and boo.
    ''' </summary>
    Public Sub PlaySound(ByVal sSound As Integer)

        Dim SatFilename As String = ""
        Dim loops As Integer = 2
        Dim MaxTimes As Integer = 1

        ' exit if the game sound isn't initialized since it's always used either for game or kspot
        If (glSoundOK = False) Then Exit Sub
        If (glUserOpt.Sound = False) Then Exit Sub
        If (glUserOpt.SoundScrimmage = False) Then Exit Sub
        ' Codes 1, 7 and 8 also need the QB sound option on top of the general checks.
        If ((sSound = 1 Or sSound = 8 Or sSound = 7) And glUserOpt.SoundQB = False) Then Exit Sub

        Select Case sSound

            Case 888            ' Small cheer
                SatFilename = "SATSmallCheer1"

            Case 889            ' Crowd Mumbles
                SatFilename = "SATCrowdPoor1"

            Case 890            'Crowd Cheers / Boos
                SatFilename = "SATCrowdGood1"

            Case 891            ' Small Boo
                SatFilename = "SATSmallBoo1"

            Case 892            ' TD
                SatFilename = "SATTDNew"

                ' Chat
            Case 800
                SatFilename = "SATChat"

                ' Play
            Case 801
                SatFilename = "SATPlay"

                ' Bgd Crowd Cheers Group
            Case 81, 82, 83
                ' Good crowd at a neutral site or when team 1 has the ball; every other case gets
                ' the poor crowd file.
                If glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral = True Or glGame.Instance(glGlobal.RTSGame).Poss = 1 Then
                    SatFilename = "SATCrowdGood1"
                Else
                    SatFilename = "SATCrowdPoor1"
                End If
                loops = 4

                ' Bgd Crowd Cheers + Boo
            Case 91
                If glGame.Instance(glGlobal.RTSGame).Poss = 0 And Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then
                    SatFilename = "SATCrowdGood1"
                Else
                    SatFilename = "SATCrowdPoor1"
                End If

                ' Bgd Crowd - Boo
            Case 92
                If glGame.Instance(glGlobal.RTSGame).OldPoss = 0 And Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then
                    SatFilename = "SATCrowdGood1"
                Else
                    SatFilename = "SATCrowdPoor1"
                End If

            Case 93
                ' Bgd Cheer
                If glGame.Instance(glGlobal.RTSGame).Poss = 1 And Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then
                    SatFilename = "SATCrowdGood1"
                Else
                    SatFilename = "SATCrowdPoor1"
                End If

            Case 94
                ' Bgd Cheer
                If glGame.Instance(glGlobal.RTSGame).OldPoss = 1 And Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then
                    SatFilename = "SATCrowdGood1"
                Else
                    SatFilename = "SATCrowdPoor1"
                End If

                ' Old Driver
            Case 78                            ' signals if the crowd should cheer or boo /DRIVE TO
                ' Reverse of case 79: team 0 having had the ball at a non-neutral site gives the
                ' poor crowd file here.
                If glGame.Instance(glGlobal.RTSGame).OldPoss = 0 And Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then
                    SatFilename = "SATCrowdPoor1"
                Else
                    SatFilename = "SATCrowdGood1"
                End If


            Case 79
                If glGame.Instance(glGlobal.RTSGame).OldPoss = 0 And Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then
                    SatFilename = "SATCrowdGood1"
                Else
                    SatFilename = "SATCrowdPoor1"
                End If

            Case 42                             ' incomplete
                If Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral And glGame.Instance(glGlobal.RTSGame).Poss = 0 Then
                    ' crowd boo for a home team inc. pass unless its a neutral site
                    SatFilename = "SATCrowdPoor1"
                Else
                    SatFilename = "SATCrowdGood1"
                End If
                loops = 4

            Case 51
                ' Mirror of case 42: the same test gives the good crowd file instead of the poor
                ' one.
                If Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral And glGame.Instance(glGlobal.RTSGame).Poss = 0 Then
                    SatFilename = "SATCrowdGood1"
                Else
                    SatFilename = "SATCrowdPoor1"
                End If
                loops = 4

            Case 52
                SatFilename = "SATCrowdGood1"
                ' fVIS swaps the reaction when possession went from team 1 to team 0 on a lost
                ' fumble.
                If fVIS() = True Then
                    SatFilename = "SATCrowdPoor1"
                End If
                loops = 4

            Case 61
                SatFilename = "SATSmallBoo1" 'standard crowd boo

                If fVIS() = True Then
                    SatFilename = "SATSmallCheer1"
                End If
                loops = 4

            Case 62
                SatFilename = "SATSmallCheer1" 'standard crowd cheer
                If fVIS() = True Then
                    SatFilename = "SATSmallBoo1"
                End If
                loops = 4

                ' Stat Applause sounds
            Case 13
                SatFilename = "SATStatApplause"
                loops = 4

            Case 14
                SatFilename = "SATFumble"
                loops = 4

            Case 11
                SatFilename = "SATRunUrge"
                loops = 4

            Case 20
                SatFilename = "SATRunUrge"
                loops = 4

            Case 22
                SatFilename = "SATVGRunUrge"
                loops = 4

            Case 21
                SatFilename = "SATRunapplause"
                loops = 4

            Case 16
                SatFilename = "SATHomeWin"
                loops = 4

            Case 17
                SatFilename = "SATCrowdPoor1"
                loops = 4

            Case 18
                SatFilename = "SATApplause"
                loops = 4

            Case 12
                ' At a neutral site the TD file replaces the crowd cheer.
                If Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then
                    SatFilename = "SATCrowdGood1"
                Else
                    SatFilename = "SATTDNew"
                End If
                loops = 4

            Case 19
                SatFilename = "SATCrowdIntoItGood"
                loops = 4

            Case 50
                ' Defensive crowd sound on fourth down when team 0 held the ball before the play,
                ' unless ThisPlay is 5, 7, 13, 15, 17 or 18.
                If glGame.Instance(glGlobal.RTSGame).Down = 4 And glGame.Instance(glGlobal.RTSGame).OldPoss = 0 Then
                    If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 5 Then
                        If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 7 Then
                            If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 13 Then
                                If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 15 Then
                                    If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 17 Then
                                        If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 18 Then
                                            SatFilename = "SATDefense"
                                            loops = 4
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                If glGame.Instance(glGlobal.RTSGame).OldPoss = 0 Then
                    ' Second trigger, when ToGo + YardLine is at least 100 and YardLine is above
                    ' 89. Example: YardLine 95 with ToGo 5 gives 100 and qualifies, while YardLine
                    ' 85 with ToGo 20 fails the second test. Either trigger sets the same file,
                    ' and if neither fires, no sound plays.
                    If glGame.Instance(glGlobal.RTSGame).ToGo + glGame.Instance(glGlobal.RTSGame).YardLine >= 100 And glGame.Instance(glGlobal.RTSGame).YardLine > 89 Then
                        If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 5 Then    'Not a punt or FG
                            If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 7 Then
                                If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 13 Then
                                    If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 15 Then
                                        If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 17 Then
                                            If glGame.Instance(glGlobal.RTSGame).Play.ThisPlay <> 18 Then
                                                SatFilename = "SATDefense"
                                                loops = 4
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Play Sounds
            Case 1
                SatFilename = "SATHut"
                MaxTimes = CInt(fRand(3, 0))

            Case 5
                SatFilename = "SATBlock"

            Case 4
                SatFilename = "SATCatch"

            Case 44
                SatFilename = "SATCatch"

            Case 2
                SatFilename = "SATKick"

            Case 3
                SatFilename = "SATTackle"

            Case 6
                SatFilename = "SATWhistle"
                loops = 3


            Case 8
                SatFilename = "SATCall1"
                MaxTimes = 2                   ' sound made twice

            Case 7
                SatFilename = "SATSet"
                loops = 2

            Case 9
                SatFilename = "SATD1"
                loops = 2

            Case 24
                SatFilename = "SATFlag"
                loops = 2

            Case 23
                loops = 2

            Case 25
                SatFilename = "SATSwoosh"
                loops = 2

            Case 26
                SatFilename = "SATPageTurn"
                loops = 2

            Case 27
                SatFilename = "SATClick"
                loops = 2

            Case 10
                SatFilename = "SATEOQ"
                loops = 2

                ' Default game starting sound
            Case 555
                SatFilename = "SATGS"
                loops = 2

        End Select

        ' Codes with no case here, as well as 23, leave the name empty and stop at this point.
        If SatFilename = "" Then Exit Sub                    'no sound

        ' Check if this is a sound with a variable number and if so, then find a random number
        Dim iMax As Integer = 1
        ' A name ending in "1" marks a numbered family (Name1, Name2, ...). iMax = 2 tells the
        ' search below to drop that trailing "1" and count from 2. Any other name is searched as
        ' Name1, Name2, ..., with the bare name kept as an extra choice.
        If Right(SatFilename, 1) = "1" Then iMax = 2

        Dim iLast As Integer = iMax
        Dim strFile As String
        ' Probes numbered files until the first missing one, so iLast ends one past the last
        ' consecutive number. Example: SATCrowdGood1..3 on disk gives iLast = 4, and SATHut1 plus
        ' SATHut2 give iLast = 3. A gap in the numbering hides every file after it.
        Do
            If iMax = 2 Then
                strFile = Left(SatFilename, Len(SatFilename) - 1) & Format(iLast)
            Else
                strFile = SatFilename & Format(iLast)
            End If
            If Dir(glPath & "Sounds\" & strFile & ".wav", FileAttribute.Normal) <> vbNullString Then iLast = iLast + 1
        Loop While Dir(glPath & "Sounds\" & strFile & ".wav", FileAttribute.Normal) <> vbNullString

        If iLast > 0 Then           ' there are SATFile1.wav, SATFile2.wav ..... etc.
            Dim iRand As Integer
            If iMax = 2 Then
                ' Picks within the numbered family. With files 1..3 present, the bound passed is
                ' 3.
                iRand = CInt(fRand(iLast - 1, 0))
                SatFilename = Left(SatFilename, Len(SatFilename) - 1) & Format(iRand)
            Else
                iRand = CInt(fRand(iLast, 0))
                ' For an unnumbered family, the value iLast stands for the bare file name, so that
                ' file plays only when the draw lands on iLast.
                If iRand <> iLast Then SatFilename = SatFilename & Format(iRand)
            End If
        End If

        ' This replaces the old while..end loop
        Dim j As Integer = MaxTimes        ' start the number of loops

        If glUserOpt.SoundRTS = False And sSound = 555 Then Exit Sub        ' SATGS sound is only needed if user wants RTS sounds

        ' Each pass plays once and counts MaxTimes down. The loop ends only when MaxTimes reaches
        ' exactly zero, so it must enter at 1 or more.
        Do

            ' If user wants sound then play file name
            If glUserOpt.Sound = True Or (glUserOpt.SoundRef = True And (sSound = 9 Or sSound = 24)) Then
                PlayStream(glPath & "sounds\" & SatFilename & ".wav")

                ' The crowd reaction after a catch plays by its literal name, without the variant
                ' search above. Replacing SatFilename here means a later pass would replay the
                ' crowd file, which does not happen for code 44 because it keeps MaxTimes at 1.
                If sSound = 44 Then           ' incomplete catch
                    If glGame.Instance(glGlobal.RTSGame).OldPoss = 1 Then
                        SatFilename = "SATSmallCheer1"
                    Else
                        SatFilename = "SATSmallBoo1"
                    End If
                    PlayStream(glPath & "sounds\" & SatFilename & ".wav")
                End If

                If sSound = 45 Then           ' Bad Pass
                    If glGame.Instance(glGlobal.RTSGame).OldPoss = 1 Or glSeasonOpt.Playoff And glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Week Then
                        SatFilename = "SATVGRunUrge"
                    Else
                        SatFilename = "SATRunUrge"
                    End If
                    PlayStream(glPath & "sounds\" & SatFilename & ".wav")
                End If

            End If

            If j <> 1 Or SatFilename = "SATSet" Then
                Select Case sSound
                    Case 1

                    Case Else


                End Select

            End If

            MaxTimes -= 1

        Loop Until MaxTimes = 0

    End Sub

    ''' <summary>
    ''' True only at a non-neutral site when OldPoss was 1, the current play-by-play entry records a
    ''' lost fumble and Poss is now 0. A neutral site always gives False.
    ''' </summary>
    Public Function fVIS() As Boolean
        ' Not a visitor one if Neutral
        ' if poss = then its a turnover incidental - but not a visitor one

        ' Home team fumbling into the end zone is a visitor incidental, but a visitor scoring a safety due to an incidental foul is a visitor one
        ' Visitor scoring an FGA int due to a home fumble is not a visitor incidental since the visitor maynot have to possess the ball
        '   must mean the home teams the went backwards

        ' either poss - can get cheers
        fVIS = False
        If glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral = True Then Exit Function

        'home team fumbling - set sitution cheer but no crowd sound reversed
        If glGame.Instance(glGlobal.RTSGame).OldPoss = 1 Then
            If glGA.Instance(glGlobal.RTSGame).GAPBP(glGame.Instance(glGlobal.RTSGame).PBPNo).FumbleLost = True And glGame.Instance(glGlobal.RTSGame).Poss = 0 Then fVIS = True
        End If

    End Function

    Function fHOME() As Boolean
        ' Not a visitor one if Neutral
        ' if poss = then its a turnover incidental - but not a visitor one

        ' Home team fumbling into the end zone is a visitor incidental, but a visitor scoring a safety due to an incidental foul is a visitor one
        ' Visitor scoring an FGA int due to a home fumble is not a visitor incidental since the visitor maynot have to possess the ball
        '   must mean the home teams the went backwards

        ' either poss - can get cheers
        fHOME = False
        ' Unlike fVIS, a neutral site returns True here.
        If glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral = True Then fHOME = True : Exit Function

        ' Otherwise True only when possession went from team 0 to team 1 on a lost fumble in the
        ' current play-by-play entry.
        If glGame.Instance(glGlobal.RTSGame).OldPoss = 0 Then
            'home team fumbles defense bad
            If glGA.Instance(glGlobal.RTSGame).GAPBP(glGame.Instance(glGlobal.RTSGame).PBPNo).FumbleLost = True And glGame.Instance(glGlobal.RTSGame).Poss = 1 Then fHOME = True
        End If

    End Function

    ''' <summary>
    ''' Stops any current intro, then plays one random .mp3 or .wav from the user's Program_Intros
    ''' folder. With the loop option on, a one-second timer starts a new one when it ends.
    ''' </summary>
    Public Sub SATIntroSound()
        'changed to add in mp3s as well
        Dim cnt(2) As Integer
        Dim seldir As String = "Program_Intros"
        Dim file As String
        Dim rand As Integer
        Dim fileType, selcnt As Integer

        ' Runs first so the old channel is stopped and the poll timer halted before a new handle
        ' overwrites glGlobal.SATIntroChannel.
        StopSATIntroSound()

        ' exit if the game sound isn't initialized since it's always used either for game or kspot
        If (glSoundOK = False) Then Exit Sub

        ' Find the possible files
        ' Find all of the files in this directory
        file = Dir(glUserPath & "sounds\" & seldir & "\*.mp3", FileAttribute.Normal)

        Do While file <> vbNullString
            cnt(1) += 1
            cnt(0) += 1
            file = Dir()
        Loop

        file = Dir(glUserPath & "sounds\" & seldir & "\*.wav", FileAttribute.Normal)

        Do While file <> vbNullString
            cnt(2) += 1
            cnt(0) += 1
            file = Dir()
        Loop

        If cnt(0) = 0 Then Exit Sub

        ' Find the number of the file to be found
        selcnt = CInt(fRand(cnt(0), 0))
        ' One draw covers both file types: mp3 files take the first cnt(1) numbers and wav files
        ' the rest. Example: with 3 mp3 and 2 wav files, selcnt 4 picks the first wav.
        If selcnt <= cnt(1) Then
            fileType = 1 : rand = selcnt
        Else
            fileType = 2 : rand = selcnt - cnt(1)
        End If


        ' Now find the randth file of this type and play it
        If fileType = 1 Then
            file = Dir(glUserPath & "sounds\" & seldir & "\*.mp3", FileAttribute.Normal)
            ' Dir already holds the first match. Each pass counts down and advances only while
            ' rand is still above zero, which leaves the rand-th match. Example: rand 2 advances
            ' once, to the second file. A rand of 0 or less keeps the first match.
            Do Until file = vbNullString Or rand <= 0
                rand -= 1
                If rand <> 0 Then file = Dir()
            Loop
        End If
        If fileType = 2 Then
            file = Dir(glUserPath & "sounds\" & seldir & "\*.wav", FileAttribute.Normal)
            Do Until file = vbNullString Or rand <= 0
                rand -= 1
                If rand <> 0 Then file = Dir()
            Loop
        End If


        ' Now play that file - have another sub for game intro sounds cause the use different flags
        PlaySATIntroSound(glUserPath & "sounds\" & seldir & "\" & file)
        If glUserOpt.SATIntroLoop Then
            ' SATIntro_Tick polls the channel once a second. StopSATIntroSound stops the timer
            ' again.
            gltmr_SATIntro.Interval = New System.TimeSpan(0, 0, 0, 1)
            gltmr_SATIntro.Start()
        End If

    End Sub

    ''' <summary>
    ''' When the intro channel has finished, this stops the poll and starts another random intro,
    ''' which restarts the timer if looping is still on. A zero handle means no intro is tracked,
    ''' and the tick does nothing.
    ''' </summary>
    Public Sub SATIntro_Tick()
        If glGlobal.SATIntroChannel Then
            Dim Chan As Integer
            Chan = glGlobal.SATIntroChannel
            Dim BASSChan As BASSActive = Bass.BASS_ChannelIsActive(Chan)

            If BASSChan = BASSActive.BASS_ACTIVE_STOPPED Then
                gltmr_SATIntro.Stop()
                SATIntroSound()
            End If
        End If

    End Sub

    Public Sub StopFightSound()

        If glGlobal.FightChannel Then
            Dim Chan As Integer
            Chan = glGlobal.FightChannel
            Dim BASSChan As BASSActive = Bass.BASS_ChannelIsActive(Chan)
            If BASSChan <> BASSActive.BASS_ACTIVE_STOPPED Then
                Bass.BASS_ChannelStop(glGlobal.FightChannel)
            End If
            ' Assigning False stores 0 in the handle, which every check in this module treats as
            ' no channel.
            glGlobal.FightChannel = False
        End If
    End Sub

    Public Sub StopCommercial()
        If glGlobal.CommercialChannel Then
            Dim Chan As Integer
            Chan = glGlobal.CommercialChannel
            Dim BASSChan As BASSActive = Bass.BASS_ChannelIsActive(Chan)
            If BASSChan <> BASSActive.BASS_ACTIVE_STOPPED Then
                Bass.BASS_ChannelStop(glGlobal.CommercialChannel)
            End If
            glGlobal.CommercialChannel = False
        End If
        glGlobal.CommercialPlaying = False

    End Sub

    ''' <summary>
    ''' At the snap after a commercial the crowd loop that it stopped starts again, if the user has
    ''' it on, and a commercial that has played to its end is over.
    ''' </summary>
    Public Sub ResumeBackGround()
        If glUserOpt.SATGame_Loop Then StartGameLoop()
        If Bass.BASS_ChannelIsActive(glGlobal.CommercialChannel) = BASSActive.BASS_ACTIVE_STOPPED Then StopCommercial()
    End Sub

    ''' <summary>
    ''' Maps situation codes to the crowd codes 888 to 892 that PlaySound handles. Codes 12, 42, 51,
    ''' 52, 61 and 62 also have their own branches in PlaySound, so converting first or not changes
    ''' which rule picks the file. Unlisted codes come back unchanged.
    ''' </summary>
    Function fConvertSound(ByVal sSound As Integer) As Integer

        ' 888 = Small cheer - used same as crowd cheers out stats, but shorter and instead of a stats as an incidental

        Dim OurGame As c_Game = glGame.Instance(glGlobal.RTSGame)

        Select Case sSound
            Case 35
                If OurGame.OldPoss = 0 And Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then sSound = 888 Else sSound = 889
            Case 36
                If OurGame.OldPoss = 1 Or glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then sSound = 888 Else sSound = 889

            Case 31, 33
                If OurGame.OldPoss = 0 And Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then sSound = 888 Else sSound = 889
            Case 32, 34
                If OurGame.OldPoss = 1 Or glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then sSound = 888 Else sSound = 891

            Case 41
                If OurGame.OldPoss = 0 And Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then sSound = 890 Else sSound = 889
            Case 42
                If OurGame.OldPoss = 1 Or glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then sSound = 890 Else sSound = 889

            Case 51
                If OurGame.Poss = 0 And Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then sSound = 890 Else sSound = 889
            Case 52
                If OurGame.Poss = 1 Or glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then sSound = 890 Else sSound = 889

            Case 61
                If OurGame.Poss = 0 And Not glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then sSound = 888 Else sSound = 891
            Case 62
                If OurGame.Poss = 1 Or glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then sSound = 888 Else sSound = 891

            Case 12
                If OurGame.Poss = 1 Or glScheduleDB.Instance(glGA.Instance(glGlobal.RTSGame).id).Neutral Then sSound = 892 Else sSound = 890

        End Select

        fConvertSound = sSound
        OurGame = Nothing

    End Function

    Public Sub TouchDownSound()              'changed to either use referee sounds for true touchdowns or the team touchdown song for touchdowns by exception
        Dim file As String
        Dim didfind As Boolean = False
        ' exit if the game sound isn't initialized since it's always used either for game or kspot
        If (glSoundOK = False) Then Exit Sub

        ' If the user selects team sounds then try to pick a team specific file
        If glUserOpt.SoundTeam Then
            ' The song is chosen for the team in possession and named "Name Nickname" from the
            ' team database. It is looked up in the user touchdown folder, first as .wav and then
            ' as .mp3.
            file = Trim(glTeamDB.Instance(glGA.Instance(glGlobal.RTSGame).TeamID(glGame.Instance(glGlobal.RTSGame).Poss)).Name) & _
            " " & Trim(glTeamDB.Instance(glGA.Instance(glGlobal.RTSGame).TeamID(glGame.Instance(glGlobal.RTSGame).Poss)).Nickname) & ".wav"

            ' Note intros doesn't appear to work with .wav file types	- so check for .wav & .mp3
            If System.IO.File.Exists(glUserPath & "sounds\touchdown\" & file) Then
                PlayTDSound(glUserPath & "sounds\touchdown\" & file)
                didfind = True
            Else

                file = Trim(glTeamDB.Instance(glGA.Instance(glGlobal.RTSGame).TeamID(glGame.Instance(glGlobal.RTSGame).Poss)).Name) & _
                            " " & Trim(glTeamDB.Instance(glGA.Instance(glGlobal.RTSGame).TeamID(glGame.Instance(glGlobal.RTSGame).Poss)).Nickname) & ".mp3"
                If System.IO.File.Exists(glUserPath & "sounds\touchdown\" & file) Then PlayTDSound(glUserPath & "sounds\touchdown\" & file) : didfind = True

            End If
        End If

        ' Revived referee touchdown sounds since some people have complained about the music sounds for touchdowns

        ' If don't have a team specific sound but the user wants referee sounds
        ' then play the referee touchdown sound
        If didfind = False And glUserOpt.SoundRef = True Then
            ' The referee file comes from the program sounds folder, not the user folder. It plays
            ' only when no team song was found.
            file = "Touchdown.mp3"
            If System.IO.File.Exists(glPath & "sounds\referee\" & file) Then PlayStream(glPath & "sounds\referee\" & file)
        End If

    End Sub

    'Play a specified Sound (a wave file). The SoundFile variable should have
    '* Full path defined
    '* File to play
    Sub PlayStream(ByVal Sound As String)



        ' exit if the game sound isn't initialized since it's always used either for game or kspot
        If (glSoundOK = False) Then Exit Sub

        Dim SoundFile As String = Sound
        Dim Vol As Single


        'Set file
        If System.IO.File.Exists(Sound) Then

            ' AUTOFREE lets BASS free the stream when playback ends. Each call overwrites
            ' glGlobal.Channel, so it tracks only the latest sound while earlier ones keep
            ' playing.
            glGlobal.Channel = Bass.BASS_StreamCreateFile(Sound, 0, 0, BASSFlag.BASS_STREAM_AUTOFREE)

            If glGlobal.Channel Then
                ' User volume is a percentage: 80 becomes 0.8 on the channel.
                Dim VolumeSetting As Double = glUserOpt.Volume / 100
                Vol = CSng(VolumeSetting)
                Bass.BASS_ChannelSetAttribute(glGlobal.Channel, BASSAttribute.BASS_ATTRIB_VOL, Vol)
                Bass.BASS_ChannelPlay(glGlobal.Channel, False)
            Else
                Debug.Print("Error = {0}", Bass.BASS_ErrorGetCode())
                Bass.BASS_StreamFree(glGlobal.Channel)

                Exit Sub
            End If

        End If
    End Sub

    Public Sub StopGameIntroSound()
        If glGlobal.GameIntroChannel Then
            Dim Chan As Integer
            Chan = glGlobal.GameIntroChannel
            Dim BASSChan As BASSActive = Bass.BASS_ChannelIsActive(Chan)
            If BASSChan <> BASSActive.BASS_ACTIVE_STOPPED Then
                Bass.BASS_ChannelStop(glGlobal.GameIntroChannel)
            End If
            glGlobal.GameIntroChannel = False
        End If

    End Sub

    Public Sub StopSATIntroSound()
        If glGlobal.SATIntroChannel Then
            Dim Chan As Integer
            Chan = glGlobal.SATIntroChannel
            Dim BASSChan As BASSActive = Bass.BASS_ChannelIsActive(Chan)
            If BASSChan <> BASSActive.BASS_ACTIVE_STOPPED Then
                Bass.BASS_ChannelStop(glGlobal.SATIntroChannel)
            End If
            glGlobal.SATIntroChannel = False
        End If
        gltmr_SATIntro.Stop()
    End Sub

    Public Sub GameIntroSound()                                      ' Revised to used .mp3 - Sound01 ... etc in intros folder -
        'has additional code just to play the defined team sound from glUserPath\sounds\songs
        ' but with same name as intro file - for backward compatibility
        ' still uses mp3s for compatiblity with other versions of the intro sounds. Don't plan to add more mews .mp3 sounds


        ' Note works a bit differently since !!!!!!
        '   check if a team one and use that if it's there
        '   otherwise pick a random one - updating randomizer to allow for this

        ' the game intro sound needs to play util the user sets otherwise  (so reset sound in stop team sound sub
        ' in this case the user team but try other one later in case there is no team sound since the set sound control
        ' resets a half sound or something else

        Dim file As String
        Dim didfind As Boolean = False
        ' exit if the game sound isn't initialized since it's always used either for game or kspot
        If (glSoundOK = False) Then Exit Sub

        ' The intro song is looked up only for TeamID(1), as "Name Nickname_Intro" in the user
        ' songs folder, with .wav tried before .mp3.
        file = Trim(glTeamDB.Instance(glGA.Instance(glGlobal.RTSGame).TeamID(1)).Name) & _
            " " & Trim(glTeamDB.Instance(glGA.Instance(glGlobal.RTSGame).TeamID(1)).Nickname) & "_Intro.wav"

        If Dir(glUserPath & "sounds\songs\" & file, FileAttribute.Normal) <> vbNullString Then
            PlayGameIntroSound(glUserPath & "sounds\songs\" & file)
            didfind = True
        Else

            file = Trim(glTeamDB.Instance(glGA.Instance(glGlobal.RTSGame).TeamID(1)).Name) & _
                        " " & Trim(glTeamDB.Instance(glGA.Instance(glGlobal.RTSGame).TeamID(1)).Nickname) & "_Intro.mp3"
            If Dir(glUserPath & "sounds\songs\" & file, FileAttribute.Normal) <> vbNullString Then
                PlayGameIntroSound(glUserPath & "sounds\songs\" & file)
                didfind = True
            End If
        End If

        ' Don't select a random intro if there is a team specific one

        If didfind = False Then

            ' A random pick from Game_Intros happens only when no team intro was found. It uses
            ' the same mp3-then-wav numbering as SATIntroSound.
            Dim cnt(2) As Integer
            Dim seldir As String = "Game_Intros"
            Dim file2 As String
            Dim rand As Integer
            Dim fileType, selcnt As Integer

            ' Find the possible files
            ' Find all of the files in this directory
            file2 = Dir(glUserPath & "sounds\" & seldir & "\*.mp3", FileAttribute.Normal)

            Do While file2 <> vbNullString
                cnt(1) += 1
                cnt(0) += 1
                file2 = Dir()
            Loop

            file2 = Dir(glUserPath & "sounds\" & seldir & "\*.wav", FileAttribute.Normal)

            Do While file2 <> vbNullString
                cnt(2) += 1
                cnt(0) += 1
                file2 = Dir()
            Loop

            If cnt(0) = 0 Then Exit Sub

            ' Find the number of the file to be found
            selcnt = CInt(fRand(cnt(0), 0))
            If selcnt <= cnt(1) Then
                fileType = 1 : rand = selcnt
            Else
                fileType = 2 : rand = selcnt - cnt(1)
            End If


            ' Now find the randth file of this type and play it
            If fileType = 1 Then
                file2 = Dir(glUserPath & "sounds\" & seldir & "\*.mp3", FileAttribute.Normal)
                Do Until file2 = vbNullString Or rand <= 0
                    rand -= 1
                    If rand <> 0 Then file2 = Dir()
                Loop
            End If
            If fileType = 2 Then
                file2 = Dir(glUserPath & "sounds\" & seldir & "\*.wav", FileAttribute.Normal)
                Do Until file2 = vbNullString Or rand <= 0
                    rand -= 1
                    If rand <> 0 Then file2 = Dir()
                Loop
            End If

            ' Now play that file - have another sub for game intro sounds cause the use different flags
            PlayGameIntroSound(glUserPath & "sounds\" & seldir & "\" & file2)

        End If

    End Sub

    Public Sub PlayGameIntroSound(ByVal Sound As String)
        ' to deal with playing stuff in user sound folder

        ' exit if the game sound isn't initialized since it's always used either for game or kspot
        If (glSoundOK = False) Then Exit Sub

        Dim SoundFile As String = Sound

        'Set file
        If System.IO.File.Exists(Sound) Then

            glGlobal.GameIntroChannel = Bass.BASS_StreamCreateFile(Sound, 0, 0, BASSFlag.BASS_STREAM_AUTOFREE)

            If glGlobal.GameIntroChannel Then
                Dim Vol As Single
                Dim VolumeSetting As Double = glUserOpt.Volume / 100
                Vol = CSng(VolumeSetting)
                Bass.BASS_ChannelSetAttribute(glGlobal.GameIntroChannel, BASSAttribute.BASS_ATTRIB_VOL, Vol)
                Bass.BASS_ChannelPlay(glGlobal.GameIntroChannel, False)
            Else
                Debug.Print("Error = {0}", Bass.BASS_ErrorGetCode())
                Bass.BASS_StreamFree(glGlobal.GameIntroChannel)

                Exit Sub
            End If

        End If
    End Sub

    Public Sub PlayRTSSound()

        ' exit if the game sound isn't initialized since it's always used either for game or kspot
        If (glSoundOK = False) Then Exit Sub

        Dim SoundFile As String = glPath & "sounds\SATGS.wav"

        ' A user custom SATGS.wav takes precedence over the shipped one.
        If System.IO.File.Exists(glUserPath & "sounds\custom\SATGS.wav") Then SoundFile = glUserPath & "sounds\custom\SATGS.wav"

        'Set file
        If System.IO.File.Exists(SoundFile) Then

            glGlobal.GameRTSChannel = Bass.BASS_StreamCreateFile(SoundFile, 0, 0, BASSFlag.BASS_STREAM_AUTOFREE)

            If glGlobal.GameRTSChannel Then
                Dim Vol As Single
                Dim VolumeSetting As Double = glUserOpt.Volume / 100
                Vol = CSng(VolumeSetting)
                Bass.BASS_ChannelSetAttribute(glGlobal.GameRTSChannel, BASSAttribute.BASS_ATTRIB_VOL, Vol)

                ' play the channel
                Bass.BASS_ChannelPlay(glGlobal.GameRTSChannel, False)
            Else
                Debug.Print("Error = {0}", Bass.BASS_ErrorGetCode())
                Bass.BASS_StreamFree(glGlobal.GameRTSChannel)

                Exit Sub
            End If
        End If
    End Sub

    Public Sub StartGameLoop()

        ' exit if the game sound isn't initialized since it's always used either for game or kspot
        If (glSoundOK = False) Then Exit Sub

        Dim SoundFile As String = glPath & "Sounds\SATCrowd.wav"

        ' Only one crowd loop runs at a time. The handle is cleared only by StopGameLoop, so this
        ' call does nothing until then.
        If glGlobal.SATGameLoopChannel Then Exit Sub

        'Set file
        If System.IO.File.Exists(SoundFile) Then

            ' With SAMPLE_LOOP the stream repeats until it is stopped.
            glGlobal.SATGameLoopChannel = Bass.BASS_StreamCreateFile(SoundFile, 0, 0, BASSFlag.BASS_STREAM_AUTOFREE Or BASSFlag.BASS_SAMPLE_LOOP)

            If glGlobal.SATGameLoopChannel Then
                Dim Vol As Single
                ' Example: a volume of 80 gives 0.6.
                Dim VolumeSetting As Double = (glUserOpt.Volume / 100) * 0.75         ' set to .75 to be the same as the original Crowd.wav, which was clipping
                Vol = CSng(VolumeSetting)
                Bass.BASS_ChannelSetAttribute(glGlobal.SATGameLoopChannel, BASSAttribute.BASS_ATTRIB_VOL, Vol)

                ' play the channel
                Bass.BASS_ChannelPlay(glGlobal.SATGameLoopChannel, False)
            Else
                Debug.Print("Error = {0}", Bass.BASS_ErrorGetCode())
                Bass.BASS_StreamFree(glGlobal.SATGameLoopChannel)

                Exit Sub
            End If
        End If
    End Sub

    Public Sub StopGameLoop()
        If glGlobal.SATGameLoopChannel Then
            Dim Chan As Integer
            Chan = glGlobal.SATGameLoopChannel
            Dim BASSChan As BASSActive = Bass.BASS_ChannelIsActive(Chan)
            If BASSChan <> BASSActive.BASS_ACTIVE_STOPPED Then
                Bass.BASS_ChannelStop(glGlobal.SATGameLoopChannel)
            End If
            glGlobal.SATGameLoopChannel = False
        End If
    End Sub

    Public Sub PlaySATIntroSound(ByVal Sound As String)               ' this also handles .wav files - used to just handle mp 3 files

        ' exit if the game sound isn't initialized since it's always used either for game or kspot
        If (glSoundOK = False) Then Exit Sub

        Dim SoundFile As String = Sound
        ' No intro starts while the crowd loop is still playing. When reached from SATIntroSound,
        ' the intro handle then stays 0.
        If glGlobal.SATGameLoopChannel Then
            Dim Chan As Integer
            Chan = glGlobal.SATGameLoopChannel
            Dim BASSChan As BASSActive = Bass.BASS_ChannelIsActive(Chan)
            If BASSChan <> BASSActive.BASS_ACTIVE_STOPPED Then Exit Sub
        End If
        'Set file
        If System.IO.File.Exists(Sound) Then

            glGlobal.SATIntroChannel = Bass.BASS_StreamCreateFile(Sound, 0, 0, BASSFlag.BASS_STREAM_AUTOFREE)

            If glGlobal.SATIntroChannel Then
                Dim Vol As Single
                Dim VolumeSetting As Double = glUserOpt.Volume / 100
                Vol = CSng(VolumeSetting)
                Bass.BASS_ChannelSetAttribute(glGlobal.SATIntroChannel, BASSAttribute.BASS_ATTRIB_VOL, Vol)
                Bass.BASS_ChannelPlay(glGlobal.SATIntroChannel, False)
            Else
                Debug.Print("Error = {0}", Bass.BASS_ErrorGetCode())
                Bass.BASS_StreamFree(glGlobal.SATIntroChannel)

                Exit Sub
            End If

        End If
    End Sub

    'Play a specified Team Fight Song (a wave file). The Song variable should have
    '* Full path defined
    '* File to play
    Sub PlayFightNew(ByVal Sound As String)

        ' exit if the game sound isn't initialized since it's always used either for game or kspot
        If (glSoundOK = False) Then Exit Sub
        ' Fight songs also need the team sound option, not just initialized sound.
        If glUserOpt.SoundTeam = False Then Exit Sub

        Dim SongFile As String = Sound
        Dim Vol As Single

        'Set file
        If System.IO.File.Exists(Sound) Then

            glGlobal.FightChannel = Bass.BASS_StreamCreateFile(Sound, 0, 0, BASSFlag.BASS_STREAM_AUTOFREE)

            If glGlobal.FightChannel Then
                Dim VolumeSetting As Double = glUserOpt.Volume / 100
                Vol = CSng(VolumeSetting)
                Bass.BASS_ChannelSetAttribute(glGlobal.FightChannel, BASSAttribute.BASS_ATTRIB_VOL, Vol)
                Bass.BASS_ChannelPlay(glGlobal.FightChannel, False)
            Else
                Debug.Print("Error = {0}", Bass.BASS_ErrorGetCode())
                Bass.BASS_StreamFree(glGlobal.FightChannel)

                Exit Sub
            End If


        End If
    End Sub

    Sub PlayTDSound(ByVal Sound As String)

        ' exit if the game sound isn't initialized since it's always used either for game or kspot
        If (glSoundOK = False) Then Exit Sub
        ' Touchdown songs also need the team sound option, not just initialized sound.
        If glUserOpt.SoundTeam = False Then Exit Sub

        Dim SongFile As String = Sound
        Dim Vol As Single

        'Set file
        If System.IO.File.Exists(Sound) Then

            glGlobal.TDChannel = Bass.BASS_StreamCreateFile(Sound, 0, 0, BASSFlag.BASS_STREAM_AUTOFREE)

            If glGlobal.TDChannel Then
                Dim VolumeSetting As Double = glUserOpt.Volume / 100
                Vol = CSng(VolumeSetting)
                Bass.BASS_ChannelSetAttribute(glGlobal.TDChannel, BASSAttribute.BASS_ATTRIB_VOL, Vol)
                Bass.BASS_ChannelPlay(glGlobal.TDChannel, False)
            Else
                Debug.Print("Error = {0}", Bass.BASS_ErrorGetCode())
                Bass.BASS_StreamFree(glGlobal.TDChannel)

                Exit Sub
            End If


        End If
    End Sub

End Module
