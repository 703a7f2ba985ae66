''' <summary>
''' Appends a new film header to the current game and fills it with a snapshot of live game state.
''' SetGameFilmHeader works on the game chosen by glGlobal.RTSGame. It takes the drive start, play
''' count and possession time from the newest GADrive entry. It copies the defensive settings,
''' extra-point need, scoring quarter, Left values and timeouts from glGame, and the points table
''' from glGA. The last two fields store the current sizes of FilmComm and GAPBP, so the header
''' marks where its commentary and play-by-play begin.
''' </summary>
Module Engine_GameFilm

    Public Sub SetGameFilmHeader()
        With glGA(glGlobal.RTSGame)
            ' Every later line reaches this header as element FilmHeader.Count - 1, so the Add
            ' must come first.
            .FilmHeader.Add(New c_FilmHeader)

            ' Defense needs its own fresh c_Def before its members are assigned below; TableRes
            ' gets a new object but no values here.
            .FilmHeader(.FilmHeader.Count - 1).Defense = New c_Def
            .FilmHeader(.FilmHeader.Count - 1).TableRes = New c_TableRes

            ' The drive figures come from the last GADrive entry, so at least one drive must
            ' exist; with an empty list the index Count - 1 is -1 and the access fails.
            .FilmHeader(.FilmHeader.Count - 1).D_Began = .GADrive(.GADrive.Count - 1).DriveBegan
            .FilmHeader(.FilmHeader.Count - 1).D_Plays = .GADrive(.GADrive.Count - 1).NoOfPlays
            .FilmHeader(.FilmHeader.Count - 1).D_Poss = .GADrive(.GADrive.Count - 1).TimePoss

            ' Settings are copied member by member into the header's own c_Def, so replacing
            ' glGame's Defense object later does not alter this snapshot; only DC(1) and DC(2) are
            ' taken.
            .FilmHeader(.FilmHeader.Count - 1).Defense.AGG = glGame(glGlobal.RTSGame).Defense.AGG
            .FilmHeader(.FilmHeader.Count - 1).Defense.D2DB = glGame(glGlobal.RTSGame).Defense.D2DB
            .FilmHeader(.FilmHeader.Count - 1).Defense.D2TE = glGame(glGlobal.RTSGame).Defense.D2TE
            .FilmHeader(.FilmHeader.Count - 1).Defense.DAdj = glGame(glGlobal.RTSGame).Defense.DAdj
            .FilmHeader(.FilmHeader.Count - 1).Defense.DC(1) = glGame(glGlobal.RTSGame).Defense.DC(1)
            .FilmHeader(.FilmHeader.Count - 1).Defense.DC(2) = glGame(glGlobal.RTSGame).Defense.DC(2)
            .FilmHeader(.FilmHeader.Count - 1).Defense.DDefense = glGame(glGlobal.RTSGame).Defense.DDefense
            .FilmHeader(.FilmHeader.Count - 1).Defense.DDirection = glGame(glGlobal.RTSGame).Defense.DDirection
            .FilmHeader(.FilmHeader.Count - 1).Defense.DNote = glGame(glGlobal.RTSGame).Defense.DNote
            .FilmHeader(.FilmHeader.Count - 1).Defense.DPasskey = glGame(glGlobal.RTSGame).Defense.DPasskey
            .FilmHeader(.FilmHeader.Count - 1).Defense.DPassKey2DB = glGame(glGlobal.RTSGame).Defense.DPassKey2DB
            .FilmHeader(.FilmHeader.Count - 1).Defense.DRunKey = glGame(glGlobal.RTSGame).Defense.DRunKey
            .FilmHeader(.FilmHeader.Count - 1).Defense.IRK = glGame(glGlobal.RTSGame).Defense.IRK
            .FilmHeader(.FilmHeader.Count - 1).Defense.NOTEAdj = glGame(glGlobal.RTSGame).Defense.NOTEAdj
            .FilmHeader(.FilmHeader.Count - 1).Defense.ORK = glGame(glGlobal.RTSGame).Defense.ORK
            .FilmHeader(.FilmHeader.Count - 1).Defense.Outside = glGame(glGlobal.RTSGame).Defense.Outside
            .FilmHeader(.FilmHeader.Count - 1).Defense.PassKey = glGame(glGlobal.RTSGame).Defense.PassKey
            .FilmHeader(.FilmHeader.Count - 1).Defense.PuntReturn = glGame(glGlobal.RTSGame).Defense.PuntReturn
            .FilmHeader(.FilmHeader.Count - 1).Defense.RunBlitz = glGame(glGlobal.RTSGame).Defense.RunBlitz
            .FilmHeader(.FilmHeader.Count - 1).Defense.RunKey = glGame(glGlobal.RTSGame).Defense.RunKey
            .FilmHeader(.FilmHeader.Count - 1).Defense.TRP = glGame(glGlobal.RTSGame).Defense.TRP
            .FilmHeader(.FilmHeader.Count - 1).Defense.ZoneSwitch = glGame(glGlobal.RTSGame).Defense.ZoneSwitch

            .FilmHeader(.FilmHeader.Count - 1).NeedXP = glGame(glGlobal.RTSGame).Play.NeedXP
            .FilmHeader(.FilmHeader.Count - 1).ScoringQTR = glGame(glGlobal.RTSGame).ScoringQtr

            .FilmHeader(.FilmHeader.Count - 1).TeamLeft(0) = glGame(glGlobal.RTSGame).Left(0)
            .FilmHeader(.FilmHeader.Count - 1).TeamLeft(1) = glGame(glGlobal.RTSGame).Left(1)
            ' All six Pts rows are copied for both teams, the second index being team 0 or 1.
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(0, 0) = .Pts(0, 0)
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(1, 0) = .Pts(1, 0)
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(2, 0) = .Pts(2, 0)
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(3, 0) = .Pts(3, 0)
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(4, 0) = .Pts(4, 0)
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(5, 0) = .Pts(5, 0)
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(0, 1) = .Pts(0, 1)
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(1, 1) = .Pts(1, 1)
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(2, 1) = .Pts(2, 1)
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(3, 1) = .Pts(3, 1)
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(4, 1) = .Pts(4, 1)
            .FilmHeader(.FilmHeader.Count - 1).TeamPts(5, 1) = .Pts(5, 1)
            .FilmHeader(.FilmHeader.Count - 1).Timeouts(0) = glGame(glGlobal.RTSGame).TimeOuts(0)
            .FilmHeader(.FilmHeader.Count - 1).Timeouts(1) = glGame(glGlobal.RTSGame).TimeOuts(1)

            ' Both values are list sizes taken when the header is created, e.g. with 12 commentary
            ' entries already present CommStart is 12.
            .FilmHeader(.FilmHeader.Count - 1).CommStart = .FilmComm.Count
            .FilmHeader(.FilmHeader.Count - 1).PBP = .GAPBP.Count
        End With
    End Sub


End Module
