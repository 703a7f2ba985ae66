' Handles the play-calling screen for the game at glGame(glGlobal.RTSGame). Button and border Tag
' strings choose an option toggle, a specialist, or a play, and the result is written into the
' shared .Play record and per-possession arrays indexed by .Poss. PlayCall_Click clears the
' previous play with ResetPlay(True) and decodes the tag. It then goes to ShowPuntPlay, to the
' modal confirm dialog from ShowPlay (closed in PlayCall_Confirm), or straight to PlaySelected.
' PlaySelected sends the play to the peer or sets up the defense and calls Snap. Kickoffs, punts
' and punt returns have their own handlers, which hide their panel before snapping.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Engine_Playcall

     ' Formation Change - Play Options
    Private msg As New w_message

    ''' <summary>
    ''' Returns only the immediate visual parent, without walking further up the tree, and gives
    ''' Nothing when that parent is not a Visual. Handlers call it twice (sender to Border, Border
    ''' to StackPanel), so they rely on a Button inside a Border inside a StackPanel; any other
    ''' layout makes their CType casts throw.
    ''' </summary>
    Function FindAncestor(ByVal child As Visual) As Visual
        Dim parent As DependencyObject = VisualTreeHelper.GetParent(child)
        Return TryCast(parent, Visual)
    End Function
    ''' <summary>
    ''' Flips one offensive option named by the sender's Tag, then repaints every Border sibling in
    ''' the same StackPanel so each highlight matches the new game state.
    ''' </summary>
    Public Sub PlayCall_Options(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim bOn As Boolean


        ' Marks the routed event handled so it does not bubble to parent elements.
        e.Handled = True
        Dim sTag As String = CType(sender, FrameworkElement).Tag
        Dim bdr As Border = CType(FindAncestor(CType(sender, Visual)), Border)
        Dim sp As StackPanel = CType(FindAncestor(bdr), StackPanel)

        '' Load Game
        Dim bShowTeam As Boolean = False
        With glGame(glGlobal.RTSGame)

            Select Case sTag

                Case "Pass-In"
                    ' Pass-In and Pass-Out share the single Outside flag, so they are mutually
                    ' exclusive; the repaint loop shows Pass-In as on whenever Outside is False.
                    .Outside = False

                Case "Pass-Out"

                    .Outside = True

                Case "PA"

                    .PlayAction = Not .PlayAction

                Case "TE3"

                    ' Per-team arrays are indexed by .Poss, which takes the values 0 and 1 (the
                    ' other team is 1 - .Poss elsewhere), so this toggle affects only the team
                    ' with the ball.
                    .TE3(.Poss) = Not .TE3(.Poss)
                    bShowTeam = True

                Case "HU"

                    ' Turning hurry on or off always clears slow-down and the sHurry mode and
                    ' resets Outside, so at most one of the three tempo modes stays on.
                    .Hurry(.Poss) = Not .Hurry(.Poss)
                    .SlowDown(.Poss) = False
                    .sHurry(.Poss) = False
                    .Outside = False
                    bShowTeam = True

                Case "AIPUNT"
                    ' A MessageReturn of 2 is taken as declining, so nothing changes. Otherwise
                    ' AIOverRide gets 3 for a punt, 2 for a field goal or 1 for going for it. Exit
                    ' Sub skips the repaint loop because FallThrough takes over.
                    RooMessage("AI DECISION", "Force the AI to Punt?", "", 4, True)
                    If glGlobal.MessageReturn = 2 Then Exit Sub
                    .AIOverRide = 3
                    FallThrough(False)
                    Exit Sub

                Case "AIFG"
                    RooMessage("AI DECISION", "Force the AI to Kick a Field Goal?", "", 4, True)
                    If glGlobal.MessageReturn = 2 Then Exit Sub
                    .AIOverRide = 2
                    FallThrough(False)
                    Exit Sub

                Case "AIGFI"
                    RooMessage("AI DECISION", "Force the AI to go for it?", "", 4, True)
                    If glGlobal.MessageReturn = 2 Then Exit Sub
                    .AIOverRide = 1
                    FallThrough(False)
                    Exit Sub

                Case "SHU"
                    .sHurry(.Poss) = Not (.sHurry(.Poss))
                    ' Hurry mirrors sHurry, so this mode also switches plain hurry on or off.
                    .Hurry(.Poss) = .sHurry(.Poss)
                    .SlowDown(.Poss) = False
                    .Outside = False
                    ' Outside follows sHurry only late in a half: quarter 2 with 300 or fewer
                    ' seconds left, quarter 3 when the Hurry3 option is set, any time in quarter
                    ' 4, or quarter 5 with 300 or fewer seconds outside the playoffs. Example:
                    ' quarter 4 with 500 seconds left and SHU turned on sets Outside True; quarter
                    ' 2 with 500 seconds left leaves it False.
                    If (glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds <= 300) Or (glGA(glGlobal.RTSGame).Quarter = 3 And glGlobalOpt.Hurry3) Or (glGA(glGlobal.RTSGame).Quarter = 4) Or (glGA(glGlobal.RTSGame).Quarter = 5 And .Seconds <= 300 And Not (glSeasonOpt.Playoff)) Then .Outside = .sHurry(.Poss)
                    bShowTeam = True

                Case "SD"

                    .SlowDown(.Poss) = Not (.SlowDown(.Poss))
                    .Hurry(.Poss) = False
                    .sHurry(.Poss) = False
                    .Outside = False
                    bShowTeam = True

                Case "Pace+"
                    ' Pace holds -1, 0 or 1. Pace+ switches between 0 and 1, and any non-zero
                    ' value goes back to 0. Example: Pace -1 and Pace+ pressed gives 0, not 1.
                    If .Pace(.Poss) = 0 Then
                        .Pace(.Poss) = 1
                    Else
                        .Pace(.Poss) = 0
                    End If

                Case "Pace-"
                    ' Pace- mirrors Pace+: from 0 it goes to -1, and from 1 or -1 it returns to 0.
                    If .Pace(.Poss) = 0 Then
                        .Pace(.Poss) = -1
                    Else
                        .Pace(.Poss) = 0
                    End If

                Case "Opt-Q"

                    bShowTeam = True
                    ' OptionPlay holds 0 for none, 1 for Opt-Q and 2 for Opt-R. Pressing the
                    ' active button clears it, and pressing the other one switches straight
                    ' across.
                    If .OptionPlay = 1 Then
                        .OptionPlay = 0
                    Else
                        .OptionPlay = 1
                    End If


                Case "Opt-R"

                    bShowTeam = True
                    If .OptionPlay = 2 Then
                        .OptionPlay = 0
                    Else
                        .OptionPlay = 2
                    End If

            End Select

            ' Children are picked by comparing full type names, so only Border children are
            ' recoloured; other child types in the panel are skipped.
            For i As Integer = 0 To sp.Children.Count - 1
                If sp.Children(i).GetType().FullName = GetType(Border).FullName Then
                    Dim bdrOption As Border = CType(sp.Children(i), Border)

                    Select Case bdrOption.Tag
                        Case "HU"
                            bOn = .Hurry(.Poss)
                        Case "SHU"
                            bOn = .sHurry(.Poss)
                        Case "SD"
                            bOn = (.SlowDown(.Poss))
                        Case "Pace+"
                            bOn = (.Pace(.Poss) = 1)
                        Case "Pace-"
                            bOn = (.Pace(.Poss) = -1)
                        Case "Pass-In"
                            bOn = Not (.Outside)
                        Case "Pass-Out"
                            bOn = (.Outside)
                        Case "PA"
                            bOn = (.PlayAction)
                        Case "TE3"

                            bOn = .TE3(.Poss)
                            ' During the repaint, a TE3 border also redraws the offensive
                            ' formation, or clears it when fValidFormation rejects the current
                            ' personnel.
                            If AI_Formation.fValidFormation Then
                                Animation_OffFormation.ShowOffFormation()
                            Else
                                Animation_OffFormation.ClearOffFormation()
                            End If

                        Case "Opt-Q"
                            bOn = (.OptionPlay = 1)
                        Case "Opt-R"
                            bOn = (.OptionPlay = 2)

                    End Select

                    ' On: yellow background with dark text. Off: foreground-coloured text on the
                    ' Back_SD background. The border brush is the same in both states. All colours
                    ' come from glSkin.
                    If bOn Then
                        bdrOption.Background = New SolidColorBrush(glSkin.Yellow)
                        bdrOption.BorderBrush = New SolidColorBrush(glSkin.Fore)
                        CType(bdrOption.Child, Button).Foreground = New SolidColorBrush(glSkin.Back_VD)
                    Else
                        CType(bdrOption.Child, Button).Foreground = New SolidColorBrush(glSkin.Fore)
                        bdrOption.BorderBrush = New SolidColorBrush(glSkin.Fore)
                        bdrOption.Background = New SolidColorBrush(glSkin.Back_SD)
                    End If

                End If
            Next

            ' ShowTeam runs only for options that set bShowTeam (TE3, tempo modes and option
            ' plays); the pass-direction, play-action and pace toggles only recolour buttons.
            If bShowTeam Then ShowTeam(.Poss, False, False)

        End With


    End Sub

    ''' <summary>
    ''' Moves to the next healthy quarterback in the team's QBNos list, where index 0 is unused.
    ''' iSel stays 0 when the current QB is not in the list, so the search then starts at entry 1.
    ''' </summary>
    Sub Formation_QB(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Dim iSel As Integer = 0

        With glGame(glGlobal.RTSGame)
            For i As Integer = 1 To .Teams(.Poss).QBNos.Count - 1
                If .Teams(.Poss).QBNos(i) = .QB(.Poss) Then
                    iSel = i
                    Exit For
                End If
            Next

            Dim bDone As Boolean = False
            Do

                ' Each pass moves one slot, wraps back to 1 past the end, and repeats while the
                ' candidate has a new injury or a non-zero InjTemp. Example: 3 listed QBs with the
                ' current at slot 3 gives slot 4, which wraps to 1.
                bDone = True
                iSel += 1
                If iSel > .Teams(.Poss).QBNos.Count - 1 Then iSel = 1

                If .Players(.Poss).Players(.Teams(.Poss).QBNos(iSel)).InjNew_Inj Then bDone = False
                If .Players(.Poss).Players(.Teams(.Poss).QBNos(iSel)).InjTemp <> 0 Then bDone = False

            Loop Until bDone

            .QB(.Poss) = .Teams(.Poss).QBNos(iSel)
            ' SetQBNumbers is called after the new QB is stored, so it works from the updated .QB
            ' value.
            SetQBNumbers(.Poss, True)
            ShowTeam(.Poss, False, False)
        End With

    End Sub
    ''' <summary>
    ''' Cycles the extra-point kicker in the same way as Formation_QB. The candidate list is built
    ''' on the fly from players with at least one XP attempt, and it is 1-based, with up to 100
    ''' entries in iKickers.
    ''' </summary>
    Sub Formation_XPKicker(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Dim iKickers(100) As Integer
        Dim iCount As Integer

        Dim iSel As Integer = 0

        With glGame(glGlobal.RTSGame)

            For i As Integer = 1 To .Players(.Poss).Players.Count - 1
                If .Players(.Poss).Players(i).K.XP_Att > 0 Then
                    iCount += 1
                    iKickers(iCount) = i
                    ' iSel records where the current kicker sits in the candidate list, so the
                    ' cycle moves on to the next one; it stays 0 when the current kicker is not a
                    ' candidate.
                    If i = .PATKick(.Poss) Then iSel = iCount
                End If
            Next

            Dim bDone As Boolean = False
            Do

                bDone = True
                iSel += 1

                If iSel > iCount Then iSel = 1

                If .Players(.Poss).Players(iKickers(iSel)).InjNew_Inj Then bDone = False
                If .Players(.Poss).Players(iKickers(iSel)).InjTemp <> 0 Then bDone = False
            Loop Until bDone

            .PATKick(.Poss) = iKickers(iSel)
            ShowTeam(.Poss, False, False)

        End With

    End Sub
    ''' <summary>
    ''' Same cycle as Formation_XPKicker, but candidates are players with a field-goal attempt and
    ''' the result goes to .Kick, which the FG and fake-FG calls use.
    ''' </summary>
    Sub Formation_Kicker(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Dim iKickers(100) As Integer
        Dim iCount As Integer

        Dim iSel As Integer = 0

        With glGame(glGlobal.RTSGame)

            For i As Integer = 1 To .Players(.Poss).Players.Count - 1

                If .Players(.Poss).Players(i).K.FG_Att > 0 Then
                    iCount += 1
                    iKickers(iCount) = i
                    If i = .Kick(.Poss) Then iSel = iCount
                End If

            Next

            Dim bDone As Boolean = False
            Do

                bDone = True
                iSel += 1

                If iSel > iCount Then iSel = 1

                If .Players(.Poss).Players(iKickers(iSel)).InjNew_Inj Then bDone = False
                If .Players(.Poss).Players(iKickers(iSel)).InjTemp <> 0 Then bDone = False
            Loop Until bDone

            .Kick(.Poss) = iKickers(iSel)
            ShowTeam(.Poss, False, False)

        End With

    End Sub
    ''' <summary>
    ''' Same cycle again for punters: candidates have a punt attempt and the result goes to .Punt,
    ''' which PlayCall_Click uses for normal punts.
    ''' </summary>
    Sub Formation_Punter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Dim iPunters(100) As Integer
        Dim iCount As Integer

        Dim iSel As Integer = 0

        With glGame(glGlobal.RTSGame)

            For i As Integer = 1 To .Players(.Poss).Players.Count - 1
                If .Players(.Poss).Players(i).P.P_Att > 0 Then
                    iCount += 1
                    iPunters(iCount) = i
                    If i = .Punt(.Poss) Then iSel = iCount
                End If
            Next

            Dim bDone As Boolean = False
            Do

                bDone = True
                iSel += 1
                If iSel > iCount Then iSel = 1

                If .Players(.Poss).Players(iPunters(iSel)).InjNew_Inj Then bDone = False
                If .Players(.Poss).Players(iPunters(iSel)).InjTemp <> 0 Then bDone = False

            Loop Until bDone

            .Punt(.Poss) = iPunters(iSel)
            ShowTeam(.Poss, False, False)
        End With

    End Sub
    Public Sub PlayCall_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        e.Handled = True

        Dim sTag As Object = CType(sender, FrameworkElement).Tag
        With glGame(glGlobal.RTSGame)

            ' Calls are ignored while a play is running (ActuallyKickoff sets PlayInProgress).
            ' ResetPlay(True) clears the previous play but keeps the option toggles that the user
            ' has just set.
            If .PlayInProgress Then Exit Sub
            ResetPlay(True)

            Select Case (Left(sTag, 2))
                Case "FM"
                    ' Formation tags carry the slot in character 4 and the position from character
                    ' 6 on. Example: "FM_1_3" gives slot 1 (AddRB) and position 3.
                    Dim iSlot As Integer = Val(Mid(sTag, 4, 1))
                    Dim iPosition As Integer = Val(Right(sTag, Len(sTag) - 5))

                    Select Case iSlot

                        Case 1
                            AddRB(iPosition)
                        Case 2
                            AddWR(iPosition)

                    End Select
                    ShowTeam(.Poss, False, False)
                    If Not fValidFormation() Then
                        ClearOffFormation()
                    Else
                        ShowOffFormation()
                    End If

                Case "XP"
                    .Play.ThisPlay = NormalPlay.XP
                    ' The extra point is kicked by the player chosen with Formation_XPKicker.
                    .Play.Player = .PATKick(.Poss)
                    ShowOffFormation()
                Case "PT"
                    ' The 4th-down warning appears only when the user option is on and it is not
                    ' 4th down; a MessageReturn of 2 cancels the punt.
                    If glUserOpt.D4Warning And .Down <> 4 Then
                        RooMessage("Warning", "Punt prior to 4th down?", "", 4, True)
                        If glGlobal.MessageReturn = 2 Then Exit Sub
                    End If
                    .Play.ThisPlay = NormalPlay.Punt
                    .Play.Player = .Punt(.Poss)
                    ShowOffFormation()
                Case "FG"
                    If glUserOpt.D4Warning And .Down <> 4 Then
                        RooMessage("Warning", "Kick a Field Goal prior to 4th down?", "", 4, True)
                        If glGlobal.MessageReturn = 2 Then Exit Sub
                    End If
                    .Play.ThisPlay = NormalPlay.FG
                    .Play.Player = .Kick(.Poss)
                    ShowOffFormation()
                Case "FK"
                    ' The fake field goal names the field-goal kicker as the player and draws no
                    ' formation here.
                    .Play.ThisPlay = NormalPlay.Fake_FG
                    .Play.Player = .Kick(.Poss)
                Case "QK"
                    ' A quick kick is a Punt with PoochPunt set, which makes the dispatch at the
                    ' end skip the punt-options panel. The kicker comes from fgetPoochPunter, not
                    ' from .Punt.
                    .Play.ThisPlay = NormalPlay.Punt
                    .PoochPunt = True
                    .PoochPuntID = fgetPoochPunter()
                Case "HM"
                    .Play.ThisPlay = NormalPlay.PassPlay
                    ' The Hail Mary is a long pass (PassLength 1) with PlayNumber 10. The HailMary
                    ' flag on the play-by-play entry makes GetPlayDescription show "Hail Mary"
                    ' alone.
                    .Play.PlayNumber = 10
                    .Play.PassLength = 1
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True
                    ShowOffFormation()
                Case "SN"
                    .Play.ThisPlay = NormalPlay.QB_Sneak
                Case "KN"
                    .Play.ThisPlay = NormalPlay.QB_Kneel
                Case "PS"

                    Dim iPlayer As Integer
                    ' Pass tags carry the player from character 6 on and the length in character
                    ' 4.
                    iPlayer = Val(Right(sTag, Len(sTag) - 5))

                    .Play.Player = iPlayer
                    If .Players(.Poss).Players(iPlayer).PickedRB Then
                        .Play.ThisPlay = NormalPlay.PassPlay_PA
                    Else
                        .Play.ThisPlay = NormalPlay.PassPlay
                    End If

                    .Play.PassLength = Val(Mid(sTag, 4, 1))   '     -- Which Button is this
                    ' PlayNumber is 11 minus the length. Example: "PS_3_17" gives length 3, player
                    ' 17 and PlayNumber 8. At length 5, a back gets PlayNumber 5 (described as a
                    ' flare) and anyone else gets 6 (quick toss).
                    .Play.PlayNumber = 11 - .Play.PassLength
                    If .Play.PassLength = 5 Then
                        If .Players(.Poss).Players(iPlayer).PickedRB Then
                            .Play.PlayNumber = 5
                        End If
                    End If
                Case "SC" ' Screen
                    Dim iPlayer As Integer
                    ' Screen tags carry the player from character 4 on. PassLength 5 with
                    ' PlayNumber 4 is described as a Screen Pass.
                    iPlayer = Val(Right(sTag, Len(sTag) - 3))

                    .Play.Player = iPlayer
                    If .Players(.Poss).Players(iPlayer).PickedRB Then
                        .Play.ThisPlay = NormalPlay.PassPlay_PA
                    Else
                        .Play.ThisPlay = NormalPlay.PassPlay
                    End If

                    .Play.PassLength = 5
                    .Play.PlayNumber = 4

                Case "ER" 'end around
                    Dim iPlayer As Integer
                    iPlayer = Val(Right(sTag, Len(sTag) - 3))

                    .Play.Player = iPlayer
                    .Play.ThisPlay = NormalPlay.End_Around

                Case "EZ"
                    Dim iPlayer As Integer
                    iPlayer = Val(Right(sTag, Len(sTag) - 3))

                    .Play.Player = iPlayer
                    If .Players(.Poss).Players(iPlayer).PickedRB Then
                        .Play.ThisPlay = NormalPlay.PassPlay_PA
                    Else
                        .Play.ThisPlay = NormalPlay.PassPlay
                    End If
                    .Play.GoForEZ = True
                    ' Both .Play.GoForEZ and the play-by-play EZ flag are set; the description
                    ' reads the play-by-play flag.
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).EZ = True

                    ' Deeper-field tiers get shorter passes. Example: YardLine 92 fails "> 94" and
                    ' matches "> 89", so it gets PlayNumber 8 and PassLength 3, described as a
                    ' Medium Pass to the end zone.
                    Select Case .YardLine

                        Case Is > 94
                            .Play.PlayNumber = 7              ' PlayNumber for QB Scroll to use.
                            .Play.PassLength = 4                 ' Pass Length (check)
                        Case Is > 89
                            .Play.PlayNumber = 8              ' PlayNumber for QB Scroll to use.
                            .Play.PassLength = 3                 ' Pass Length (check)
                        Case Else
                            .Play.PlayNumber = 9              ' PlayNumber for QB Scroll to use.
                            .Play.PassLength = 2                 ' Pass Length (check)

                    End Select

                Case "OR", "IR", "RN", "DW", "SY", "TR", "BC", "OP"    'Run Outside Right - ' Dive Play
                    ' All of these tags carry the player from character 4 on.
                    .Play.Player = Val(Right(sTag, Len(sTag) - 3))

                    Select Case Left(sTag, 2)

                        ' OR, BC and TR share PlayNumber 2, and IR and RN share 1.
                        ' GetPlayDescription calls these Outside and Inside runs only while
                        ' slow-down or hurry is on, and plain runs otherwise.
                        Case "OR", "BC", "TR"   '     -- Which Button is this
                            .Play.ThisPlay = NormalPlay.Run
                            .Play.PlayNumber = 2

                        Case "IR", "RN"
                            .Play.ThisPlay = NormalPlay.Run
                            .Play.PlayNumber = 1

                        Case "DW"
                            .Play.ThisPlay = NormalPlay.Run
                            .Play.PlayNumber = 3

                        Case "SY"
                            .Play.ThisPlay = NormalPlay.PassPlay_SY
                            .Play.PlayNumber = 1

                        Case "OP"
                            ' OP is stored as Spike_Ball, which GetPlayDescription shows as an
                            ' Option Pass.
                            .Play.ThisPlay = NormalPlay.Spike_Ball

                    End Select

            End Select

            ' Tags that set no play, such as formation changes, leave ThisPlay as ResetPlay left
            ' it. Normal punts open the punt-options panel. Other plays either show the confirm
            ' dialog or, with the OneClick option, go straight to PlaySelected.
            If .Play.ThisPlay > 0 Then
                'Ready Play
                If .Play.ThisPlay = NormalPlay.Punt And Not .PoochPunt Then
                    ShowPuntPlay(False)
                Else
                    If Not glUserOpt.OneClick Then ShowPlay() Else PlaySelected()
                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' Commits the chosen play. Online, it sends the offense's call and only the server snaps at
    ''' once, and only for FG, XP and fake FG. Offline, a human defense gets the defensive picker
    ''' for ordinary plays, while an AI defense chooses and the ball is snapped at once.
    ''' </summary>
    Public Sub PlaySelected()
        With glGame(glGlobal.RTSGame)
            If glInternet.Connected Then
                SendOffPlay()
                ShowTeam(glGame(glGlobal.RTSGame).Poss, True, True)
                If glInternet.AmIServer Then
                    Select Case .Play.ThisPlay
                        Case NormalPlay.FG, NormalPlay.XP, NormalPlay.Fake_FG
                            Snap()
                    End Select
                End If

            Else

                SetSDCB()

                ' 1 - .Poss is the defending team, and AIDef tells whether the computer calls its
                ' defense.
                If Not glGame(glGlobal.RTSGame).Teams(1 - .Poss).AIDef Then
                    Select Case .Play.ThisPlay

                        ' Kick plays snap without the defensive picker, even when a human defends.
                        Case NormalPlay.FG, NormalPlay.XP, NormalPlay.Fake_FG
                            ShowTeam(glGame(glGlobal.RTSGame).Poss, True, True)
                            Snap()

                        Case Else

                            ShowDefense()
                            ShowDefFormation()

                    End Select
                Else

                    AIDefense()
                    ShowDefFormation()
                    ShowTeam(glGame(glGlobal.RTSGame).Poss, True, True)
                    Snap()

                End If

            End If
        End With
    End Sub
    ''' <summary>
    ''' Hides the panel that holds the pressed button and refreshes it, so it is gone before Snap
    ''' runs the next play.
    ''' </summary>
    Public Sub NextPlay_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim sTag As String = CType(sender, FrameworkElement).Tag
        Dim bdr As Border = CType(FindAncestor(CType(sender, Visual)), Border)
        Dim sp As StackPanel = CType(FindAncestor(bdr), StackPanel)

        sp.Visibility = Visibility.Hidden
        sp.Refresh()
        Snap()


    End Sub
    ''' <summary>
    ''' Picks the quick-kick punter. It starts with the quarterback and his punt rating, then scans
    ''' players picked at running back or receiver, plus the QB's own slot, who have a punt attempt,
    ''' keeping the one with a strictly higher rating. Example: QB rating 40 and a back rating 55
    ''' gives the back. A back at exactly 40 leaves the QB. The chosen player's UID is also written
    ''' to .Play.PoochUID.
    ''' </summary>
    Function fgetPoochPunter()
        Dim iPoochPunter As Object
        Dim iMaxSkill As Integer = 0
        Dim iMaxID As Integer = 0

        With glGame(glGlobal.RTSGame)

            iPoochPunter = .QB(.Poss)

            iMaxSkill = .Players(.Poss).Players(.QB(.Poss)).P.Rating
            .Play.PoochUID = .Players(.Poss).Players(.QB(.Poss)).UID

            For i As Integer = 1 To .Players(.Poss).Players.Count - 1

                With .Players(.Poss).Players(i)

                    If .PickedRB Or .PickedRec Or i = iPoochPunter Then
                        If .P.P_Att > 0 Then
                            If .P.Rating > iMaxSkill Then
                                iMaxID = i
                                iMaxSkill = .P.Rating
                                ' The highest rated eligible player above the quarterback is
                                ' kept.
                            End If
                        End If
                    End If
                End With

            Next
            If iMaxID > 0 Then
                iPoochPunter = iMaxID
                .Play.PoochUID = .Players(.Poss).Players(iMaxID).UID
            End If
        End With

        ' The index is returned through an Object variable, so callers receive it late-bound.
        Return iPoochPunter
    End Function
    Public Sub PlayCall_Confirm(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim sTag As Object = CType(sender, FrameworkElement).Tag
        e.Handled = True

        ' Closes the dialog opened most recently by ShowPlay, whichever button was pressed.
        msg.Close()

        ' Tag "1" commits the play. Any other tag resets it with bKeep True, so the option toggles
        ' survive the cancel.
        If sTag = "1" Then
            PlaySelected()
        Else
            ResetPlay(True)

        End If

    End Sub

    ''' <summary>
    ''' Starts a fresh play record but carries the scoring state across it. In the test, And binds
    ''' tighter than Or, so bTD is set when ThisPlay was 6 or when it was a good field goal. With
    ''' bKeep False, it also clears the quick-kick, punt and pass-option flags.
    ''' </summary>
    Sub ResetPlay(Optional ByVal bKeep As Boolean = False)
        Dim bTD As Boolean = False, bNeedXP As Boolean, iPoss As Integer

        With glGame(glGlobal.RTSGame)

            If .Play.ThisPlay = 6 Or .Play.ThisPlay = NormalPlay.FG And .Play.Good Then
                bTD = True
            End If
            If .Play.NeedXP Then
                bNeedXP = True
            End If

            ' The new c_Play replaces everything on .Play, so NeedXP and ThisPlay must be read
            ' above and restored below.
            .Play = New c_Play
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).EZ = False
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = False

            iPoss = .OldPoss

            If Not bKeep Then

                .PoochPunt = False
                .Defense.ShadowQB = False

                ' PuntReturn -1 is set on the new play object, so no punt return is selected until
                ' PuntReturn_Click stores one.
                .Play.PuntReturn = -1
                .PlayAction = False
                .Delay = False
                .IntSafety = False
                .POB = False
                .MaxP = False
                .OptionPlay = 0
                .Inside = False
                .Outside = False

            End If

            .Play.NeedXP = bNeedXP
            If bTD Then
                .Play.ThisPlay = 6
                ' In college mode with an extra point pending, possession changes when .Poss
                ' differs from OldPoss and it is not overtime. NeedXP is then cleared whether or
                ' not possession changed.
                If bNeedXP And glUserOpt.College Then If Not .Poss = iPoss And Not glGA(glGlobal.RTSGame).OT Then ChangePossession()
                .Play.NeedXP = False
            End If

        End With

    End Sub
    ''' <summary>
    ''' Gives the ball to the other team with first and 10. When sYards is set, the field position
    ''' is mirrored. Example: YardLine 30 becomes 70.
    ''' </summary>
    Sub ChangePossession(Optional ByVal sYards As Boolean = False, Optional ByVal sShow As Boolean = False)
        ' THis is ALWAYS after a change of poss.  So no Checks
        With glGame(glGlobal.RTSGame)
            .Poss = 1 - .Poss
            .Down = 1
            .ToGo = 10
            .DOG = False
            .Play.COP = True
            If sYards Then .YardLine = 100 - .YardLine
        End With
    End Sub


    ''' <summary>
    ''' Builds and shows the modal confirm dialog, sized and placed from the season window. Example:
    ''' an 1200 by 800 window gives a dialog 400 wide and 80 high, with Left 300 - 200 = 100 and Top
    ''' 200 - 40 = 160. ShowDialog blocks until the dialog closes.
    ''' </summary>
    Sub ShowPlay()

        Dim sPlay As String = GetPlayDescription()

        msg = New w_message

        With msg
            .Owner = glSeasonW
            .Height = glSeasonW.ActualHeight / 10
            .Width = glSeasonW.ActualWidth / 3
            .Left = glSeasonW.ActualWidth / 4 - .Width / 2
            .Top = glSeasonW.ActualHeight / 4 - .Height / 2

            Dim g = New Grid
            .bdr_message.Child = g
            .bdr_message.BorderThickness = New Thickness(5)
            .bdr_message.BorderBrush = New SolidColorBrush(glSkin.Back_L)
            .bdr_message.CornerRadius = New CornerRadius(GetThickness(5))
            .bdr_message.Background = GetSkinBrushTBL()
            .Background = Brushes.Transparent

            ' The grid has three rows: the title, the play text from GetPlayDescription, and a
            ' centred row with the Snap and Cancel buttons.
            SetGrid(g, 3, 1, 0, "1")
            AddGridTB(g, "Confirm Play", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, sPlay, New SolidColorBrush(glSkin.Fore), 1, 0, "C", 16, 1, 1, "", "", 0, 0, 0)

            Dim sp As New StackPanel
            sp.Orientation = Orientation.Horizontal
            sp.HorizontalAlignment = HorizontalAlignment.Center
            Grid.SetRow(sp, 2)
            g.Children.Add(sp)

            sp.Children.Add(AddButton("Snap", 1, 3, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 30), 1, False, False, False, False, 1, ""))
            sp.Children.Add(AddButton("Cancel", 2, 3, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 30), 1, False, False, False, False, 1, ""))

        End With

        msg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Turns the current .Play into the text for the confirm dialog. The name comes from
    ''' .Play.Player, except on passes (led by the QB's name) and quick kicks (led by the pooch
    ''' punter's name).
    ''' </summary>
    Function GetPlayDescription() As String
        Dim sPlay As String = ""

        With glGame(glGlobal.RTSGame)

            Dim sPlayer As String = fGetNameP(.Players(.Poss).Players(.Play.Player).UID)
            Select Case .Play.ThisPlay
                Case NormalPlay.Spike_Ball
                    sPlay = sPlayer & " Option Pass"
                Case NormalPlay.QB_Kneel
                    sPlay = "Quarterback Kneel"
                Case NormalPlay.QB_Sneak
                    sPlay = "Quarterback Sneak"
                Case NormalPlay.Fake_FG
                    sPlay = "Fake Field Goal"
                Case NormalPlay.PassPlay_SY
                    sPlay = sPlayer & " Short Yardage"
                Case NormalPlay.FG
                    sPlay = sPlayer & " - Field Goal"
                Case NormalPlay.Punt
                    sPlay = sPlayer & " - Punt"
                    If .PoochPunt Then
                        sPlay = fGetNameP(.Players(.Poss).Players(.PoochPuntID).UID) & " - Quick Kick"
                    End If
                Case NormalPlay.Run
                    Select Case .Play.PlayNumber
                        Case 1
                            ' Inside and Outside are named only while slow-down or hurry is on;
                            ' otherwise both play numbers read as a plain run.
                            If .SlowDown(.Poss) = False And .Hurry(.Poss) = False Then
                                sPlay = sPlayer & " Run"
                            Else
                                sPlay = sPlayer & " Inside Run"
                            End If
                        Case 2
                            If .SlowDown(.Poss) = False And .Hurry(.Poss) = False Then
                                sPlay = sPlayer & " Run"
                            Else
                                sPlay = sPlayer & " Outside Run"
                            End If
                        Case 3
                            sPlay = sPlayer & " Draw Play"
                    End Select

                Case NormalPlay.PassPlay, NormalPlay.PassPlay_PA
                    sPlay = fGetNameP(.Players(.Poss).Players(.QB(.Poss)).UID) & "-"
                    ' Pass text is built as QB name, length, an optional end-zone suffix, then "
                    ' to " and the receiver. Example: length 3 with EZ set gives "QB-Medium Pass
                    ' to the end zone to Receiver".
                    Select Case .Play.PassLength
                        Case 1
                            sPlay &= "Long Pass"
                            ' A Hail Mary replaces the whole text, QB name included, and the check
                            ' below leaves off the receiver.
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary Then sPlay = "Hail Mary"
                        Case 2
                            sPlay &= "Medium Long Pass"
                        Case 3
                            sPlay &= "Medium Pass"
                        Case 4
                            sPlay &= "Medium Short Pass"
                        Case 5

                            Select Case .Play.PlayNumber

                                Case 4
                                    sPlay &= "Screen Pass"
                                Case 5
                                    sPlay &= "Flare Pass"
                                Case 6
                                    sPlay &= "Quick Toss"

                            End Select

                    End Select
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).EZ Then sPlay &= " to the end zone"
                    If Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary Then
                        sPlay &= " to " & sPlayer
                    End If

                Case NormalPlay.Dive_Play
                    sPlay = sPlayer & " will run the football"

                Case NormalPlay.End_Around
                    sPlay = sPlayer & " - End Around Run"

            End Select
        End With

        Return sPlay

    End Function

    ''' <summary>
    ''' Stores the chosen punt return as the tag value minus one, on both the play and the defense.
    ''' The play-by-play Defense code is that value plus 50. Example: tag "2" gives PuntReturn 1 and
    ''' code 51.
    ''' </summary>
    Public Sub PuntReturn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        e.Handled = True

        Dim sTag As String = CType(sender, FrameworkElement).Tag
        Dim bdr As Border = CType(FindAncestor(CType(sender, Visual)), Border)
        Dim sp As StackPanel = CType(FindAncestor(bdr), StackPanel)

        sp.Visibility = Visibility.Hidden
        sp.Refresh()

        With glGame(glGlobal.RTSGame)
            .Play.PuntReturn = CInt(Val(sTag) - 1)
            .Defense.PuntReturn = CInt(Val(sTag) - 1)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Defense = .Play.PuntReturn + 50
            MakeSureNoPreview()
            If glInternet.Connected Then SendDefPlay()

            ' Online, the defense's choice is sent and only the server snaps; offline, the snap
            ' happens here.
            If glInternet.Connected Then
                If glInternet.AmIServer Then Snap()
            Else
                Snap()
            End If
        End With

    End Sub


    ''' <summary>
    ''' Handles the punt panel. Tag "1" punts and "2" makes it a Blocked_Kick attempt; both hide the
    ''' panel and the global punt stack first. Tag 3 cancels back to the formation view.
    ''' </summary>
    Public Sub Punt_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True

        Dim sTag As String = CType(sender, FrameworkElement).Tag
        Dim bdr As Border = CType(FindAncestor(CType(sender, Visual)), Border)
        Dim sp As StackPanel = CType(FindAncestor(bdr), StackPanel)

        sp.Visibility = Visibility.Hidden
        glGlobal.PuntStk.Visibility = Visibility.Hidden
        sp.Refresh()

        With glGame(glGlobal.RTSGame)

            Select Case sTag

                Case "1", "2"
                    If sTag = "2" Then .Play.ThisPlay = NormalPlay.Blocked_Kick
                    ' Online, only the offensive call is sent. Offline, a human defense gets the
                    ' punt panel in defensive mode, and an AI defense snaps at once.
                    If glInternet.Connected Then
                        SendOffPlay()
                    Else
                        If Not .Teams(1 - .Poss).AIDef Then
                            ShowPuntPlay(True)
                            ShowOffFormation()
                        Else
                            Snap()

                        End If
                    End If

                Case 3
                    ResetPlay(False)
                    ShowTeam(glGame(glGlobal.RTSGame).Poss, False, False)
                    ShowOffFormation()
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Toggles punt options and redraws the panel. Max protection (1) and out-of-bounds (2) change
    ''' only when neither delay nor the safety play is active. Delay (3) and the safety play (4)
    ''' each clear the other three options when switched on.
    ''' </summary>
    Public Sub PuntOpt_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        e.Handled = True

        Dim sTag As String
        With glGame(glGlobal.RTSGame)
            sTag = CType(sender, FrameworkElement).Tag
            Select Case Val(sTag)

                Case 1
                    If Not .Delay And Not .IntSafety Then .MaxP = Not .MaxP
                Case 2
                    If Not .Delay And Not .IntSafety Then .POB = Not .POB
                Case 3
                    .Delay = Not .Delay
                    If .Delay Then
                        .IntSafety = False
                        .MaxP = False
                        .POB = False
                    End If
                Case 4
                    .IntSafety = Not .IntSafety
                    If .IntSafety Then
                        .Delay = False
                        .MaxP = False
                        .POB = False
                    End If
            End Select
            ShowPuntPlay(False)

        End With

    End Sub


    ''' <summary>
    ''' Hides the panel and the coin-toss border, shows the field, then kicks off using the tag's
    ''' value as the kickoff type.
    ''' </summary>
    Public Sub Kickoff_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        e.Handled = True

        Dim sTag As String = CType(sender, FrameworkElement).Tag
        glSeasonW.g_playcall.Refresh()
        Dim bdr As Border = CType(FindAncestor(CType(sender, Visual)), Border)
        Dim sp As StackPanel = CType(FindAncestor(bdr), StackPanel)

        sp.Visibility = Visibility.Hidden
        sp.Refresh()

        glSeasonW.bdr_toss.Visibility = Windows.Visibility.Collapsed
        glSeasonW.cnv_field.Visibility = Windows.Visibility.Visible
        glSeasonW.cnv_field.Refresh()
        glSeasonW.bdr_toss.Refresh()
        MakeSureNoPreview()

        ActuallyKickoff(CInt(Val(sTag)))

    End Sub

    ''' <summary>
    ''' Records the kickoff type and sets PlayInProgress, which blocks PlayCall_Click. WaitingFor 5
    ''' means a "KO:" message with the type is sent and the wait is cleared. A client that does this
    ''' does not snap here, while the server still snaps afterward. Offline games always snap.
    ''' </summary>
    Sub ActuallyKickoff(ByVal iSel As Integer)
        With glGame(glGlobal.RTSGame)
            .KoType = iSel
            .PlayInProgress = True
            If glInternet.Connected And glInternet.AmIClient And glInternet.WaitingFor = 0 Then
                ' Client using PlayGame
                Snap()
            Else
                If glInternet.AmIClient And glInternet.WaitingFor = 5 Then
                    SendMessage("KO:" & Format(.KoType), False)
                    glInternet.WaitingFor = 0
                Else
                    If glInternet.AmIServer And glInternet.WaitingFor = 5 Then
                        SendMessage("KO:" & Format(.KoType), False)
                        glInternet.WaitingFor = 0
                    End If
                    If glInternet.Connected Then
                        If glInternet.AmIServer Then
                            Snap()
                        End If
                    Else
                        Snap()
                    End If

                End If

            End If


        End With
    End Sub


End Module
