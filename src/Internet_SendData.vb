''' <summary>
''' Moves a networked game between the two copies of the program: the host packs the game and offers
''' it to the guest, and each side encodes or decodes plays as fixed-width digit strings sent with
''' SendMessage. SendInternetGame decides which team each side coaches and stores ClientTeam in the
''' packed header, so both copies agree on the sides before play starts. SendOffPlay and
''' ParseOffPlay, and SendDefPlay and ParseDefPlay, must keep the same field order and widths, since
''' every field is found only by its position. SendPlay passes the queued random numbers and any
''' pending penalty, and InternetToGame moves the host's screen to the game once the guest has the
''' file.
''' </summary>
Module Internet_SendData

    Public Sub SendInternetGameData(ByVal iT As Integer)

    End Sub

    ''' <summary>
    ''' Host: packs the game about to be played into Internet.zip (a c_InternetHeader, the game and
    ''' its GA, the host's global options and, for an exhibition, the season itself). The guest is
    ''' told the host is at the stadium (SCREEN:STADIUM) and offered the file: by its length (the
    ''' guest asks for it with FILE:GIVETOME and it comes over the link), or, with Plan A and a
    ''' league web site set, put on the site (FILE:SENT).
    ''' </summary>
    Public Sub SendInternetGame(ByVal bSave As Boolean)
        Dim g As Integer = glGlobal.RTSGame
        ' The host coaches the home side unless only the visitors are a coached team; a resumed game
        ' keeps the sides it was saved with.
        glInternet.ServerTeam = 1
        ' A team counts as coached when its ControlNew flag is set. Only the case "visitors
        ' coached, home not" hands the host team 0; every other mix keeps it at 1.
        If glTeamDB(glGA(g).TeamID(0)).ControlNew And Not glTeamDB(glGA(g).TeamID(1)).ControlNew Then glInternet.ServerTeam = 0
        With glGame(g).Internet
            For t As Integer = 0 To 1
                ' A saved game matches this host by both names stored for a side, so a resumed
                ' game is given to the same coach regardless of the rule above.
                If .Internet And .cName(t) = glInternet.ServercName And .sName(t) = glInternet.ServersName Then glInternet.ServerTeam = t
            Next
        End With
        glInternet.ClientTeam = 1 - glInternet.ServerTeam
        glInternet.bSave = bSave
        ' The guest is at the stadium only once it answers for this game's file.
        glInternet.ClientHuddle = False
        ' The overtime toss is drawn here, as the opening one is, so it reaches the guest in the file.
        If glGA(g).Quarter < 5 Then glGA(g).OTToss = CInt(fRand(2, 0)) - 1

        Dim sDir As String = glUserPath & "InternetSend\"
        ' The folder is emptied first so that files left from an earlier game cannot end up in
        ' this zip.
        If IO.Directory.Exists(sDir) Then IO.Directory.Delete(sDir, True)
        IO.Directory.CreateDirectory(sDir)
        Dim hdr As New c_InternetHeader
        With hdr
            .ClientTeam = glInternet.ClientTeam
            .bSave = bSave
            .Year = glGlobal.Year
            .GameID = glGA(g).id
            .Exhibition = glSeasonOpt.Exhibition
            .College = glUserOpt.College
            .Weather = glScheduleDB(glGA(g).id).Weather
        End With
        ' The header, game, GA and options files all sit in one folder, so AddDirectory with an
        ' empty root puts them at the top of the zip.
        Serializexml(hdr, sDir & "header.xml")
        LSBinary(glGame(g), sDir & "game.sav", False)
        LSBinary(glGA(g), sDir & "ga.sav", False)
        LSBinary(glGlobalOpt, sDir & "GlobalOptions.dat", False)

        Dim sZip As String = glUserPath & "Internet.zip"
        KillFile(sZip)
        Using zip As New Ionic.Zip.ZipFile
            zip.AddDirectory(sDir, "")
            ' An exhibition also ships that year's season folder under "season" inside the zip,
            ' which gives the guest data it may not have.
            If glSeasonOpt.Exhibition Then zip.AddDirectory(glUserPath & fSeasonDir() & "\" & glGlobal.Year, "season")
            zip.Save(sZip)
        End Using

        ' Closed by InternetToGame once the guest is at the stadium.
        ShowDisplayMessage("FILE TRANSFER", "Sending game file to Coach " & glInternet.ClientsName, "The game starts when it has arrived")
        DimScreen()
        ' Sent ahead of the file, so a guest that can't load it clears this with the rest.
        SendMessage("SCREEN:STADIUM", False)
        Dim bSent As Boolean = False
        ' The web route is tried only when Plan B is off and a site is set. A failed upload still
        ' falls back to offering the file over the link below.
        If Not glGlobal.PlanB And fWebSiteURL() <> "" Then
            SendMessage("FILE:SENDINGFTP", False)
            Dim sName As String = "Internet_" & Format(glGA(g).id) & ".zip"
            ' Both statements after Then belong to the one-line If, so FILE:SENT is sent and bSent
            ' is set only when the upload succeeded.
            If fWebUpload(sZip, sName) Then SendMessage("FILE:SENT" & sName, False) : bSent = True
        End If
        ' The guest is given the zip's byte count and then asks for the file with FILE:GIVETOME.
        If Not bSent Then SendMessage("FILE:LENGTH" & Format(FileLen(sZip)), False)
    End Sub

    ''' <summary>
    ''' Mails the box score on screen, as the HTML page, to the league's address (season option
    ''' EMail) through the SMTP server in the program's .config mail settings
    ''' (system.net/mailSettings/smtp). Nothing is sent when either is missing.
    ''' </summary>
    Public Sub SendEMail()
        ' Appending "" turns a Nothing option into an empty string before Trim.
        Dim sTo As String = Trim(glSeasonOpt.EMail & "")
        Using smtp As New Net.Mail.SmtpClient
            ' The SmtpClient is built first, so its Host already holds the .config value when it
            ' is checked here.
            If sTo = "" Or smtp.Host & "" = "" Then
                RooMessage("E-MAIL", "No league e-mail address or mail server is set.", "Nothing was sent.", 2, True)
                Exit Sub
            End If
            ' The page is written to the file that OpenHTMLGameFile opens. Its name is taken
            ' before the file is closed and read back in whole as the mail body after
            ' CloseHTMlGameFile.
            OpenHTMLGameFile("")
            Dim sFile As String = glGlobal.htmlFS.Name
            HTMLMatchScoringSummaryDB(False)
            HTMLMatchDriveChartsDB()
            HTMLMatchTeamStatsDB()
            HTMLIndOffense()
            CloseHTMlGameFile()
            Try
                Using mail As New Net.Mail.MailMessage
                    ' The sender is the .config "from" address, or the league's own when none is given.
                    If mail.From Is Nothing Then mail.From = New Net.Mail.MailAddress(sTo)
                    mail.To.Add(sTo)
                    mail.Subject = fGetGameHeader()
                    mail.IsBodyHtml = True
                    mail.Body = IO.File.ReadAllText(sFile)
                    smtp.Send(mail)
                End Using
                RooMessage("E-MAIL", "Box score sent to " & sTo, "", 2, True)
            Catch ex As Exception
                ' Any failure, from the address format to the server, shows the exception text
                ' instead of being raised.
                RooMessage("E-MAIL", "The box score could not be sent.", ex.Message, 2, True)
            End Try
        End Using
    End Sub

    Public Sub SendPlay(Optional ByVal sForce As Boolean = False)
        Dim sSend As String
        Dim X As Integer

        If sForce = True Then
            ' The message is a tag, the count and "*", then the values separated by "*". For
            ' example, RandomNo1 = 2 with values 5 and 17 gives "PF:2*5*17", and "CF:2*5*17" when
            ' forced.
            sSend = "CF:" & Format(glInternet.RandomNo1) & "*" 'Challenge new random No.
        Else
            sSend = "PF:" & Format(glInternet.RandomNo1) & "*"
        End If

        'Then return the requested info...
        For X = 1 To glInternet.RandomNo1
            ' Random1 is read from index 1, and the last value gets no trailing "*".
            If X <> glInternet.RandomNo1 Then sSend = sSend & Format(glInternet.Random1(X)) & "*" Else sSend = sSend & Format(glInternet.Random1(X))
        Next
        If glInternet.Penalty > -1 Then
            ' A pending penalty is put in front of the message, so the example above becomes
            ' "PEN:3:PF:2*5*17". It is cleared even when nothing ends up being sent.
            sSend = "PEN:" & Format(glInternet.Penalty) & ":" & sSend
            glInternet.Penalty = -1
        End If

        ' With no numbers queued nothing goes out, including a penalty.
        If glInternet.RandomNo1 > 0 Then SendMessage(sSend)

        ' The queue is emptied whether or not a message was sent, so the next play starts from
        ' zero.
        ReDim glInternet.Random1(0)
        glInternet.RandomNo1 = 0

    End Sub

    Public Sub InternetToGame()

        If glInternet.AmIServer Then CloseDisplayMessage() 'Close the Sending Message box...

        ' bSave is the flag SendInternetGame stored for this game. In that case the stadium is
        ' redrawn after ToGame by refreshing the season window, FallThrough(False) and
        ' UpdateStadium.
        If glInternet.bSave Then
            ToGame()
            DoEvents()
            glSeasonW.Refresh()
            FallThrough(False)
            UpdateStadium()
        Else
            ToGame()
        End If

    End Sub

    Public Sub ParseDefPlay(ByVal sData As String)
        'Parse the defensive play
        With glGame(glGlobal.RTSGame)

            ' A fresh c_Def means no setting from the previous play carries over.
            .Defense = New c_Def

            ' The layout is 21 characters: five two-digit numbers, eight one-digit flags, a
            ' two-digit punt return and a final flag. Mid past the end gives "" and Val("") is 0,
            ' so a short string reads as zeros and False.
            .Defense.DDefense = Val(Mid(sData, 1, 2)) : .Defense.RunKey = Val(Mid(sData, 3, 2)) : .Defense.PassKey = Val(Mid(sData, 5, 2))
            .Defense.DC(1) = Val(Mid(sData, 7, 2)) : .Defense.DC(2) = Val(Mid(sData, 9, 2))
            .Defense.BLT = (Val(Mid(sData, 11, 1)) = 1) : .Defense.RunBlitz = (Val(Mid(sData, 12, 1)) = 1) : .Defense.D2DB = (Val(Mid(sData, 13, 1)) = 1)
            .Defense.ORK = (Val(Mid(sData, 14, 1)) = 1) : .Defense.IRK = (Val(Mid(sData, 15, 1)) = 1)
            .Defense.Outside = (Val(Mid(sData, 16, 1)) = 1) : .Defense.AGG = (Val(Mid(sData, 17, 1)) = 1) : .Defense.TRP = (Val(Mid(sData, 18, 1)) = 1)
            .Play.PuntReturn = Val(Mid(sData, 19, 2)) : .Defense.ShadowQB = (Val(Mid(sData, 21, 1)) = 1)

        End With
    End Sub

    Public Sub ParseOffPlay(ByVal sData As String)
        'Parse the off play
        Dim X As Integer
        Dim tQB As Integer
        With glGame(glGlobal.RTSGame)

            .Play.Player = Val(Mid(sData, 1, 2)) : .Play.ThisPlay = Val(Mid(sData, 3, 2))
            .Play.PlayNumber = Val(Mid(sData, 5, 2)) : .Play.PassLength = Val(Mid(sData, 7, 2))
            tQB = Val(Mid(sData, 9, 2))
            ' SetQBNumbers runs only when the received quarterback differs from the one this side
            ' already has.
            If tQB <> .QB(.Poss) Then
                .QB(.Poss) = Val(Mid(sData, 9, 2)) : SetQBNumbers(.Poss, False)
            End If

            .QB(.Poss) = Val(Mid(sData, 9, 2))
            ' Each Right call drops the part just read so the next block starts at position 1. A
            ' string shorter than the part being dropped makes Right raise an error.
            sData = Right(sData, Len(sData) - 10)

            ' The first two flags belong to the play-by-play entry .PBPNo in glGA, not to the
            ' game.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = (Mid(sData, 1, 1) = "1") : .Play.GoForEZ = (Mid(sData, 2, 1) = "1") : glGA(glGlobal.RTSGame).GAPBP(.PBPNo).EZ = (Mid(sData, 3, 1) = "1")
            sData = Right(sData, Len(sData) - 3)

            For X = 1 To 3
                .RB(.Poss, X) = Val(Mid(sData, 1 + ((X - 1) * 2), 2))
            Next
            sData = Right(sData, Len(sData) - 6)

            For X = 1 To 2
                .TE(.Poss, X) = Val(Mid(sData, 1 + ((X - 1) * 2), 2))
            Next
            sData = Right(sData, Len(sData) - 4)

            For X = 1 To 5
                .WR(.Poss, X) = Val(Mid(sData, 1 + ((X - 1) * 2), 2))
            Next
            sData = Right(sData, Len(sData) - 10)

            ' One character per player, from index 1 to Count - 1. Both sides must have the same
            ' number of players for the blocks after it to line up; with 46 players each block is
            ' 45 characters.
            For X = 1 To (.Players(.Poss).Players.Count - 1)
                .Players(.Poss).Players(X).PickedRB = (Mid(sData, X, 1) = "1")
            Next
            sData = Right(sData, Len(sData) - (.Players(.Poss).Players.Count - 1))

            For X = 1 To (.Players(.Poss).Players.Count - 1)
                .Players(.Poss).Players(X).PickedRec = (Mid(sData, X, 1) = "1")
            Next
            sData = Right(sData, Len(sData) - (.Players(.Poss).Players.Count - 1))

            ' Positions in the remaining block: Hurry 1, SlowDown 2, formation 3 to 5, Kick 6 and
            ' 7, Punt 8 and 9, PAT kicker 10 and 11, then single flags from 12.
            .Hurry(.Poss) = (Mid(sData, 1, 1) = "1") : .SlowDown(.Poss) = (Mid(sData, 2, 1) = "1") : .Formation(.Poss, 1) = Val(Mid(sData, 3, 1)) : .Formation(.Poss, 2) = Val(Mid(sData, 4, 1))

            .Formation(.Poss, 3) = Val(Mid(sData, 5, 1)) : .Kick(.Poss) = Val(Mid(sData, 6, 2)) : .Punt(.Poss) = Val(Mid(sData, 8, 2)) : .PATKick(.Poss) = Val(Mid(sData, 10, 2)) : .PlayAction = (Val(Mid(sData, 12, 1)) = 1)
            .Inside = (Val(Mid(sData, 13, 1)) = 1) : .Outside = (Val(Mid(sData, 14, 1)) = 1) : .Delay = (Val(Mid(sData, 15, 1)) = 1) : .IntSafety = (Val(Mid(sData, 16, 1)) = 1)
            .sHurry(.Poss) = (Mid(sData, 17, 1) = "1") : .POB = (Val(Mid(sData, 18, 1)) = 1)
            .Play.PuntReturn = Val(Mid(sData, 19, 2)) : .OptionPlay = Val(Mid(sData, 21, 1)) : .MaxP = (Val(Mid(sData, 22, 1)) = 1)
            .Pace(0) = Val(Mid(sData, 23, 2))
            .Pace(1) = Val(Mid(sData, 25, 2))

            .TE3(.Poss) = (Val(Mid(sData, 27, 1)) = 1)
            .WildCat = (Val(Mid(sData, 28, 1)) = 1)
            ' The tail reads the pooch punt flag, a two-digit ID, a four-digit UID and a two-digit
            ' punt receiver, ending at position 37.
            .PoochPunt = (Val(Mid(sData, 29, 1)) = 1) : .PoochPuntID = Val(Mid(sData, 30, 2)) : .Play.PoochUID = Val(Mid(sData, 32, 4)) : .Play.PuntReceiver = Val(Mid(sData, 36, 2))

        End With

    End Sub

    Public Sub SendOffPlay()
        Dim sSend As String
        Dim X As Integer
        Dim teP As c_PlayerStats
        With glGame(glGlobal.RTSGame)

            ' OffSent lets the call go out only once per play. SendMessage is also given True, so
            ' it drops the text when the previous send was flagged the same way.
            If .Play.OffSent Then Exit Sub

            .Play.OffSent = True
            sSend = "OFFP:"

            ' Right("00" & n, 2) pads to two digits, so 7 becomes "07". Each such field carries 0
            ' to 99, and a value of 123 would arrive as 23.
            sSend = sSend & Right("00" & Format(.Play.Player), 2)
            sSend = sSend & Right("00" & Format(.Play.ThisPlay), 2)
            sSend = sSend & Right("00" & Format(.Play.PlayNumber), 2)
            sSend = sSend & Right("00" & Format(.Play.PassLength), 2)
            sSend = sSend & Right("00" & Format(.QB(.Poss)), 2)

            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .Play.GoForEZ Then sSend = sSend & "1" Else sSend = sSend & "0"
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).EZ Then sSend = sSend & "1" Else sSend = sSend & "0"

            For X = 1 To 3
                sSend = sSend & Right("00" & Format(.RB(.Poss, X)), 2)
            Next
            For X = 1 To 2
                sSend = sSend & Right("00" & Format(.TE(.Poss, X)), 2)
            Next
            For X = 1 To 5
                sSend = sSend & Right("00" & Format(.WR(.Poss, X)), 2)
            Next

            For X = 1 To (.Players(.Poss).Players.Count - 1)
                teP = .Players(.Poss).Players(X)
                If teP.PickedRB Then sSend = sSend & "1" Else sSend = sSend & "0"
                teP = Nothing
            Next
            For X = 1 To (.Players(.Poss).Players.Count - 1)
                teP = .Players(.Poss).Players(X)
                If teP.PickedRec Then sSend = sSend & "1" Else sSend = sSend & "0"
                teP = Nothing
            Next
            If .Hurry(.Poss) Then sSend = sSend & "1" Else sSend = sSend & "0"
            ' Any nonzero SlowDown value goes out as "1", so the receiving side gets only true or
            ' false.
            If .SlowDown(.Poss) <> 0 Then sSend = sSend & "1" Else sSend = sSend & "0"

            ' Each formation part is written as one digit without padding, which matches the
            ' one-character reads in ParseOffPlay.
            sSend = sSend & Format(.Formation(.Poss, 1)) & Format(.Formation(.Poss, 2)) & Format(.Formation(.Poss, 3))

            sSend = sSend & Right("00" & Format(.Kick(.Poss)), 2) : sSend = sSend & Right("00" & Format(.Punt(.Poss)), 2) : sSend = sSend & Right("00" & Format(.PATKick(.Poss)), 2)
            If .PlayAction Then sSend = sSend & "1" Else sSend = sSend & "0"

            If .Inside Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .Outside Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .Delay Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .IntSafety Then sSend = sSend & "1" Else sSend = sSend & "0"

            If .sHurry(.Poss) Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .POB Then sSend = sSend & "1" Else sSend = sSend & "0"
            sSend = sSend & Format(Right("00" & CStr(.Play.PuntReturn), 2))
            sSend = sSend & Format(.OptionPlay)
            If .MaxP Then sSend = sSend & "1" Else sSend = sSend & "0"
            sSend = sSend & Right("00" & Format(.Pace(0)), 2)
            sSend = sSend & Right("00" & Format(.Pace(1)), 2)

            If .TE3(.Poss) Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .WildCat Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .PoochPunt Then sSend = sSend & "1" Else sSend = sSend & "0"
            sSend = sSend & Right("00" & Format(.PoochPuntID), 2)
            sSend = sSend & Right("0000" & Format(.Play.PoochUID), 4)

            sSend = sSend & Right("00" & Format(.Play.PuntReceiver), 2)

            ' On the guest, clock, down, distance and yard line are added as three digits each
            ' (for example, 45 seconds is "045"). They come after the fields ParseOffPlay reads.
            If glInternet.AmIClient Then sSend = sSend & Right("000" & Format(.Seconds), 2 + 1) : sSend = sSend & Right("000" & Format(.Down), 2 + 1) : sSend = sSend & Right("000" & Format(.ToGo), 2 + 1) : sSend = sSend & Right("000" & Format(.YardLine), 2 + 1)
            If glInternet.AmIClient Then
                SendMessage(sSend, True)
            Else
                SendMessage(sSend, True)
            End If


        End With
    End Sub

    Public Sub SendDefPlay()
        Dim sSend As String
        With glGame(glGlobal.RTSGame)

            sSend = "DEFP:"
            ' Field order and widths match ParseDefPlay: defense, run key, pass key and two DC
            ' values, two digits each.
            sSend = sSend & Right("00" & Format(.Defense.DDefense), 2) : sSend = sSend & Right("00" & Format(.Defense.RunKey), 2) : sSend = sSend & Right("00" & Format(.Defense.PassKey), 2)
            sSend = sSend & Right("00" & Format(.Defense.DC(1)), 2) : sSend = sSend & Right("00" & Format(.Defense.DC(2)), 2)

            If .Defense.BLT Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .Defense.RunBlitz Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .Defense.D2DB Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .Defense.ORK Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .Defense.IRK Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .Defense.Outside Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .Defense.AGG Then sSend = sSend & "1" Else sSend = sSend & "0"
            If .Defense.TRP Then sSend = sSend & "1" Else sSend = sSend & "0"
            sSend = sSend & Right("00" & Format(.Play.PuntReturn), 2)
            If .Defense.ShadowQB Then sSend = sSend & "1" Else sSend = sSend & "0"

            ' As in SendOffPlay, the guest adds the clock, down, distance and yard line as three
            ' digits each after the 21 play characters.
            If glInternet.AmIClient Then sSend = sSend & Right("000" & Format(.Seconds), 2 + 1) : sSend = sSend & Right("000" & Format(.Down), 2 + 1) : sSend = sSend & Right("000" & Format(.ToGo), 2 + 1) : sSend = sSend & Right("000" & Format(.YardLine), 2 + 1)
            If glInternet.AmIClient Then
                SendMessage(sSend)
            Else
                SendMessage(sSend)
            End If
            ' NoUpdate is set after every defensive send, on the host and on the guest.
            glInternet.NoUpdate = True
        End With
    End Sub

End Module
