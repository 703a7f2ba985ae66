Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' The coin toss panel (bdr_toss / g_toss) shown over the field while NeedToss is set. The
''' visitors (team 0) call the coin, the winner picks kick or receive, and Start hands the game
''' to the kickoff. The winner is the Toss drawn when the game was set up (a fresh one in
''' overtime), so the coin shown always agrees with it. Over the Internet each step is sent as
''' TOSS1 (the call), TOSS2 (the choice) and TOSS (start).
''' </summary>
Module Stadium_Toss
    ' mCall: 0 not yet called, 1 heads, 2 tails. mChoice: 0 not yet chosen, 1 kick, 2 receive.
    Dim mCall As Integer
    Dim mChoice As Integer
    Dim mWinner As Integer
    Dim mEditWeather As Boolean

    Public Sub ShowToss()
        With glGame(glGlobal.RTSGame)
            mCall = 0
            mChoice = 0
            mEditWeather = False
            mWinner = .Toss
            ' The second half has no new toss: the loser of the opening one has the choice, which
            ' also puts the teams at the other ends (TossChoose).
            If glGA(glGlobal.RTSGame).Quarter = Q3 Then mWinner = 1 - .Toss : mCall = -1
            ' Overtime gets its own toss; the opening one was drawn with the game. Over the internet
            ' the host drew it with the game as well (SendInternetGame), so both copies agree.
            If glGA(glGlobal.RTSGame).Quarter > Q4 Then
                If glInternet.Connected Then mWinner = glGA(glGlobal.RTSGame).OTToss Else mWinner = CInt(fRand(2, 0)) - 1
                glGA(glGlobal.RTSGame).OTToss = mWinner
            End If
        End With
        HideTable()
        glSeasonW.cnv_field.Visibility = Visibility.Hidden
        glSeasonW.bdr_toss.Visibility = Visibility.Visible
        ' An AI team with the second-half choice receives at once, as in TossCall.
        If mCall = -1 And glGame(glGlobal.RTSGame).Teams(mWinner).AIToss Then TossChoose(2) Else DrawToss()
    End Sub

    ''' <summary>
    ''' Rebuilds g_toss for the current step: title, teams, weather, the step's message and its
    ''' buttons, then Edit Weather and Cancel at the foot.
    ''' </summary>
    Sub DrawToss()
        Dim g As Grid = glSeasonW.g_toss
        Dim w As Integer = CInt(glSeasonW.ActualWidth / 12)
        Dim s As String = ""
        SetGrid(g, 6, 1, 0, "1")
        With glGame(glGlobal.RTSGame)
            glSeasonW.bdr_toss.Background = New SolidColorBrush(glSkin.Back_D)
            glSeasonW.bdr_toss.Background.Opacity = glUserOpt.Stadium_Opacity
            If glGA(glGlobal.RTSGame).Quarter > Q4 Then s = "OVERTIME COIN TOSS" Else s = "COIN TOSS"
            AddGridTB(g, s, New SolidColorBrush(glSkin.High), 0, 0, "CB", 24)
            AddGridTB(g, fGetTossTeam(0) & " at " & fGetTossTeam(1), glGlobal.fBrush, 1, 0, "CW", 18)
            If glSeasonOpt.Weather Then
                With fGetGameWeather(0)
                    s = GetTossWindDes()
                    If Not .Dome Then s &= ", " & Format(.Temp, "") & " degrees"
                    If .sNoW > 1 Then s &= ", snow" Else If .Rain > 1 Then s &= ", rain"
                    If .Dome Then s = "Indoors"
                End With
                AddGridTB(g, s, glGlobal.fBrush, 2, 0, "CIW", 16)
            End If

            Dim stk As New StackPanel
            stk.Orientation = Orientation.Horizontal
            stk.HorizontalAlignment = HorizontalAlignment.Center
            Grid.SetRow(stk, 4)
            g.Children.Add(stk)

            If mEditWeather Then
                DrawWeatherEdit(g)
            ElseIf mCall = 0 Then
                s = fGetTossTeam(0) & " to call the toss"
                If .Teams(0).AIToss Then
                    stk.Children.Add(AddButton("AI Toss", "0", 29, 0, 0, True, False, False, False, 1, 0, w))
                ElseIf AmIInternetTeam(0) Then
                    stk.Children.Add(AddButton("Heads", "1", 14, 0, 0, True, False, False, False, 1, 0, w))
                    stk.Children.Add(AddButton("Tails", "2", 14, 0, 0, True, False, False, False, 1, 0, w))
                Else
                    s &= " (waiting)"
                End If
            ElseIf mChoice = 0 Then
                s = fGetTossResult() & fGetTossTeam(mWinner) & " wins the toss"
                If mCall = -1 Then s = fGetTossTeam(mWinner) & " has the second-half choice"
                If AmIInternetTeam(mWinner) Then
                    stk.Children.Add(AddButton("Receive", "2", 15, 0, 0, True, False, False, False, 1, 0, w))
                    stk.Children.Add(AddButton("Kick", "1", 15, 0, 0, True, False, False, False, 1, 0, w))
                Else
                    s &= " (waiting)"
                End If
            Else
                s = fGetTossResult() & fGetTossTeam(mWinner)
                If mChoice = 2 Then s &= " elects to receive. " Else s &= " elects to kick. "
                s &= fGetTossTeam(.KickOff) & " will kick off"
                ' Online only the winner's copy starts, so TOSS is sent once.
                If AmIInternetTeam(mWinner) Then stk.Children.Add(AddButton("Start", "0", 30, 0, 0, True, True, False, False, 1, 0, w))
            End If
            If Not mEditWeather Then AddGridTB(g, s, New SolidColorBrush(glSkin.High), 3, 0, "CWM", 18)

            ' Weather and cancelling belong to a local game that has not started.
            If Not mEditWeather And Not glInternet.Connected And Not .Started And glGA(glGlobal.RTSGame).Quarter = Q1 And mChoice = 0 Then
                Dim stk2 As New StackPanel
                stk2.Orientation = Orientation.Horizontal
                stk2.HorizontalAlignment = HorizontalAlignment.Center
                Grid.SetRow(stk2, 5)
                g.Children.Add(stk2)
                If glSeasonOpt.Weather Then stk2.Children.Add(AddButton("Edit Weather", "0", 31, 0, 0, True, False, False, False, 1, 0, w))
                If Not glRTS.InProgress Then stk2.Children.Add(AddButton("Cancel Game", "0", 34, 0, 0, True, False, False, False, 1, 0, w, 1, False, True))
            End If
        End With
        glSeasonW.bdr_toss.Refresh()
    End Sub

    Function fGetTossTeam(ByVal iT As Integer) As String
        Return fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(iT))
    End Function

    ''' <summary>
    ''' The call and the face that landed; none in the second half (mCall -1).
    ''' </summary>
    Function fGetTossResult() As String
        If mCall = -1 Then Return ""
        Return fGetTossTeam(0) & " calls " & fGetCoin(mCall) & ". It's " & fGetCoin(fGetCoinFace()) & ". "
    End Function

    Function fGetCoin(ByVal iFace As Integer) As String
        If iFace = 1 Then Return "Heads"
        Return "Tails"
    End Function

    ''' <summary>
    ''' The face that landed: the caller's call when the visitors won, the other face otherwise.
    ''' </summary>
    Function fGetCoinFace() As Integer
        If mWinner = 0 Then Return mCall
        Return 3 - mCall
    End Function

    ''' <summary>
    ''' The visitors' call, 1 heads or 2 tails, from this screen, the AI or the other copy.
    ''' </summary>
    Public Sub TossCall(ByVal iCall As Integer)
        mCall = iCall
        ' An AI winner chooses at once, as AIGame does: it receives.
        If glGame(glGlobal.RTSGame).Teams(mWinner).AIToss Then TossChoose(2) Else DrawToss()
    End Sub

    ''' <summary>
    ''' The winner's choice, 1 kick or 2 receive. Sets who kicks off and, as AIGame does, the
    ''' ends from the wind.
    ''' </summary>
    Public Sub TossChoose(ByVal iChoice As Integer)
        mChoice = iChoice
        With glGame(glGlobal.RTSGame)
            If glGA(glGlobal.RTSGame).Quarter > Q4 Then
                glGA(glGlobal.RTSGame).OTTossChoice = iChoice
            ElseIf mCall <> -1 Then ' the opening choice stays recorded
                glGA(glGlobal.RTSGame).TossChoice = iChoice
            End If
            If iChoice = 2 Then .KickOff = 1 - mWinner Else .KickOff = mWinner
            .Poss = .KickOff
            ' College overtime has no kickoff: the receiving side has the first series.
            If glUserOpt.College And glGA(glGlobal.RTSGame).OT Then .Poss = 1 - .KickOff
            Dim bLeft0 As Boolean
            Select Case fGetGameWeather(0).WindD
                Case 1 To 4 : bLeft0 = (mWinner = 1)
                Case Else : bLeft0 = (mWinner = 0)
            End Select
            .Left(0) = bLeft0
            .Left(1) = Not bLeft0
        End With
        DrawToss()
    End Sub

    Public Sub Toss_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim iCall As Integer = CInt(Val(CType(sender, FrameworkElement).Tag))
        If glInternet.Connected Then SendMessage("TOSS1:" & Format(iCall, ""), False)
        TossCall(iCall)
    End Sub

    Public Sub Toss2_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim iChoice As Integer = CInt(Val(CType(sender, FrameworkElement).Tag))
        If glInternet.Connected Then SendMessage("TOSS2:" & Format(iChoice, ""), False)
        TossChoose(iChoice)
    End Sub

    ''' <summary>
    ''' The AI visitors call the coin at random; an AI winner then chooses in TossCall.
    ''' </summary>
    Public Sub AIToss_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If mCall = 0 Then TossCall(CInt(fRand(2, 0)))
    End Sub

    Public Sub StartToss_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If glInternet.Connected Then SendMessage("TOSS", False)
        StartToss()
    End Sub

    ''' <summary>
    ''' Ends the toss: the panel goes, the field shows, the ball is spotted for the kickoff and
    ''' FallThrough brings up the first play.
    ''' </summary>
    Public Sub StartToss()
        glGame(glGlobal.RTSGame).NeedToss = False
        glSeasonW.bdr_toss.Visibility = Visibility.Hidden
        glSeasonW.cnv_field.Visibility = Visibility.Visible
        glSeasonW.cnv_field.Refresh()
        FinaliseToss()
        FallThrough(False)
    End Sub

    Public Sub EditWeather_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        mEditWeather = True
        DrawToss()
    End Sub

    Sub DrawWeatherEdit(ByVal g As Grid)
        Dim gw As New Grid
        Grid.SetRow(gw, 3)
        g.Children.Add(gw)
        SetGrid(gw, 6, 2, 0, "11")
        gw.HorizontalAlignment = HorizontalAlignment.Center
        With fGetGameWeather(0)
            Dim sLab() As String = Split("Temperature:Wind Speed:Wind Direction (1-8):Rain (0-7):Snow (0-7)", ":")
            Dim sVal() As Integer = { .Temp, .WindS, .WindD, .Rain, .sNoW}
            Dim sTag() As String = Split("TEMP:WINDS:WINDD:RAIN:SNOW", ":")
            For i As Integer = 0 To 4
                AddGridTB(gw, sLab(i), glGlobal.fBrush, i, 0, "R")
                AddGridTextBox(gw, Format(sVal(i), ""), CInt(glSeasonW.ActualWidth / 25), False, i, 1, 0, "", sTag(i))
            Next
        End With
        Dim stk As New StackPanel
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = HorizontalAlignment.Center
        Grid.SetRow(stk, 5)
        Grid.SetColumnSpan(stk, 2)
        gw.Children.Add(stk)
        stk.Children.Add(AddButton("Change", "0", 32, 0, 0, True, True, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 12)))
        stk.Children.Add(AddButton("Cancel", "0", 33, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 12)))
    End Sub

    ''' <summary>
    ''' Stores the edited weather on the schedule entry and reworks the game's weather effects from
    ''' it, the way the game set them up.
    ''' </summary>
    Public Sub EditWeather_Change(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim gw As Grid = Nothing
        For Each c As UIElement In glSeasonW.g_toss.Children
            If TypeOf c Is Grid Then gw = CType(c, Grid)
        Next
        If gw IsNot Nothing Then
            With fGetGameWeather(0)
                For Each c As UIElement In gw.Children
                    If TypeOf c Is TextBox Then
                        Dim tb As TextBox = CType(c, TextBox)
                        Dim v As Integer = CInt(Val(tb.Text))
                        Select Case tb.Tag
                            Case "TEMP" : .Temp = v
                            Case "WINDS" : .WindS = Math.Max(0, v)
                            Case "WINDD" : .WindD = Math.Min(8, Math.Max(1, v))
                            Case "RAIN" : .Rain = Math.Min(7, Math.Max(0, v))
                            Case "SNOW" : .sNoW = Math.Min(7, Math.Max(0, v))
                        End Select
                    End If
                Next
                .WetToday = (.Rain > 1 Or .sNoW > 1)
            End With
            With glGame(glGlobal.RTSGame)
                ' GetWeatherForecast takes the weather's RF change off again, so the change it made
                ' for the weather before the edit is given back first, mapped as it maps it.
                Dim fOld As Single = .Weather(2, 0) + .Weather(3, 0) / 3 + .Weather(4, 0) / 5
                RoundMe(fOld, 0)
                If Math.Abs(fOld) > 6 Then fOld = Math.Sign(fOld) * (6 + (Math.Abs(fOld) - 6) * 2)
                If Math.Abs(fOld) > 3 Then .Teams(0).RF += fOld : .Teams(1).RF += fOld
                .WeatherRun(0) = 0 : .WeatherRun(1) = 0
            End With
            GetWeatherForecast()
            With glGame(glGlobal.RTSGame)
                .WeatherR(0) = CSng(Math.Round(0.2 * (-.Weather(1, 3)) * .NoRatt(0) / 4 * 10, 0))
                .WeatherR(1) = CSng(Math.Round(0.2 * (-.Weather(1, 3)) * .NoRatt(1) / 4 * 10, 0))
                .NeedWeather = True
            End With
        End If
        mEditWeather = False
        DrawToss()
        DisplayScoreboard(False)
    End Sub

    Public Sub EditWeather_Cancel(ByVal sender As Object, ByVal e As RoutedEventArgs)
        mEditWeather = False
        DrawToss()
    End Sub

    ''' <summary>
    ''' Leaves the game before the toss without saving it, as Game_Save does for a preview: the
    ''' pre-game injuries are cleared and the season menu returns.
    ''' </summary>
    Public Sub Game_Cancel(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ClearGameInjuries()
        glSeasonW.bdr_toss.Visibility = Visibility.Hidden
        glGlobal.Preview = False
        glGlobal.Menu = 1
        ClearPCGrid(False)
        glGlobal.RTSGame = 0
        StopGameLoop()
        StopGameIntroSound()
        LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)
        glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString
        SetSeasonMenu(1)
    End Sub
End Module
