' Handles a penalty after a play. It decides whether the offended team's choice comes from the AI,
' from the local player, or from the network opponent, and then applies accept, decline or
' assess-at-end-of-return. The local player chooses through buttons added to the commentary panel.
' ShowPenaltyNew picks the path, ShowPenaltyInComm draws the choice, Penalty_Click removes it and
' forwards the tag, and PenaltyDecision applies the result. In a network game the two sides
' coordinate through glInternet.WaitingFor and the Play.PenString from the other side; its
' random-number lists are loaded into glInternet.Random1 and Random2 before the decision is
' applied.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Stadium_Penalty

    Public Sub ShowPenaltyNew()
        'THE OTHER TEAM HAS COMMITTED A PENALTY
        'AI DEFENSE ONLY ACCEPT/DECLINE  -- AI CAN NOT MAKE A DECISION ON KNOCKOUT ON END OF HALF
        'AT END OF HALF AI WILL MAKE KO DECISION
        Dim AIAnwser As Boolean
        Dim sPassPlay As String
        Dim splay() As String
        Dim sAI() As String
        Dim SortingMax As Integer
        With glGame(glGlobal.RTSGame)

            ' Cleared before AIPenalty runs, so the button-enabling checks in ShowPenaltyInComm
            ' see only this penalty's value.
            .AIPenDecision = 0

            ' Teams are indexed 0 and 1, so 1 - PenTeam is the offended side. If the penalized
            ' team had possession, the offended side was on defense and its AIDef flag decides;
            ' otherwise its AIOff flag does.
            If .Play.PenTeam = .OldPoss Then
                If .Teams(1 - .Play.PenTeam).AIDef Then
                    AIAnwser = True
                End If
            Else
                If .Teams(1 - .Play.PenTeam).AIOff Then
                    AIAnwser = True
                End If
            End If

            ' The AI answers outright unless the AI-override option is on in an ordinary game.
            ' With override on, AIPenalty still runs and the human is then shown the choice.
            If AIAnwser And (Not glGlobalOpt.AIOverRide Or .AutoPlay Or .Viewing) Then
                AIPenalty()
            Else
                If AIAnwser Then AIPenalty() 'AUTOPLAY

                If glInternet.Connected Then
                    '*********************************************************INTERNET*****************************

                    'IF THE CLIENT IS PLAY, MAKE SURE THIS PENALTY HASN'T ALREADY BEEN ANSWERED

                    glInternet.WaitingFor = 7

                    If glInternet.AmIServer Then

                        ' The offended team is the server's own, so the choice is asked locally
                        ' with no AI pick, and WaitingFor becomes 5.
                        If .Play.PenTeam = glInternet.ClientTeam Then
                            ShowPenaltyInComm(-1)
                            glInternet.WaitingFor = 5
                        Else
                            'CLIENT HAS ALREADY DECIDED
                            If .Play.PenString <> "" Then
                                'UPDATE THE HUMAN'S RANDOM SYSTEM
                                'CREATE A NEW RADOM SYSTEM FOR THE AI
                                glInternet.Penalty = Val(Right(.Play.PenString, 1))
                                ' The decision is the last character of PenString. Both random
                                ' lists are reset to a single slot with their counters at zero
                                ' before the decision is applied.
                                glInternet.Random1 = New Long(0) {}
                                glInternet.RandomNo1 = 0
                                glInternet.Random2 = New Long(0) {}
                                glInternet.RandomNo2 = 0
                                PenaltyDecision(Val(Right(.Play.PenString, 1)))
                            End If
                        End If
                    End If

                    If glInternet.AmIClient Then

                        If .Play.PenTeam = glInternet.ServerTeam Then
                            ShowPenaltyInComm(-1)
                            glInternet.WaitingFor = 5
                        Else
                            'SERVER HAS ALREADY DECIDED
                            If .Play.PenString <> "" Then
                                'UPDATE THE HUMAN SEED WITH THE PENALTY'S CONTENTS
                                'UPDATE THE HUMAN'S RANDOM SYSTEM
                                'DECISION VALUE IS VERIFIED LATER
                                sPassPlay = Right(.Play.PenString, Len(.Play.PenString) - 9)
                                ' PenString's first nine characters have been dropped; the rest
                                ' holds two '*'-separated lists divided by ':'.
                                splay = Split(sPassPlay, ":")
                                sAI = Split(splay(0), "*")
                                glInternet.RandomNo1 = 0
                                ReDim glInternet.Random1(UBound(sAI))
                                ' The first field of the first list is a count, clamped to
                                ' 0..UBound. For example, '2*4*9*1' gives Random1(1)=4 and
                                ' Random1(2)=9 and leaves Random1(3) at zero.
                                For SortingMax = 1 To CInt(Math.Max(0, Math.Min(Val(sAI(0)), UBound(sAI))))
                                    glInternet.Random1(SortingMax) = Val(sAI(SortingMax))
                                Next SortingMax
                                sAI = Split(splay(1), "*")
                                glInternet.RandomNo2 = 0
                                ' Every field of the second list is stored one slot higher, so
                                ' Random2(0) stays zero; '5*8' gives Random2(1)=5 and
                                ' Random2(2)=8.
                                ReDim glInternet.Random2(UBound(sAI) + 1)
                                For SortingMax = 0 To UBound(sAI)
                                    glInternet.Random2(SortingMax + 1) = Val(sAI(SortingMax))
                                Next SortingMax
                                ' On this side the decision is read from the sixth character of
                                ' PenString rather than the last.
                                PenaltyDecision(Val(Mid(.Play.PenString, 6, 1)))
                            End If
                        End If
                    End If
                Else
                    'STANDARD GAME BOTH HUMANS
                    Dim iAI As Integer
                    iAI = -1
                    ' Without a network, iAI carries the AI's pick only when the offended team is
                    ' AI-controlled; -1 means none.
                    If AIAnwser Then iAI = .AIPenDecision
                    ShowPenaltyInComm(iAI)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Appends a horizontal row of buttons, inside a transparent border, to the commentary stack,
    ''' scrolls it into view and sets PenShowing. Penalty_Click removes the row by taking the
    ''' stack's last child, so nothing may be appended after it while it shows.
    ''' </summary>
    Public Sub ShowPenaltyInComm(ByVal iAI As Integer)

        'THE HUMAN IS ASKED TO DECIDE ON A PENALTY
        Dim bdr As New System.Windows.Controls.Border
        bdr.Background = Brushes.Transparent
        bdr.HorizontalAlignment = HorizontalAlignment.Stretch
        bdr.BorderThickness = New Thickness(0)

        Dim stk As New StackPanel
        stk.Orientation = Orientation.Horizontal
        stk.HorizontalAlignment = HorizontalAlignment.Center
        bdr.Child = stk

        Dim bEnabled As Boolean
        bEnabled = True
        ' Each button's enabled argument is true only when .AIPenDecision equals that button's
        ' tag. iAI = tag is passed two arguments earlier; with iAI = -1 that argument is false for
        ' every button.
        If glGame(glGlobal.RTSGame).AIPenDecision <> 0 Then bEnabled = False

        stk.Children.Add(AddButton(" Accept ", "0", 6, 0, 0, True, iAI = 0, False, bEnabled, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, ""))
        bEnabled = True
        If glGame(glGlobal.RTSGame).AIPenDecision <> 1 Then bEnabled = False
        stk.Children.Add(AddButton(" Decline ", "1", 6, 0, 0, True, iAI = 1, False, bEnabled, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, ""))

        bEnabled = True
        If glGame(glGlobal.RTSGame).AIPenDecision <> 2 Then bEnabled = False
        ' The third choice, tag 2, is offered only when the play's KOPen flag is set.
        If glGame(glGlobal.RTSGame).Play.KOPen Then stk.Children.Add(AddButton(" Assess at End of Return ", "2", 6, 0, 0, True, iAI = 2, False, bEnabled, 1, 0, 0, 1, False, False, False, False, 1, ""))

        glSeasonW.stk_comm.Children.Add(bdr)
        glSeasonW.sv_comm.ScrollToBottom()
        glGame(glGlobal.RTSGame).PenShowing = True

    End Sub

    ''' <summary>
    ''' The Tag string, '0', '1' or '2', is converted with Val and passed to PenaltyDecision once
    ''' the button row is gone.
    ''' </summary>
    Public Sub Penalty_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim which As Object = CType(sender, FrameworkElement).Tag
        ' Removes the last commentary entry, which is the button row as long as nothing was added
        ' after ShowPenaltyInComm.
        glSeasonW.stk_comm.Children.RemoveAt(glSeasonW.stk_comm.Children.Count - 1)
        glSeasonW.stk_comm.Refresh()
        glGame(glGlobal.RTSGame).PenShowing = False

        PenaltyDecision(Val(which))
    End Sub

    ''' <summary>
    ''' Applies or forwards a choice: 0 accepts, 1 declines, and any other value goes to
    ''' AcceptPenaltyKO.
    ''' </summary>
    Public Sub PenaltyDecision(ByVal iWhich As Integer)

        'ACCEPT PENALTY
        glInternet.Penalty = iWhich
        glGame(glGlobal.RTSGame).PenShowing = False

        ' A client that was itself asked (WaitingFor = 5) only sends 'PEN:' plus the digit to the
        ' server and applies nothing locally.
        If glInternet.AmIClient And glInternet.WaitingFor = 5 Then
            SendMessage("PEN:" & Format(iWhich, ""), False)
            glInternet.WaitingFor = 9
            glInternet.WaitingFor = 7
        Else

            'NETWORK NO LONGER NEEDED, SYSTEM IS SET
            glInternet.WaitingFor = 9

            If iWhich = 0 Then
                AcceptPenalty()

            ElseIf iWhich = 1 Then
                'DECLINE PENALTY
                DeclinePenalty()
            Else
                AcceptPenaltyKO()
            End If
            ' The server sends the play only after the penalty has been applied to it.
            If glInternet.AmIServer Then SendPlay(False)
            UpdateField()
            CheckClockwatch(False)
            If glUserOpt.ShowDice Then
                ShowPlayTest()
                ShowPlayDice()
            End If

            With glGame(glGlobal.RTSGame)
                ' The next play is set up here only when no clockwatch dialog is open and a
                ' networked game does not need one.
                If Not .CWShowing And Not (glInternet.Connected And glInternet.NeedClockwatch) Then SetForNextPlay()
            End With
        End If
    End Sub

End Module
