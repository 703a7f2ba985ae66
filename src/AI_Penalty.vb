Module AI_Penalty

    ''' <summary>
    ''' Entry point for the AI's penalty choice. A True result from the helpers leads to
    ''' DeclinePenalty, or to AcceptPenaltyKO on a kickoff penalty. A False result leads to
    ''' AcceptPenalty. College rules take the separate AIPenaltyC path.
    ''' </summary>
    Sub AIPenalty()
        'PURPOSE: Penalty options, User gets asked first, so the AI is asked
        'NOTE: Only pick if I want touchdowns or not, not what type (i.e. with or without TOP bonus)
        Dim G As c_Game = glGame(glGlobal.RTSGame)
        If glUserOpt.College Then
            AIPenaltyC()
            Exit Sub
        End If
        Dim l As Integer = G.Play.PenLength
        Dim bRough As Boolean = False

        ' bRough is passed to the offensive helper as bD1 and changes which rules it uses. Cases
        ' 13 and 11 count only when their season rule is set. Cases 4, 6, 7, 8 and 10 leave it
        ' False.
        Select Case G.Play.PenNo
            Case 3, 5, 9, 12, 14, 15, 23, 24, 28
                bRough = True
            Case 13 'running into KI
                If glSeasonRules.RunningK1 Then bRough = True
            Case 11 'roughing K or P
                If glSeasonRules.Facemask1 Then bRough = True
            Case 4, 6, 7, 8, 10
        End Select
        Dim ImAt As Integer = G.YardLine
        ' For PenNo 4, the half-distance check is measured from YardLine plus SOF. The offset is
        ' taken back out of l further down.
        If G.Play.PenNo = 4 Then 'if unsport, reset
            ImAt += G.Play.SOF
        End If
        ' Half the distance to the goal: a penalty longer than half the room left is cut to half
        ' of that room. Example: ImAt 8 and l -15 give d 8, and 8 <= 30, so l becomes -4. The
        ' division is floating point and rounds to even when assigned back to Integer, so d 7 and
        ' d 9 both give -4.
        If G.Play.PenNo <> 5 Then
            If l < 0 Then
                Dim d As Integer = ImAt
                If d <= Math.Abs(l) * 2 Then l = d / 2 * -1
            Else
                Dim d As Integer = 100 - ImAt
                If d <= l * 2 Then l = d / 2
            End If
            ' Keeps the enforced spot between the 1 and the 99. PenNo 5 skips the whole
            ' adjustment.
            If ImAt + l > 99 Then l = 99 - ImAt
            If ImAt + l < 1 Then l = ImAt - 1
        End If
        ' Turns l back into a distance from YardLine after the SOF offset added above.
        If G.Play.PenNo = 4 Then
            l -= G.Play.SOF 'remove affect
        End If

        Dim b As Boolean
        ' A foul on a return uses the return rule when OldPoss fouled and the kicking rule
        ' otherwise.
        If G.Play.PenReturn <> 0 Then
            'gray option
            If G.Play.PenTeam = G.OldPoss Then
                b = fAIPenaltyReturn()
            Else
                b = fAIPenaltyKicking() 'only look for touchbacks
            End If
        ElseIf G.Play.PenTeam = G.OldPoss Then
            b = fAIPenaltyDef(l)
        Else
            b = fAIPenaltyOff(l, bRough)
        End If
        If b = True Then
            ' A kickoff penalty is taken with AcceptPenaltyKO. The exception is a TD after a
            ' change of possession on an OldPoss foul; that play stands through DeclinePenalty.
            If G.Play.KOPen And Not (G.Play.PenTeam = G.OldPoss And G.Poss = 1 - G.OldPoss And G.Play.TD) Then
                ' With AIOverRide on during normal play, the choice is only stored in
                ' AIPenDecision (2 accept KO, 1 decline, 0 accept) and is not applied.
                If glGlobalOpt.AIOverRide = False Or G.AutoPlay = True Or G.Viewing = True Then
                    AcceptPenaltyKO()
                Else
                    G.AIPenDecision = 2
                End If
            Else
                If glGlobalOpt.AIOverRide = False Or G.AutoPlay = True Or G.Viewing = True Then
                    DeclinePenalty()
                Else
                    G.AIPenDecision = 1
                End If
            End If 'this is TD
        Else
            If glGlobalOpt.AIOverRide = False Or G.AutoPlay = True Or G.Viewing = True Then
                AcceptPenalty()
            Else
                G.AIPenDecision = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when possession did not change, or when it changed on a safety. Any other
    ''' change of possession gives False, so the penalty is accepted.
    ''' </summary>
    Function fAIPenaltyKicking() As Boolean
        Dim G As c_Game = glGame(glGlobal.RTSGame)
        fAIPenaltyKicking = False
        If Not (G.Poss = G.OldPoss) Then
            If G.Play.SAF = True Then fAIPenaltyKicking = True
        End If
        If G.Poss = G.OldPoss Then fAIPenaltyKicking = True
    End Function

    ''' <summary>
    ''' Same flow as AIPenalty under college rules. PenNo 9 follows RoughingD1, and the
    ''' half-distance step also skips PlayType 0.
    ''' </summary>
    Sub AIPenaltyC()
        'PURPOSE: AI Penalty, college
        Dim G As c_Game = glGame(glGlobal.RTSGame)
        Dim l As Integer = G.Play.PenLength
        Dim bRough As Boolean = False

        Select Case G.Play.PenNo
            Case 5, 14, 15
                bRough = True
            Case 9
                bRough = glSeasonRules.RoughingD1
            Case 10, 11, 13
            Case 12
                bRough = True
            Case Else : If G.Play.PenNo = 23 Or G.Play.PenNo = 24 Then
                    bRough = True
                End If
        End Select

        Dim ImAt As Integer = G.YardLine
        If G.Play.PenNo = 4 Then 'if unsport, reset
            ImAt += G.Play.SOF
        End If
        If G.Play.PenNo <> 5 And G.Play.PlayType <> 0 Then '0 is non, 5 is dead ball
            If l < 0 Then
                Dim d As Integer = ImAt
                If d <= Math.Abs(l) * 2 Then l = d / 2 * -1
            Else
                Dim d As Integer = 100 - ImAt
                If d <= l * 2 Then l = d / 2
            End If
            If ImAt + l > 99 Then l = 99 - ImAt
            If ImAt + l < 1 Then l = ImAt - 1
        End If
        If G.Play.PenNo = 4 Then l -= G.Play.SOF 'remove affect
        Dim b As Boolean
        If G.Play.PenReturn <> 0 Then
            'grey option
            If G.Play.PenTeam = G.OldPoss Then
                b = fAIPenaltyReturnC()
            Else
                b = fAIPenaltyKickingC() 'only look for touchbacks
            End If
        ElseIf G.Play.PenTeam = G.OldPoss Then
            b = fAIPenaltyDefC(l)
        Else
            b = fAIPenaltyOffC(l, bRough)
        End If
        If b = True Then  'accept penalty
            If G.Play.KOPen And Not (G.Play.PenTeam = G.OldPoss And G.Poss = 1 - G.OldPoss And G.Play.TD) Then
                If glGlobalOpt.AIOverRide = False Or G.AutoPlay = True Or G.Viewing = True Then
                    AcceptPenaltyKO()
                Else
                    G.AIPenDecision = 2
                End If
            Else
                If glGlobalOpt.AIOverRide = False Or G.AutoPlay = True Or G.Viewing = True Then
                    DeclinePenalty()
                Else
                    G.AIPenDecision = 1
                End If
            End If 'this is TD
        Else
            If glGlobalOpt.AIOverRide = False Or G.AutoPlay = True Or G.Viewing = True Then
                AcceptPenalty()
            Else
                G.AIPenDecision = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears KOPen before assessing; AcceptPenaltyKO leaves it set. The play-by-play line is added
    ''' before AssessPenalty runs.
    ''' </summary>
    Sub AcceptPenalty()
        'PURPOSE: accepts the penalty
        ShowComm("Penalty\Penalty", "Accepted", "", False, False)
        glGame(glGlobal.RTSGame).Play.KOPen = False
        glGame(glGlobal.RTSGame).Play.DefDecline = False
        AddtoPlaybyPlay()
        Engine_Penalty.AssessPenalty()
        FireComm(False, False)
    End Sub

    Sub AcceptPenaltyKO()
        'PURPOSE: accepts the penalty
        'CALLED FROM: AutoPlay, French, Penalty
        ShowComm("Penalty\Penalty", "AcceptedKO", "", False, False)
        glGame(glGlobal.RTSGame).Play.DefDecline = False
        AddtoPlaybyPlay()
        Engine_Penalty.AssessPenalty()
        FireComm(False, False)
    End Sub

    ''' <summary>
    ''' True declines. A TD after a change of possession is kept. Penalties 11, 12, 15 and 23 stop
    ''' there, so they are declined only for that TD.
    ''' </summary>
    Function fAIPenaltyReturn() As Boolean
        'PURPOSE: the AI's call if penalty on the return
        'CALLED FROM: fAIPenaltyReturn, AIPenalty
        'NOTES: Only called when the defense has possession
        Dim G As c_Game = glGame(glGlobal.RTSGame)
        fAIPenaltyReturn = False
        If G.Play.TD = True And Not (G.Poss = G.OldPoss) Then fAIPenaltyReturn = True
        Select Case G.Play.PenNo
            Case 11, 12, 15, 23 : Exit Function 'roughing K (just live it)
        End Select
        If Not (G.Poss = G.OldPoss) Then
            ' When SOF is the spot where the return began, the whole return must beat the penalty
            ' yards; otherwise half the return must. Example: a 21-yard return against 10 yards
            ' gives 10.5, so the penalty is declined.
            If G.Play.SOF = G.YardLine - G.Play.ReturnYds Then
                If G.Play.ReturnYds > G.Play.PenLength Then fAIPenaltyReturn = True
            Else
                If G.Play.ReturnYds / 2 > G.Play.PenLength Then fAIPenaltyReturn = True
            End If
        End If
    End Function

    ''' <summary>
    ''' College copy of fAIPenaltyReturn with the same rules.
    ''' </summary>
    Function fAIPenaltyReturnC() As Boolean
        'PURPOSE: the AI's call if penalty on the return
        'CALLED FROM: fAIPenaltyReturn, AIPenalty
        'NOTES: Only called when the defense has possession
        Dim G As c_Game = glGame(glGlobal.RTSGame)
        fAIPenaltyReturnC = False

        If G.Play.TD And Not (G.Poss = G.OldPoss) Then fAIPenaltyReturnC = True
        Select Case G.Play.PenNo
            Case 11, 12, 15, 23 : Exit Function 'roughing K (just live it)
        End Select
        If Not (G.Poss = G.OldPoss) Then
            If G.Play.SOF = G.YardLine - G.Play.ReturnYds Then
                If G.Play.ReturnYds > G.Play.PenLength Then fAIPenaltyReturnC = True
            Else
                If G.Play.ReturnYds / 2 > G.Play.PenLength Then fAIPenaltyReturnC = True
            End If
        End If
    End Function

    Sub DeclinePenalty()
        'PURPOSE: declines the penalty
        'CALLED FROM: French to act out the penalty, modPenalty (multple 3rd down convert), modScore (multiple 3rd down convert)
        'NOTES: need this for 3rd down convert to do the calcuation later
        Dim G As c_Game = glGame(glGlobal.RTSGame)
        ShowComm("Penalty\Penalty", "Declined", "", False, False)
        G.Play.KOPen = False
        ' PenTeam and PenNo are copied before FinishPlay and written onto the newest play-by-play
        ' entry after it, so that entry keeps the declined foul.
        Dim m, z As Integer
        m = G.Play.PenTeam
        z = G.Play.PenNo
        G.Play.FlagDown = False
        ' A declined PenNo 21 also takes back one down.
        If G.Play.PenNo = 21 Then
            G.Down -= 1
        End If
        If G.Play.TD Then
            ShowComm("Other\Score", "TD", "", False, False)
            SetFilmColor(-4)
        End If
        FinishPlay(False)
        ' Needs at least one GAPBP entry by this point.
        glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenTeam = m
        glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenNo = z
    End Sub

    ''' <summary>
    ''' True keeps the play result (decline). bD1 is bRough from the caller. Penalties 15, 11, 9,
    ''' 12, 23 and 24 always return False, so they are accepted.
    ''' </summary>
    Function fAIPenaltyOffC(ByVal iDist As Integer, ByVal bD1 As Boolean) As Boolean
        'PURPOSE: If AI accepts the penalty (college)
        'CALLED FROM: fAIPenaltyOff, AccpetPenalty
        Dim G As c_Game = glGame(glGlobal.RTSGame)
        Dim bActualFGA As Boolean
        ' bActualFGA is True only for PenNo 3 on these play-by-play types. Other PenNo 3 plays
        ' skip the gain check below.
        If G.Play.PenNo = 3 Then
            Select Case glGA(glGlobal.RTSGame).GAPBP(G.PBPNo).Play
                Case 2, 3, 4, 9, 18, 23, 24, 26, 39
                    bActualFGA = True
            End Select
        End If
        ' Score margin from the side of the team in possession; a negative value means it trails.
        Dim iScored As Integer = glGA(glGlobal.RTSGame).Pts(0, G.Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - G.Poss)
        Dim b, bScored As Boolean
        b = False
        Select Case G.Play.PenNo
            Case 15, 11, 9, 12, 23, 24
                'bp
            Case Else
                'BEGIN XP CHECK

                If G.Play.NeedXP Then
                    ' An XP is kept only when it is good and Pt2Def is not set.
                    If G.Play.Good And Not glGA(glGlobal.RTSGame).GAPBP(G.PBPNo).Pt2Def Then bScored = True
                ElseIf G.Play.ThisPlay = 7 Then   'FG
                    ' A good FG is kept when GetSituation gives 0 or -1 inside 300 seconds of the
                    ' fourth. Quarters above 4 set bScored even on a miss, but the miss check
                    ' below clears it.
                    Select Case GetSituation()   'tied
                        Case 0, -1
                            If glGA(glGlobal.RTSGame).Quarter = 4 And G.Seconds < 300 And G.Play.Good Then bScored = True
                    End Select
                    If glGA(glGlobal.RTSGame).Quarter > 4 Then bScored = True
                    If glGA(glGlobal.RTSGame).Quarter = 2 And G.Seconds < 60 And G.Play.Good And G.YardLine < 91 Then bScored = True
                    If glGA(glGlobal.RTSGame).Quarter = 2 And fGetLastPlay() And G.Play.Good Then bScored = True

                    If bD1 = False Then
                        If iDist < G.Play.OriginalToGo Then
                            'I'm no long chancing scoring
                            If G.Play.Good = True Then bScored = True
                        End If
                    End If

                    ' A missed kick is never kept, whatever set bScored above.
                    If G.Play.Good = False Then bScored = False
                Else
                    If G.Poss = G.OldPoss Then
                        'offensive penalty

                        If G.Play.TD Then bScored = True

                        'KO AND PUNT RETURNS

                        If G.Play.PenNo = 3 Then
                            G.Play.PenNo = 3
                        End If

                        'punts
                        If bD1 = False Then


                            If Not (G.Play.PenNo = 3 And bActualFGA = False) Then

                                ' The play is kept only when the gain reaches both OriginalToGo
                                ' and the penalty distance.
                                If Not G.Play.ReturnYds < G.Play.OriginalToGo Then 'if enough or more
                                    If Not G.Play.ReturnYds < iDist Then 'ned to add back
                                        bScored = True
                                    End If
                                End If

                            End If

                        Else 'bd1=true

                            If G.Play.ThisPlay = 5 Then 'Punts
                                ' i is the spot counted from the other end. The punt stands only
                                ' when i is beyond OriginalYardLine.
                                Dim i As Integer = G.Play.ReturnYds + G.YardLine
                                i = 100 - i

                                If i > G.Play.OriginalYardLine Then bScored = True

                            Else

                                If G.Play.ReturnYds >= iDist Then 'if return is greater or equal to iDist
                                    If G.Play.ReturnYds >= G.Play.OriginalToGo Then 'then enuogh for FD
                                        bScored = True
                                    End If
                                End If

                            End If

                            ' Example: ReturnYds 20, PenLength 5, OriginalToGo 10 and Down 2 give
                            ' e1 15 and e2 -10. Since 25 > 8, the play is kept.
                            If G.Down < 3 And G.Play.PenNo = 5 Then                              'KO = 2
                                Dim e1 As Integer = G.Play.ReturnYds - G.Play.PenLength
                                Dim e2 As Integer = G.Play.OriginalToGo - G.Play.ReturnYds
                                If e1 - e2 > 4 * G.Down Then
                                    bScored = True

                                End If
                            End If

                        End If


                    Else
                        'KO or punts

                        If G.Play.ThisPlay = 5 Then 'punts
                            If bD1 = False Then
                                If iDist < G.Play.OriginalToGo Then
                                    'punt
                                    If G.Play.TB Then
                                        ' A touchback counts as 20 return yards. The punt is kept
                                        ' only if the net exceeds 45 and the penalty is at most 5
                                        ' yards.
                                        If G.Play.PuntLength - 20 > 45 And iDist <= 5 Then bScored = True
                                    Else
                                        If G.Play.PuntLength - G.Play.ReturnYds > 45 And iDist <= 5 Then bScored = True 'kicking team errored/chickened out
                                    End If
                                    ' Inside the 10, the result is kept whenever the penalty is
                                    ' shorter than OriginalToGo.
                                    If G.YardLine < 10 Then bScored = True
                                End If
                            End If
                        Else
                            If G.Play.SAF Then 'safety
                                ' A safety is kept unless the team trails by 3 or more in the last
                                ' 120 seconds of the fourth with YardLine past 50.
                                If iScored < -2 And glGA(glGlobal.RTSGame).Quarter = 4 And G.Seconds < 120 And G.YardLine > 50 Then
                                    bScored = False 'do not take it on their half if I'm down by 3+ in the last 2 min
                                Else
                                    bScored = True
                                End If
                            End If
                        End If
                    End If
                End If
        End Select
        b = bScored
        Return b
    End Function

    ''' <summary>
    ''' Runs when OldPoss fouled; True declines. PenNo 16 and 10 both return False, so those
    ''' penalties are accepted.
    ''' </summary>
    Function fAIPenaltyDefC(ByVal iDist As Integer) As Boolean
        'PURPOSE: AI's call if Defense penalty called on the down (college)
        'NOTES: bScore true means I'll scored, false is I won't
        'CALLED FROM: students, penalty
        Dim G As c_Game = glGame(glGlobal.RTSGame)
        Dim b As Boolean = False, bScored As Boolean
        'BEGIN XP CHECK

        Select Case G.Play.PenNo
            Case 16 : Exit Function 'timeout
            Case 10 : GoTo 1 'fair catch; never flagged
        End Select

        If G.Play.NeedXP Then
            ' A try that failed or carries Pt2Def is declined, so the miss stands.
            If Not G.Play.Good Or glGA(glGlobal.RTSGame).GAPBP(G.PBPNo).Pt2Def Then
                bScored = True 'FG were AS WRONG...it is now if they miss it
            End If
        ElseIf G.Play.ThisPlay = 7 Then
            If Not G.Play.Good Then bScored = True

        Else 'no one will challange the score unless it meant something
            'ACCEPT PENALTY IS IF I WILL GET MY SCORE; SO IF I SCORED; IF IMADE FG; IF IFD..
            If G.Poss = G.OldPoss Then
                ' PenNo 20 is accepted unless the play lost 5 or more yards.
                If G.Play.PenNo = 20 Then
                    If G.Play.ReturnYds > -5 Then Exit Function 'no PoV
                End If

                If G.Play.ThisPlay = 5 Then
                    If G.Play.PenNo = 14 Then bScored = True
                Else
                    ' On downs 1 and 2, a penalty of 5 yards or less is declined when the play
                    ' already went badly, and a longer one is declined after a loss of 5 or more.
                    ' Example: first down, -6 yards and a 10-yard penalty give a decline.
                    Select Case G.Down
                        Case 1
                            If G.ToGo - G.Play.ReturnYds > 10 Or G.Play.ReturnYds < 0 Then
                                'no reason to fight this
                                If Math.Abs(iDist) <= 5 Then bScored = True 'There is a decent chance here
                            End If

                            If G.Play.ReturnYds < -4 Then 'lost considerable yards
                                If Math.Abs(iDist) > 5 Then bScored = True
                            End If
                        Case 2
                            If G.ToGo - G.Play.ReturnYds > 15 Or G.Play.ReturnYds < 0 Then  'they just threw the ball away
                                'no reason to fight
                                If Math.Abs(iDist) <= 5 Then bScored = True 'There is a decent chance here
                            End If

                            If G.Play.ReturnYds < -4 Then 'lost considerable yards
                                If Math.Abs(iDist) > 5 Then bScored = True
                            End If
                        Case 3
                            ' On third or fourth down short of the line to gain, the penalty is
                            ' declined so the next down comes.
                            If G.ToGo - G.Play.ReturnYds > 0 Then bScored = True
                            ' ImAt is the kick distance including FGDist. The penalty is accepted
                            ' instead when ImAt is under 40 and the penalty exceeds 5 yards, or
                            ' when it pushes a kick within K.LNG out of reach. Example: ImAt 48,
                            ' LNG 52 and iDist -10 give 58, so the penalty is accepted.
                            Dim ImAt As Integer = 100 - G.YardLine + G.FGDist 'maxfg
                            If ImAt < 40 Then  'NOT going to take it here
                                If Math.Abs(iDist) > 5 Then
                                    bScored = False
                                End If
                            End If
                            If ImAt <> 0 Then
                                If ImAt <= G.Players(G.Poss).Players(G.Kick(G.Poss)).K.LNG _
                                And ImAt + Math.Abs(iDist) > G.Players(G.Poss).Players(G.Kick(G.Poss)).K.LNG Then bScored = False
                            End If
                        Case 4
                            If G.ToGo - G.Play.ReturnYds > 0 Then bScored = True
                    End Select

                    ' An offensive TD never stands; the penalty is always accepted.
                    If G.Play.TD Then bScored = False 'do not accept a TD real team
                End If

            Else
                'Defensive Team changes possession

                If G.Play.ThisPlay = 5 Then 'Punts
                    ' After a punt with a change of possession, decline when YardLine is over 10
                    ' or on a touchback. Accept instead when the net punt reaches 45 without a
                    ' touchback.
                    If G.YardLine > 10 Or G.Play.TB Then bScored = True 'still away from the end zone
                    If G.Play.TB = False Then
                        If G.Play.PuntLength - G.Play.ReturnYds >= 45 Then bScored = False
                    End If
                Else
                    ' A safety is accepted; every other change-of-possession play is declined.
                    If G.Play.SAF Then
                        bScored = False
                    ElseIf G.Play.TD Then
                        bScored = True
                    Else
                        bScored = True
                    End If
                End If
            End If
        End If
1:      b = bScored
        Return b
    End Function

    Function fAIPenaltyKickingC() As Boolean
        Dim G As c_Game = glGame(glGlobal.RTSGame)
        fAIPenaltyKickingC = False
        If Not (G.Poss = G.OldPoss) Then
            If G.Play.SAF = True Then fAIPenaltyKickingC = True
        End If
        If G.Poss = G.OldPoss Then fAIPenaltyKickingC = True
    End Function

    ''' <summary>
    ''' Pro version; True declines. With DefDecline set in the fourth quarter it declines at once.
    ''' </summary>
    Function fAIPenaltyOff(ByVal iDist As Integer, ByVal bD1 As Boolean) As Boolean
        'PURPOSE: If AI accepts the penalty
        'CALLED FROM: fAIPenaltyOff, AccpetPenalty
        Dim G As c_Game = glGame(glGlobal.RTSGame)
        Dim iScored As Integer = glGA(glGlobal.RTSGame).Pts(0, G.Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - G.Poss)
        Dim b As Boolean, bScored As Boolean, e As Integer
        b = False

        If G.Play.DefDecline Then
            If glGA(glGlobal.RTSGame).Quarter = 4 Then
                b = True
                Return b
            End If
        End If


        Select Case G.Play.PenNo
            Case 15, 11, 9, 12, 23, 24
                'bp
            Case Else
                'BEGIN XP CHECK

                If G.Play.NeedXP Then
                    If G.Play.Good Then bScored = True
                ElseIf G.Play.ThisPlay = 7 Then   'FG
                    Select Case GetSituation()   'tied
                        Case 0, -1
                            If glGA(glGlobal.RTSGame).Quarter = 4 And G.Seconds < 300 And G.Play.Good Then bScored = True
                    End Select
                    If glGA(glGlobal.RTSGame).Quarter > 4 And G.Play.Good Then bScored = True
                    If glGA(glGlobal.RTSGame).Quarter = 2 And G.Seconds < 60 And G.Play.Good And G.YardLine < 91 Then bScored = True
                    If glGA(glGlobal.RTSGame).Quarter = 2 And fGetLastPlay() And G.Play.Good Then bScored = True

                    If bD1 = False Then
                        If iDist < G.Play.OriginalToGo Then
                            'I'm no long chancing scoring
                            If G.Play.Good = True Then bScored = True
                        End If
                    End If

                    If G.Play.Good = False Then bScored = False
                Else
                    If G.Poss = G.OldPoss Then
                        'offensive penalty

                        Dim bExtra As Boolean = False
                        'KO AND PUNT RETURNS
                        If G.Play.PenNo = 3 Then
                            Select Case glGA(glGlobal.RTSGame).GAPBP(G.PBPNo).Play
                                Case 2, 3, 4, 9, 18, 23, 24, 26, 39
                                Case Else : bExtra = True
                            End Select
                        End If

                        ' Fumble yards count toward the gain.
                        e = G.Play.ReturnYds + glGA(glGlobal.RTSGame).GAPBP(G.PBPNo).FumbleYds
                        If G.Play.TD Then bScored = True
                        If bD1 = False Then

                            If Not e < G.Play.OriginalToGo Then 'if enough or more
                                If Not e < iDist Then 'ned to add back
                                    bScored = True
                                End If
                            End If
                            If bExtra = True And bScored = True And G.Play.TD = False Then bScored = False
                        Else
                            'BD1

                            If e >= iDist Then 'if return is greater or equal to iDist
                                If e >= G.Play.OriginalToGo Then 'then enuogh for FD
                                    bScored = True
                                End If
                            End If


                            If G.Down < 3 And G.Play.PenNo = 5 Then                              'KO = 2
                                Dim ye1 As Integer = e - G.Play.PenLength
                                Dim e2 As Integer = G.Play.OriginalToGo - e
                                If ye1 - e2 > 4 * G.Down Then
                                    bScored = True
                                End If
                            End If
                            If bExtra = True And bScored = True And G.Play.TD = False Then bScored = False


                        End If


                    Else
                        'KO or punts

                        If G.Play.ThisPlay = 5 Then 'punts
                            If bD1 = False Then
                                If iDist < G.Play.OriginalToGo Then
                                    'punt
                                    If G.Play.TB Then
                                        If G.Play.PuntLength - 20 > 45 And iDist <= 5 Then bScored = True
                                    Else
                                        e = G.Play.ReturnYds
                                        ' On a kickoff penalty, the penalty distance comes off the
                                        ' return before the net check against 45.
                                        If G.Play.KOPen Then e -= iDist
                                        If G.Play.PuntLength - e > 45 And iDist <= 5 Then bScored = True 'kicking team errored/chickened out
                                    End If
                                    If G.YardLine < 10 Then bScored = True
                                End If
                            End If
                            If G.ScoringTeam = 1 Then
                                G.ScoringTeam = G.ScoringTeam
                            End If
                            ' A safety scored by the team other than OldPoss is always kept.
                            If G.Play.SAF And G.ScoringTeam = 1 - G.OldPoss Then bScored = True
                        Else
                            If G.Play.SAF Then
                                If iScored < -2 And glGA(glGlobal.RTSGame).Quarter = 4 And G.Seconds < 120 And G.YardLine > 50 Then
                                    bScored = False 'do not take it on their half if I'm down by 3+ in the last 2 min
                                Else
                                    bScored = True
                                End If
                            End If
                        End If
                    End If
                End If
        End Select
        b = bScored
        Return b
    End Function

    ''' <summary>
    ''' Runs when OldPoss fouled; True declines. PenNo 16 and 21 are accepted. PenNo 20 is accepted
    ''' unless the loss, including fumble yards, is 5 or more.
    ''' </summary>
    Function fAIPenaltyDef(ByVal iDist As Integer) As Boolean
        'PURPOSE: AI's call if Defense penalty called on the down
        'NOTES: bScore true means I'll scored, false is I won't
        'CALLED FROM: students, penalty

        Dim G As c_Game = glGame(glGlobal.RTSGame)
        Dim b As Boolean = False, bScored As Boolean
        'BEGIN XP CHECK
        Dim iVal As Integer

        Select Case G.Play.PenNo
            Case 16 : Exit Function 'timeout
            Case 21 : GoTo 1 'fair catch; never flagged
        End Select


        If G.Play.NeedXP Then
            If Not G.Play.Good Then bScored = True
        ElseIf G.Play.ThisPlay = 7 Then
            If Not G.Play.Good Then bScored = True

        Else 'no one will challange the score unless it meant something
            'ACCEPT PENALTY IS IF I WILL GET MY SCORE; SO IF I SCORED; IF IMADE FG; IF IFD..
            If G.Poss = G.OldPoss Then
                iVal = G.Play.ReturnYds + glGA(glGlobal.RTSGame).GAPBP(G.PBPNo).FumbleYds
                If G.Play.PenNo = 20 Then
                    If iVal > -5 Then Exit Function 'no PoV
                End If

                Select Case G.Down
                    Case 1
                        If G.ToGo - iVal > 10 Or iVal < 0 Then
                            'no reason to fight this
                            If Math.Abs(iDist) <= 5 Then bScored = True 'There is a decent chance here
                        End If

                        If iVal < -4 Then 'lost considerable yards
                            If Math.Abs(iDist) > 5 Then bScored = True
                        End If
                    Case 2
                        If G.ToGo - iVal > 15 Or iVal < 0 Then  'they just threw the ball away
                            'no reason to fight
                            If Math.Abs(iDist) <= 5 Then bScored = True 'There is a decent chance here
                        End If

                        If iVal < -4 Then 'lost considerable yards
                            If Math.Abs(iDist) > 5 Then bScored = True
                        End If
                    Case 3
                        If G.ToGo - iVal > 0 Then bScored = True
                        ' Kick range comes from fGetMaxLength(-1), under the same rule that
                        ' accepts a penalty pushing the kick out of range.
                        Dim iMaxFG As Integer = fGetMaxLength(-1)
                        Dim ImAt As Integer = 100 - G.YardLine + G.FGDist
                        If ImAt < 40 Then  'low percentage of making field goal; NOT going to take it here
                            If Math.Abs(iDist) > 5 Then
                                bScored = False
                            End If
                        End If
                        If ImAt <= iMaxFG And ImAt + Math.Abs(iDist) > iMaxFG Then bScored = False
                    Case 4
                        If G.ToGo - iVal > 0 Then bScored = True
                End Select

                If G.Play.TD Then bScored = False 'do not accept a TD real team

            Else
                'Defensive Team changes possession

                If G.Play.ThisPlay = 5 Then 'Punts
                    If G.YardLine > 10 Or G.Play.TB Then bScored = True 'still away from the end zone
                    ' A touchback counts as 20, and the penalty distance is subtracted on a
                    ' kickoff penalty. A net of 40 or more accepts the penalty; college uses 45.
                    iVal = G.Play.ReturnYds
                    If G.Play.TB Then iVal = 20
                    If G.Play.KOPen = True Then iVal -= iDist
                    If G.Play.PuntLength - iVal >= 40 Then bScored = False 'max punt
                Else
                    If G.Play.SAF Then
                        bScored = False
                    ElseIf G.Play.TD Then
                        bScored = True
                    Else
                        If G.Play.PenNo = 20 Then G.Play.PenNo = G.Play.PenNo

                        bScored = True  'hey, they did it...i would do it, too
                    End If
                End If
            End If
        End If
1:      b = bScored
        Return b
    End Function

End Module
