''' <summary>
''' Restores the saved game whose number is next in the season by reading two binary save files from
''' the user's season folder, and clears in-play flags between the two reads; LoadTime fills the
''' timing settings from a numbered XML file.
''' </summary>
Module Game_LoadSave

    Public Function fLoadGame() As Boolean

        Dim sRPath As String
        ' Pads the game number to four digits, so NextGame 7 gives "0007_game.sav".
        sRPath = glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\savegame\" & Right("0000" & Format(glSeasonOpt.NextGame), 4) & "_game.sav"
        Dim sAPath As String
        sAPath = glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\savegame\" & Right("0000" & Format(glSeasonOpt.NextGame), 4) & "_ga.sav"

        If Not IO.File.Exists(sRPath) Then Return False

        LSBinary(glGame(glGlobal.RTSGame), sRPath, True)
        ' Clears the play-state flags read from the file, so the loaded game starts idle.
        With glGame(glGlobal.RTSGame)
            .PlayInProgress = False
            .POB = False
            .Delay = False
            .IntSafety = False
            .OptionPlay = 0
            .PlayAction = False
            .Inside = False
            .Outside = False
        End With

        ' Returning here leaves the game record already overwritten by the first file.
        If Not IO.File.Exists(sAPath) Then Return False

        LSBinary(glGA(glGlobal.RTSGame), sAPath, True)

        Return True

    End Function

    Sub LoadTime(ByVal iWhich As Integer)

        ' For example, iWhich 2 reads Data\Timing2.xml into glTiming.
        DeSerializexml(glTiming, glPath & "Data\Timing" & Format(iWhich) & ".xml")

    End Sub


End Module
