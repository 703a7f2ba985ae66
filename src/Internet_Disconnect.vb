' Ends an online link between host and guest and recovers from sync and setup errors. Most
' routines share one recovery sequence. It resets the cursor, shows a RooMessage, restores the
' title-screen background and rebuilds the window title from the registration state. It then
' returns to the season menu or the main screen, and ClearInternetGameStuff resets the per-game
' glInternet fields. fInternetImbalance checks a fixed-width state string against the local game.
' Disconnect and ConnLost also dispose the connection objects and stop gltmr_Internet, which
' drives Internet_Tick.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Module Internet_Disconnect
    Public Sub Disconnect()
        ' The AmIClient and AmIServer checks read the current glInternet, so disposal must happen
        ' before glInternet is replaced below.
        If glInternet.AmIClient = True Then
            _TheClient.Dispose()
            LoadGlobalOptions()
        End If
        _ServerOrClient.Dispose()
        DisposeAll(_ServerOrClient)

        ' Once the timer stops, Internet_Tick no longer polls messages or link loss against the
        ' state being torn down.
        gltmr_Internet.Stop()
        If glInternet.AmIServer = True Then
            ' Only a server on menu 1 goes down this path. It clears the menu indices and runs
            ' LoadSaveSeason(False, False) under a wait cursor, then builds the fresh link object.
            If glGlobal.Menu = 1 Then
                glGlobal.Menu = 0
                glGlobal.TeamMenu = 0
                Mouse.OverrideCursor = Cursors.Wait
                LoadSaveSeason(False, False)
                glInternet = New c_Internet
                SetUpMainScreen()
                Mouse.OverrideCursor = Nothing
            Else
                glInternet = New c_Internet
                SetUpMainScreen()
            End If
        Else
            glInternet = New c_Internet
            SetUpMainScreen()
        End If
    End Sub

    ''' <summary>
    ''' sData holds four 3-character fields, each parsed with Val: seconds (1-3), down (4-6), to go
    ''' (7-9) and yard line (10-12). Every mismatch overwrites the code, so the last field that
    ''' differs decides it. Example: "120001010035" against local seconds 118, down 1, to go 10 and
    ''' yard 35 gives 1. If the yard line also differed, it would give 4. A return of 0 means the
    ''' two games agree.
    ''' </summary>
    Public Function fInternetImbalance(sData As String) As Integer
        fInternetImbalance = 0
        If Val(Mid(sData, 1, 3)) <> glGame(glGlobal.RTSGame).Seconds Then
            fInternetImbalance = 1
        End If
        If Not Val(Mid(sData, 4, 3)) = glGame(glGlobal.RTSGame).Down Then
            fInternetImbalance = 2
        End If
        If Not Val(Mid(sData, 7, 3)) = glGame(glGlobal.RTSGame).ToGo Then
            fInternetImbalance = 3
        End If
        If Not Val(Mid(sData, 10, 3)) = glGame(glGlobal.RTSGame).YardLine Then
            fInternetImbalance = 4
        End If
        ' When there is a mismatch, the field name is sent to the peer as IMBALANCE:<field>. The
        ' user is then told, an error file is uploaded, and the season menu is restored. Per-game
        ' link state is cleared.
        If fInternetImbalance > 0 Then
            Dim sWhere As String = ""
            Select Case fInternetImbalance
                Case 1
                    sWhere = "Timing"
                Case 2
                    sWhere = "Down"
                Case 3
                    sWhere = "Distance to go"
                Case 4
                    sWhere = "Yard Line"
            End Select
            Mouse.OverrideCursor = Nothing
            SendMessage("IMBALANCE:" & sWhere, False)

            RooMessage("GAME IMBALANCE", sWhere, "You will be returned to the season screen, and need to resume the game", 2, True)
            LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)
            Upload_Error_File()
            If glRegister.Registered = True Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)"
            ElseIf glRegister.Demo = True Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)"
            Else
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"
            End If
            SetSeasonMenu(1)
            ClearInternetGameStuff()

        End If
        Return fInternetImbalance
    End Function

    ''' <summary>
    ''' Shows the imbalance text sText. The screen is reset only while the stadium panel is visible,
    ''' but the per-game state is always cleared.
    ''' </summary>
    Public Sub Imbalance(sText As String)
        Mouse.OverrideCursor = Nothing
        CloseDisplayMessage()
        RooMessage("GAME IMBALANCE", sText, "You will be returned to the main screen, and the host needs to resume the game", 2, True)
        If glSeasonW.dp_stadium.Visibility = Visibility.Visible Then
            LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)
            If glRegister.Registered = True Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)"
            ElseIf glRegister.Demo = True Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)"
            Else
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"
            End If
            SetSeasonMenu(1)
        End If
        ClearInternetGameStuff()
    End Sub

    ''' <summary>
    ''' Resets only per-game handshake fields. Connection identity such as AmIServer and the coach
    ''' names is left alone, unlike New c_Internet. The clockwatch fields go to -1, not 0.
    ''' </summary>
    Public Sub ClearInternetGameStuff()
        With glInternet
            .bSave = False
            .ClientClockwatch = -1
            .ServerClockwatch = -1
            .ClientHuddle = False

            .ClientTeam = 0
            .CWDecision = 0
            .InHuddle = False
            .KickoffTry = False
            .NeedClockwatch = False
            .Punt = False
            .ServerClockwatch = -1
            .ServerHuddle = False
            .WaitingFor = 0
        End With
    End Sub

    ''' <summary>
    ''' NOSEASON and VERSION are matched exactly, and any other code is treated as an unregistered
    ''' season. VERSION exits early, skipping the screen reset and ClearInternetGameStuff.
    ''' </summary>
    Public Sub ClientToError(sError As String)
        Mouse.OverrideCursor = Nothing
        CloseDisplayMessage()
        If sError = "NOSEASON" Then
            RooMessage("SEASON NOT AVAILABLE", "This season is not available on the client's computer.", "", 2, True)
        ElseIf sError = "VERSION" Then
            RooMessage("VERSIONS DO NOT MATCH", "Please Ensure that both computers are running the same version.", "", 2, True)
            Exit Sub
        Else
            RooMessage("SEASON NOT REGISTERED", "This season is not registered on the client's computer.", "", 2, True)
        End If
        If glSeasonW.dp_stadium.Visibility = Visibility.Visible Then
            LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)
            If glRegister.Registered = True Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)"
            ElseIf glRegister.Demo = True Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)"
            Else
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"
            End If
            SetUpMainScreen()
        End If
        ClearInternetGameStuff()
    End Sub

    ''' <summary>
    ''' Same code mapping as ClientToError. This one leaves the cursor alone and returns to the
    ''' season menu (SetSeasonMenu) rather than SetUpMainScreen.
    ''' </summary>
    Public Sub ServerToError(sError As String)
        CloseDisplayMessage()
        If sError = "NOSEASON" Then
            RooMessage("SEASON NOT AVAILABLE", "This season is not available on the client's computer.", "", 2, True)
        ElseIf sError = "VERSION" Then
            RooMessage("VERSIONS DO NOT MATCH", "Please Ensure that both computers are running the same version.", "", 2, True)
            Exit Sub
        Else
            RooMessage("SEASON NOT REGISTERED", "This season is not registered on the client's computer.", "", 2, True)
        End If
        If glSeasonW.dp_stadium.Visibility = Visibility.Visible Then
            LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)
            If glRegister.Registered = True Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)"
            ElseIf glRegister.Demo = True Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)"
            Else
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"
            End If
            SetSeasonMenu(1)
        End If
        ClearInternetGameStuff()
    End Sub


    ''' <summary>
    ''' True only when sVC exactly equals the local application version string. A differently
    ''' formatted but equal version still fails.
    ''' </summary>
    Public Function Internet_VersionCheck(sVC As String) As Boolean
        Internet_VersionCheck = True
        Internet_VersionCheck = (sVC = My.Application.Info.Version.ToString)
    End Function

    ''' <summary>
    ''' Sends ERROR:NOSEASON to the peer before showing anything locally. Unlike the error handlers,
    ''' it always resets the screen, whatever the stadium panel's visibility.
    ''' </summary>
    Public Sub Internet_NoSeason()
        Mouse.OverrideCursor = Nothing
        SendMessage("ERROR:NOSEASON", False)
        CloseDisplayMessage()
        RooMessage("SEASON NOT AVAILABLE", "This season is not available on your Computer.", "You will both be returned to the main screen", 2, True)
        LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)
        If glRegister.Registered = True Then
            glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)"
        ElseIf glRegister.Demo = True Then
            glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)"
        Else
            glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"
        End If
        SetUpMainScreen()

        ClearInternetGameStuff()

    End Sub

    ''' <summary>
    ''' Sends ERROR:NOREGISTER. Because that code is neither NOSEASON nor VERSION, ClientToError and
    ''' ServerToError handle it in their unregistered branch.
    ''' </summary>
    Public Sub Internet_Unregistered()
        Mouse.OverrideCursor = Nothing
        SendMessage("ERROR:NOREGISTER", False)
        CloseDisplayMessage()
        RooMessage("UNREGISTERED SEASON", "This season is not registered on your computer.", "You will both be returned to the main screen", 2, True)
        LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)
        If glRegister.Registered = True Then
            glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)"
        ElseIf glRegister.Demo = True Then
            glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)"
        Else
            glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"
        End If
        SetUpMainScreen()

        ClearInternetGameStuff()

    End Sub

    Public Sub ConnLost(Optional bDeliberate As Boolean = False)
        Mouse.OverrideCursor = Nothing
        ' Read before glInternet is replaced, because the fresh object is used afterwards and the
        ' client disposal at the end depends on the old role.
        Dim bWasClient As Boolean = glInternet.AmIClient
        If glInternet.AmIServer = True Then
            RooMessage("INTERNET DISCONNECTION", "Unable to contact Coach " & glInternet.ClientsName, "", 2, True)
            glInternet = New c_Internet
            ' The server resets the screen only if the stadium is showing. The client always
            ' returns to the main screen and reloads the global options.
            If glSeasonW.dp_stadium.Visibility = Visibility.Visible Then
                LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)
                If glRegister.Registered = True Then
                    glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)"
                ElseIf glRegister.Demo = True Then
                    glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)"
                Else
                    glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"
                End If
                SetSeasonMenu(1)
            End If

        Else
            RooMessage("INTERNET DISCONNECTION", "Unable to contact Coach " & glInternet.ServersName, "", 2, True)
            glInternet = New c_Internet
            LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)
            If glRegister.Registered = True Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)"
            ElseIf glRegister.Demo = True Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)"
            Else
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"
            End If
            LoadGlobalOptions()
            SetUpMainScreen()
        End If
        ' Cleanup runs after the user has seen the message. It clears the game fields, disposes
        ' the client and connection objects, and then stops the polling timer.
        ClearInternetGameStuff()
        If bWasClient = True Then _TheClient.Dispose()
        _ServerOrClient.Dispose()
        DisposeAll(_ServerOrClient)

        gltmr_Internet.Stop()
    End Sub

End Module
