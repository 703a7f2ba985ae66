' Plays the fight song of the team in possession in the current RTS game, but only when sound
' works and the SoundTeam option is on. The file is looked for in the user's sounds\songs folder
' under the team's name and nickname, each trimmed and joined by a space.
Imports System
Module Sound_Fight

    Sub FightSong()

        If glSoundOK = False Then Exit Sub

        Dim fname As String

        If glUserOpt.SoundTeam Then
            fname = Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(glGame(glGlobal.RTSGame).Poss)).Name) + " " + Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(glGame(glGlobal.RTSGame).Poss)).Nickname) + ".wav"
            If IO.File.Exists(glUserPath + "sounds\songs\" + fname) Then
                PlayFightNew(glUserPath + "sounds\songs\" + fname)
                Exit Sub
            End If
            ' A .wav file takes precedence; the .mp3 is tried only when no .wav exists.
            fname = Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(glGame(glGlobal.RTSGame).Poss)).Name) + " " + Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(glGame(glGlobal.RTSGame).Poss)).Nickname) + ".mp3"
            If IO.File.Exists(glUserPath + "sounds\songs\" + fname) Then
                PlayFightNew(glUserPath + "sounds\songs\" + fname)
            End If
        End If

    End Sub

End Module
