Module Sound_Commercial

	''' <summary>
	''' Plays one random .mp3 or .wav from the user's sounds\Commercials folder at the break that
	''' NeedCommercial flagged. The crowd loop stops for it; at the next snap ResumeBackGround starts
	''' the loop again and, with SoundCommStop on, StopCommercial ends the commercial.
	''' </summary>
	Sub Commercial()

		If glSoundOK = False Then Exit Sub
		Dim sDir As String = glUserPath & "sounds\Commercials\"
		If Not IO.Directory.Exists(sDir) Then Exit Sub
		Dim lFiles As New List(Of String)(IO.Directory.GetFiles(sDir, "*.mp3"))
		lFiles.AddRange(IO.Directory.GetFiles(sDir, "*.wav"))
		If lFiles.Count = 0 Then Exit Sub

		StopCommercial()
		StopGameLoop()
		glGlobal.CommercialChannel = Un4seen.Bass.Bass.BASS_StreamCreateFile(lFiles(CInt(fRand(lFiles.Count, 0)) - 1), 0, 0, Un4seen.Bass.BASSFlag.BASS_STREAM_AUTOFREE)
		If glGlobal.CommercialChannel Then
			Un4seen.Bass.Bass.BASS_ChannelSetAttribute(glGlobal.CommercialChannel, Un4seen.Bass.BASSAttribute.BASS_ATTRIB_VOL, CSng(glUserOpt.Volume / 100))
			Un4seen.Bass.Bass.BASS_ChannelPlay(glGlobal.CommercialChannel, False)
			glGlobal.CommercialPlaying = True
		Else
			Debug.Print("Error = {0}", Un4seen.Bass.Bass.BASS_ErrorGetCode())
		End If

	End Sub

End Module
