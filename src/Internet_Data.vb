''' <summary>
''' Handles the messages that pass between two coaches linked over the network for one game.
''' InternetServerData handles them on the host and InternetClientData on the guest. Each received
''' string loses its first character and is split on "#" into messages, and each message is split on
''' ":" into a tag and its fields. Both sides keep their state in glInternet: the huddle flags, the
''' WaitingFor value and the Random1 list decide when a message leads on to a snap, a kickoff, a
''' clock decision or a penalty decision. The guest gets the game file by one of two paths, LENGTH
''' with a wait or SENT with DownloadFile, and then ReceiveInternetGame loads it. Play starts once
''' both sides have reported reaching the stadium.
''' </summary>
Module Internet_Data
    Public Sub InternetServerData(ByVal Data As String)
        ' For example, "?CHAT:hi#TOSS1:2" gives the two messages "CHAT:hi" and "TOSS1:2". Only
        ' k(1) is passed on, so any text after a second colon in a chat line is dropped.
        Dim dData() As String = Split(Right(Data, Len(Data) - 1), "#")
        For kk As Integer = 0 To UBound(dData)
            IRNNew("Received:- " & dData(kk))
            ' The tag tests below are separate Ifs rather than ElseIfs, so each message is checked
            ' against every tag, but at most one tag matches because k(0) holds a single value.
            Dim k() As String = Split(dData(kk), ":")
            If k(0) = "CHAT" Then AddToChat(k(1)) 'Allow chats to come through...

            ' The guest's hello carries its two names in k(1) and k(2) and its version in k(3).
            ' When the version check fails, the guest is sent ERROR:VERSION before the host itself
            ' goes to the error state.
            If k(0) = "VC" Then
                glInternet.ClientcName = k(1)
                glInternet.ClientsName = k(2)

                AddToChat("Coach " & glInternet.ClientsName & " has connected")
                If Internet_VersionCheck(k(3)) Then
                    AddToChat(k(3) & " Version Check OK")
                Else
                    SendMessage("ERROR:VERSION", False)
                    ServerToError("VERSION")
                End If
            End If

            If k(0) = "OVER" Then
                RooMessage("DISCONNECTION", "Coach " & glInternet.ClientsName & " has disconnected", "", 2, True)
                Disconnect()
            End If

            If k(0) = "ERROR" Then ServerToError(k(1))

            ' This branch runs on any FILE message, such as the guest's FILE:GIVETOME. It sends
            ' the zip over the link, and the guest waits until that zip has fully arrived.
            If k(0) = "FILE" Then
                _ServerOrClient.Send(Client.CommandEnum.TransferFile, New String() {glUserPath & "Internet.zip", "Internet.zip"})
            End If

            If k(0) = "TOSS" Then
                StartToss()
            End If

            If k(0) = "TOSS1" Then
                InternetToss1(Val(k(1)))
            End If

            If k(0) = "TOSS2" Then
                InternetToss2(Val(k(1)))
            End If

            ' This message arrives when the guest has loaded the game and set its own huddle flag,
            ' so at this point both sides are at the stadium and the host enters the game straight
            ' away. The coaches' names are stored in team slots chosen by ServerTeam: with
            ' ServerTeam 0 the host takes slot 0 and the guest takes slot 1.
            If k(0) = "SCREEN" Then
                If k(1) = "STADIUM" Then
                    With glGame(glGlobal.RTSGame).Internet
                        If glInternet.ServerTeam = 0 Then
                            .cName(0) = glInternet.ServercName
                            .sName(0) = glInternet.ServersName
                            .cName(1) = glInternet.ClientcName
                            .sName(1) = glInternet.ClientsName
                            .Internet = True
                        Else
                            .cName(1) = glInternet.ServercName
                            .sName(1) = glInternet.ServersName
                            .cName(0) = glInternet.ClientcName
                            .sName(0) = glInternet.ClientsName
                            .Internet = True
                        End If
                    End With
                    glInternet.ClientHuddle = True
                    glInternet.ServerHuddle = True
                    glInternet.WaitingFor = 5
                    glInternet.InHuddle = True
                    InternetToGame()
                End If
            End If
            ' The host starts the kickoff at once. The guest only records KoType here and starts
            ' its kickoff later, when the PF message with the random numbers arrives.
            If k(0) = "KO" Then
                If glInternet.AmIServer = True Then
                    glInternet.WaitingFor = 0
                    glSeasonW.bdr_toss.Visibility = Windows.Visibility.Hidden
                    glSeasonW.cnv_field.Visibility = Windows.Visibility.Visible
                    glSeasonW.cnv_field.Refresh()
                    glSeasonW.bdr_toss.Refresh()
                    ActuallyKickoff(Val(k(1)))
                Else 'Make sure Client knows the kickoff type!
                    glGame(glGlobal.RTSGame).KoType = Val(k(1))
                    glInternet.WaitingFor = 0
                End If
            End If
            If k(0) = "OFFP" Then
                glInternet.Offense = k(1)
                ParseOffPlay(glInternet.Offense)
                ' Only the last 12 characters of the play string are checked. If an imbalance is
                ' found, Return ends the whole sub, so any later messages in the same batch are
                ' not handled.
                If fInternetImbalance(Right(k(1), 12)) > 0 Then Return
                ' When fWhatToShow returns 0, the host snaps at once. The guest snaps only when PF
                ' arrives.
                Dim lShow As Integer = fWhatToShow()
                If lShow = 1 Then
                    SetSDCB() : ShowTeam(glGame(glGlobal.RTSGame).Poss, True, True) : ShowDefense()
                ElseIf lShow = 2 Then
                    glInternet.Punt = True : ShowTeam(glGame(glGlobal.RTSGame).Poss, False, False)
                Else
                    Snap()
                End If
            End If
            If k(0) = "CW" Then
                glInternet.ClientClockwatch = Val(k(1))
                If glInternet.WaitingFor = 9 Then
                    ' In a single-line If, every statement after Then belongs to the If, so both
                    ' calls run only when the host's own clock choice is not -1.
                    If Not glInternet.ServerClockwatch = -1 Then InternetCWDecision() : CWDecision(glInternet.CWDecision)
                End If
            End If
            ' If WaitingFor is not yet 7, the guest's choice is saved in PenString with a "$PEN$"
            ' prefix so it can be used once that point is reached. The host takes the choice from
            ' the last character of k(1) and empties the Random1 list.
            If k(0) = "PEN" Then
                If glInternet.WaitingFor = 7 Then 'If they've already reached the decision point
                    glInternet.Penalty = Val(Right(k(1), 1))
                    ReDim glInternet.Random1(0)
                    glInternet.RandomNo1 = 0
                    PenaltyDecision(Val(Right(k(1), 1)))
                Else
                    glGame(glGlobal.RTSGame).Play.PenString = "$PEN$" & k(1)
                End If
            End If
            ' Each side sets its partner's huddle flag when the partner's HUDDLE message arrives.
            ' Whichever side is second to have both flags set moves on to the next play, with
            ' WaitingFor set to 5.
            If k(0) = "HUDDLE" Then
                glInternet.WaitingFor = 0
                glInternet.ClientHuddle = True
                If glInternet.ServerHuddle = True Then glInternet.WaitingFor = 5 : SetForNextPlay()
            End If
            ' Unlike OFFP, this message has nothing to show first. It goes straight to the snap
            ' unless an imbalance ends the sub.
            If k(0) = "DEFP" Then
                ParseDefPlay(k(1))
                If fInternetImbalance(Right(k(1), 12)) > 0 Then Return
                Snap()
            End If
        Next
    End Sub

    ''' <summary>
    ''' This is the guest's side of the protocol. Tags are read in the same way as in
    ''' InternetServerData, but the host's random numbers arrive in PF, CF and PEN and fill Random1,
    ''' so both sides work from the same list.
    ''' </summary>
    Public Sub InternetClientData(ByVal Data As String)
        Dim dData() As String = Split(Right(Data, Len(Data) - 1), "#")
        For kk As Integer = 0 To UBound(dData)
            'Display stuff to RN...
            IRNNew("Received:- " & dData(kk))
            Dim k() As String = Split(dData(kk), ":")
            If k(0) = "CHAT" Then AddToChat(k(1)) 'Allow chats to come through...
            If k(0) = "ERROR" Then ClientToError(k(1))
            If k(0) = "IMBALANCE" Then Imbalance(k(1))
            If k(0) = "WC" Then
                glInternet.ServercName = k(1)
                glInternet.ServersName = k(2)
                AddToChat("Coach " & glInternet.ServersName & " welcomes you")
            End If
            If k(0) = "FILE" Then
                If k(1) = "SENDINGFTP" Then
                    ShowDisplayMessage("FILE TRANSFER", "Host is sending game file", _
                                       "When received, you will be taken to the game screen")
                    DimScreen()
                End If
                ' For example, "LENGTH52311" gives lLength 52311. The loop below keeps DoEvents
                ' running until internet.zip exists and is exactly that many bytes long, so a
                ' half-written file is never loaded.
                If Left(k(1), 6) = "LENGTH" Then
                    Dim lLength As Integer = Val(Right(k(1), Len(k(1)) - 6))
                    ShowDisplayMessage("FILE TRANSFER", "Host is sending game file", _
                                       "When received, you will be taken to the game screen")
                    DimScreen()
                    ' This request sets off the host's FILE branch, which sends the zip.
                    SendMessage("FILE:GIVETOME", False)
                    Dim lDone As Boolean
                    Do
                        DoEvents()
                        lDone = IO.File.Exists(glUserPath & "internet.zip")
                        If lDone Then
                            Dim f As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(glUserPath & "internet.zip")
                            If Not f.Length = lLength Then lDone = False
                        End If

                    Loop Until lDone = True
                    ReceiveInternetGame()
                End If
                ' For example, "SENTgame.zip" passes "game.zip" to DownloadFile.
                If Left(k(1), 4) = "SENT" Then
                    DownloadFile(Right(k(1), Len(k(1)) - 4))

                End If
            End If

            If k(0) = "OVER" Then
                RooMessage("DISCONNECTION", "Coach " & glInternet.ServersName & " has disconnected", "", 2, True)
                Disconnect()
            End If

            ' k(1) is read as three two-character numbers: "031207" gives KORec(1) 3, KORec(2) 12
            ' and KOReceiver 7.
            If k(0) = "KOR" Then 'Sent straight away for visitors...
                'Notification following kick
                glGame(glGlobal.RTSGame).Play.KORec(1) = Val(Left(k(1), 2))
                glGame(glGlobal.RTSGame).Play.KORec(2) = Val(Mid(k(1), 3, 2))
                glGame(glGlobal.RTSGame).Play.KOReceiver = Val(Right(k(1), 2))
                If glInternet.KickoffTry Then ShowTeam(glGame(glGlobal.RTSGame).Poss, False, False) 'Show the kickoff team
            End If

            If k(0) = "TOSS" Then StartToss()
            If k(0) = "TOSS1" Then InternetToss1(Val(k(1)))
            If k(0) = "TOSS2" Then InternetToss2(Val(k(1)))
            ' The guest enters the game here only if it has already loaded the file and set
            ' ClientHuddle. Otherwise ReceiveInternetGame enters the game when it finishes.
            If k(0) = "SCREEN" Then
                If k(1) = "STADIUM" Then glInternet.ServerHuddle = True
                If glInternet.ServerHuddle And glInternet.ClientHuddle Then InternetToGame()
            End If
            If k(0) = "KO" Then
                If glInternet.AmIServer = True Then
                    glInternet.WaitingFor = 0
                    glSeasonW.bdr_toss.Visibility = Windows.Visibility.Hidden
                    glSeasonW.cnv_field.Visibility = Windows.Visibility.Visible
                    glSeasonW.cnv_field.Refresh()
                    glSeasonW.bdr_toss.Refresh()
                    ActuallyKickoff(Val(k(1)))
                Else 'Make sure Client knows the kickoff type!
                    glGame(glGlobal.RTSGame).KoType = Val(k(1))
                    glInternet.WaitingFor = 0
                End If
            End If

            If k(0) = "OFFP" Then
                glInternet.Offense = k(1)
                ParseOffPlay(k(1))
                Dim lShow As Integer = fWhatToShow()
                If lShow = 1 Then
                    SetSDCB() : ShowTeam(glGame(glGlobal.RTSGame).Poss, True, True) : ShowDefense()
                ElseIf lShow = 2 Then
                    glInternet.Punt = True : ShowTeam(glGame(glGlobal.RTSGame).Poss, False, False)
                End If
            End If
            ' On CLOSE the wording depends on AllOver. The guest is then returned to the title
            ' screen, its window title is set from its registration state, and its online game
            ' state is cleared.
            If k(0) = "GAME" Then
                If k(1) = "CLOSE" Then
                    If Not glGame(glGlobal.RTSGame).AllOver Then
                        RooMessage("GAME SAVED", "Coach " & glInternet.ServersName & " has saved the game.", "You will now be returned to the main screen.", 2, True)
                    Else : RooMessage("GAME FINISHED", "You will now be returned to the main screen.", "", 2, True)
                    End If

                    LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)
                    If glRegister.Registered Then glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)" Else If glRegister.Demo Then glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)" Else glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"
                    SetUpMainScreen()
                    ClearInternetGameStuff()
                End If
            End If

            ' k(1) is a "*" list whose first item is a count. For example, "3*12*7*40" fills
            ' Random1(1) to Random1(3) with 12, 7 and 40 and resets RandomNo1 to 0. Taking
            ' Math.Min of the count and UBound stops the loop at the last value given, even if the
            ' count is larger.
            If k(0) = "PF" Then
                Dim ks() As String = Split(k(1), "*")
                glInternet.RandomNo1 = 0
                ReDim glInternet.Random1(0 To UBound(ks))
                For lNum As Double = 1 To Math.Min(Val(ks(0)), UBound(ks))
                    glInternet.Random1(lNum) = Val(ks(lNum))
                Next
                ' A KoType other than 0 means a KO message has already been handled, so the
                ' kickoff the guest postponed there runs now, with the same random numbers as the
                ' host.
                If glGame(glGlobal.RTSGame).Play.ThisPlay = 6 And Not glGame(glGlobal.RTSGame).KoType = 0 Then
                    glSeasonW.bdr_toss.Visibility = Windows.Visibility.Hidden
                    glSeasonW.cnv_field.Visibility = Windows.Visibility.Visible
                    glSeasonW.cnv_field.Refresh()
                    glSeasonW.bdr_toss.Refresh()
                    MakeSureNoPreview()
                    ActuallyKickoff(glGame(glGlobal.RTSGame).KoType)
                Else
                    If glInternet.WaitingFor = 9 Then
                        InternetCWDecision()
                    Else
                        ' This is where the guest snaps after an OFFP message that showed nothing.
                        ' When fWhatToShow returns 0, the team is shown first.
                        If fWhatToShow() = 0 Then ShowTeam(glGame(glGlobal.RTSGame).Poss, False, False)
                        Snap()
                    End If
                End If
            End If
            ' The list is read as in PF. The clock decision is then made from the host's numbers.
            If k(0) = "CF" Then
                Dim ks() As String = Split(k(1), "*")
                glInternet.RandomNo1 = 0
                ReDim glInternet.Random1(0 To UBound(ks))
                For lNum As Double = 1 To Math.Min(Val(ks(0)), UBound(ks))
                    glInternet.Random1(lNum) = Val(ks(lNum))
                Next
                InternetCWDecision()
                CWDecision(glInternet.CWDecision)
            End If

            If k(0) = "CW" Then
                glInternet.ServerClockwatch = Val(k(1))
                If glInternet.WaitingFor = 9 Then
                    ' Without the host's random numbers, the guest decides only when both clock
                    ' choices are 4. In every other case it waits for CF.
                    If glInternet.ClientClockwatch = 4 And glInternet.ServerClockwatch = 4 Then
                        InternetCWDecision()
                        CWDecision(glInternet.CWDecision)
                    End If
                End If
            End If
            If k(0) = "PEN" Then
                If glInternet.WaitingFor = 7 Then 'If they've already reached the decision point
                    ' The random numbers come in k(3), laid out as in PF. Unlike the host, the
                    ' guest takes the penalty choice from the first character of k(1).
                    Dim lPR() As String = Split(k(3), "*")
                    glInternet.RandomNo1 = 0
                    ReDim glInternet.Random1(0 To UBound(lPR))
                    For lNum As Double = 1 To Math.Min(Val(lPR(0)), UBound(lPR))
                        glInternet.Random1(lNum) = Val(lPR(lNum))
                    Next
                    PenaltyDecision(Val(Mid(k(1), 1, 1)))
                Else
                    glGame(glGlobal.RTSGame).Play.PenString = "$PEN$" & k(1)
                End If
            End If

            If k(0) = "DEFP" Then
                ParseDefPlay(k(1))
            End If
            If k(0) = "HUDDLE" Then
                glInternet.WaitingFor = 0
                glInternet.ServerHuddle = True
                If glInternet.ClientHuddle = True Then glInternet.WaitingFor = 5 : SetForNextPlay()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns 0 for the normal view, 1 for the SDCB view and 2 for the punt team view. Any
    ''' ThisPlay other than 5, 6, 7, 8, 13 or 15 gives 1. For 5 or 13 the result is 2 with PROptions
    ''' on; with PROptions off the result is 0 and PuntReturn is set to 0 as a side effect of the
    ''' call. A pooch punt on play 5 overrides both and gives 1. For example, ThisPlay 5 with
    ''' PROptions on and PoochPunt set returns 1.
    ''' </summary>
    Public Function fWhatToShow() As Integer
        Dim iShow As Integer = 0 'The normal thing
        With glGame(glGlobal.RTSGame)
            If Not .Play.ThisPlay = 6 And Not .Play.ThisPlay = 5 And Not .Play.ThisPlay = 7 And Not .Play.ThisPlay = 8 And Not .Play.ThisPlay = 13 And Not .Play.ThisPlay = 15 Then iShow = 1 'What should we be showing... 1 = SDCB
            If (.Play.ThisPlay = 13 Or .Play.ThisPlay = 5) And glGlobalOpt.PROptions Then iShow = 2 'Special offset punt team running on the field (in PROptions)
            If (.Play.ThisPlay = 13 Or .Play.ThisPlay = 5) And Not glGlobalOpt.PROptions Then .Play.PuntReturn = 0 'If none, no return, regardless of what they call it in the huddle!
            If .Play.ThisPlay = 5 And .PoochPunt Then iShow = 1
        End With
        Return iShow
    End Function

    ''' <summary>
    ''' Guest: loads the game the host sent in Internet.zip (see SendInternetGame). The season must
    ''' be here and registered; an exhibition comes inside the file. The host's global options stand
    ''' in for the guest's own until it disconnects. The host is then told the guest is at the
    ''' stadium, and the game starts once the host is there too.
    ''' </summary>
    Public Sub ReceiveInternetGame()
        Dim sZip As String = glUserPath & "internet.zip"
        Dim sDir As String = glUserPath & "InternetReceive\"
        ' Emptying the folder first keeps files from an earlier game from mixing with this one.
        If IO.Directory.Exists(sDir) Then IO.Directory.Delete(sDir, True)
        Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(sZip)
            zip.ExtractAll(sDir, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
        End Using
        ' Gone before the next game, whose file is waited for under the same name.
        KillFile(sZip)

        Dim hdr As New c_InternetHeader
        DeSerializexml(hdr, sDir & "header.xml")
        ' hdr.Year names a season folder: none of the characters IsInvalidDir refuses in season
        ' names, and not "." or "..".
        If IsInvalidDir(hdr.Year) Or Replace(hdr.Year, ".", "") = "" Then Internet_NoSeason() : Exit Sub
        glUserOpt.College = hdr.College
        glGlobal.Year = hdr.Year
        Dim sSeason As String = glUserPath & fSeasonDir() & "\" & hdr.Year
        ' An exhibition's season folder is copied out of the file over any local copy. For any
        ' other game, the season must already exist on this machine.
        If hdr.Exhibition Then My.Computer.FileSystem.CopyDirectory(sDir & "season", sSeason, True)
        If Not IO.Directory.Exists(sSeason) Then Internet_NoSeason() : Exit Sub
        LoadSaveSeason(True, False)
        If Not fRegisteredSeasonNew() Then Internet_Unregistered() : Exit Sub
        LSBinary(glGlobalOpt, sDir & "GlobalOptions.dat", True)
        LoadTime(glSeasonRules.SlowTime)

        glSeasonOpt.NextGame = hdr.GameID
        glGlobal.RTSGame = 0
        ' NewGame runs first so that the host's saved game and ga state loaded next replace the
        ' fresh ones in slot 0.
        NewGame(True)
        LSBinary(glGame(0), sDir & "game.sav", True)
        LSBinary(glGA(0), sDir & "ga.sav", True)
        glScheduleDB(hdr.GameID).Weather = hdr.Weather

        glInternet.ClientTeam = hdr.ClientTeam
        ' The two teams are 0 and 1, so a ClientTeam of 0 makes the host team 1.
        glInternet.ServerTeam = 1 - hdr.ClientTeam
        glInternet.bSave = hdr.bSave
        ' The coaches' names, as the host sets them when the guest reaches the stadium.
        With glGame(0).Internet
            .cName(glInternet.ServerTeam) = glInternet.ServercName
            .sName(glInternet.ServerTeam) = glInternet.ServersName
            .cName(glInternet.ClientTeam) = glInternet.ClientcName
            .sName(glInternet.ClientTeam) = glInternet.ClientsName
            .Internet = True
        End With

        CloseDisplayMessage()
        StopSATIntroSound()
        ' The flag is set before SCREEN:STADIUM is sent. The host starts its game as soon as that
        ' message arrives, and the guest starts here only if the host's SCREEN message has already
        ' come in.
        glInternet.ClientHuddle = True
        SendMessage("SCREEN:STADIUM", False)
        If glInternet.ServerHuddle Then InternetToGame()
    End Sub

    ''' <summary>
    ''' Guest, Plan A: the host put the game file sName on the league web site (season option
    ''' WebSite). It is fetched to internet.zip and loaded; if it can't be fetched, the guest asks
    ''' for it over the link instead, as Plan B does.
    ''' </summary>
    Public Sub DownloadFile(ByVal sName As String)
        Dim sZip As String = glUserPath & "internet.zip"
        Try
            Using wc As New Net.WebClient
                ' The download goes to a ".part" name and is moved into place only when it is
                ' complete, so internet.zip never exists half-written. KillFile clears any old zip
                ' first, because File.Move does not overwrite.
                wc.DownloadFile(fWebSiteURL() & sName, sZip & ".part")
            End Using
            KillFile(sZip)
            IO.File.Move(sZip & ".part", sZip)
        Catch
            SendMessage("FILE:GIVETOME", False)
            Do
                DoEvents()
            Loop Until IO.File.Exists(sZip)
        End Try
        ReceiveInternetGame()
    End Sub

    ''' <summary>
    ''' The other coach's coin call (TOSS1: 1 heads, 2 tails) and the toss winner's choice (TOSS2:
    ''' 1 kick, 2 receive) are played here as the toss buttons play them, without sending them back.
    ''' </summary>
    Public Sub InternetToss1(ByVal iCall As Integer)
        TossCall(iCall)
    End Sub

    Public Sub InternetToss2(ByVal iChoice As Integer)
        TossChoose(iChoice)
    End Sub

End Module
