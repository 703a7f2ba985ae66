''' <summary>
''' Builds scouting profiles that rate a team on a one-to-seven scale in each football category.
''' GetTeamProfileNew reads the season-wide schedule, player, defender and team lists for team sT.
''' It reduces each category to an average weighted by attempts or carries, maps that average
''' through a fixed band table into glProfile.ProfileO, and calls the matching Get…Threat routine,
''' which writes four-digit player UIDs into the profile's threat strings. GetDefenseProfile does
''' similar banding for one side of the current game, mixing that side's roster with weather and the
''' opposing side's ratings. The threat routines write into glProfile, so GetTeamProfileNew must
''' create it before they run.
''' </summary>
Module Database_ProfileV9
    ''' <summary>
    ''' Rebuilds glProfile for team sT. Only players inside the roster window of the team's first
    ''' unarchived game count toward player-based bands, while the run, pass, long-pass,
    ''' interception, sack, fumble, penalty and CG bands come straight from glTeamDB(sT).
    ''' </summary>
    Sub GetTeamProfileNew(ByVal sT As Integer)
        Dim College As Integer = 0
        ' College raises every RB band threshold by 3. For example, a weighted run value of 14
        ' gives RB 3 normally (it is under 15), but under college rules it is under 12 + 3 = 15
        ' and gives RB 1.
        If glUserOpt.College = True Then College = 3
        Dim TCatches As Single = 0
        Dim CurWeek As Integer = 0
        ' Index 0 is skipped here and in every list below. CurWeek becomes the week of the first
        ' unarchived game in list order where sT is either side. If no game matches, CurWeek stays
        ' 0, and the window test below then admits only players whose GIn is 0.
        For i = 1 To glScheduleDB.Count - 1
            If Not glScheduleDB(i).Archived Then
                If glScheduleDB(i).t(0) = sT Or glScheduleDB(i).t(1) = sT Then
                    CurWeek = glScheduleDB(i).Week
                    Exit For
                End If
            End If
        Next
        Dim Cat As Single
        Dim Total As Single

        ' Offense Key
        'WR
        Dim PassYds As Single
        Dim PassAtt As Integer
        Dim TRuns As Single
        Dim tLen As Boolean
        Dim QBPct As Single
        Dim QBInt As Single
        Dim Score As Single
        Dim Scramble As Single
        Dim LongPass As Single
        Dim Wind As Single
        Dim KickAtt As Integer
        Dim KickRat As Single
        Dim KickLng As Single
        Dim TDs As Single
        Dim DefSum As Integer
        Dim DefCnt As Integer

        ' This first pass only totals the weights: passing attempts of QBs, and catches of
        ' receivers with CPG above 0 and CPGS of 0. The second pass needs these totals as
        ' divisors, so the two loops cannot be merged.
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT Then
                    ' Roster window: a zero GOut or GIn means no limit. Otherwise the player must
                    ' leave no earlier than CurWeek and arrive no later than it. With CurWeek 6, a
                    ' player with GIn 8 is skipped, and a player with GOut 6 still counts.
                    If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                        If .QB.IsQB Then
                            PassAtt += .QB.ATTS
                        End If
                        If .Rec.CPG > 0 And .Rec.CPGS = 0 Then
                            TCatches += .Rec.CPG
                        End If
                    End If
                End If
            End With
        Next
        ' Each receiver contributes in proportion to his share of TCatches. For example, receivers
        ' with CPG 6 and 4, PCRS 3 and 1, and PCRL 0 give PassYds 3*6/10 + 1*4/10 = 2.2. PCRL
        ' counts a third toward PassYds but in full toward TRuns, and only for receivers whose
        ' Rec.Pos is positive.
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT Then
                    If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                        If .Rec.CPG > 0 And .Rec.CPGS = 0 Then
                            PassYds += (.Rec.PCRS * .Rec.CPG) / TCatches
                            PassYds += (.Rec.PCRL / 3 * .Rec.CPG) / TCatches
                            If .Rec.Pos > 0 Then TRuns += (.Rec.PCRL * .Rec.CPG) / TCatches
                            ' A single counted receiver with Yds(1) equal to 5 is enough to turn
                            ' on the long-pass (QBL) band further down.
                            If .Rec.Yds(1) = 5 Then tLen = True
                        End If
                    End If
                End If
            End With
        Next
        ' A fresh profile object, so every band and threat string below starts from the defaults
        ' of c_TeamProfile.
        glProfile = New c_TeamProfile()
        With glProfile.ProfileO
            'WR
            Select Case PassYds * 10
                Case Is <= 1
                    .WR = 1
                Case Is <= 6
                    .WR = 2
                Case Is < 15
                    .WR = 3
                Case Is < 27
                    .WR = 4
                Case Is < 39
                    .WR = 5
                Case Is < 51
                    .WR = 6
                Case Else
                    .WR = 7
            End Select
        End With

        PassYds = 0

        ' Each QB statistic is weighted by that QB's share of PassAtt. For two QBs with ATTS 300
        ' and 100 and PC(3) 60 and 50, QBPct = 60*300/400 + 50*100/400 = 45 + 12.5 = 57.5, which
        ' gives QB 5 below.
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT Then
                    If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                        If .QB.IsQB Then
                            QBPct += .QB.PC(3) * .QB.ATTS / PassAtt
                            Total += .QB.PC(1) * .QB.ATTS / PassAtt
                            QBInt += .QB.Intercept * .QB.ATTS / PassAtt
                            ' Score is pressure resistance times sack avoidance. A QB with HUR 50
                            ' and Sack 90 alone gives (10 - 5) * (100 - 90) = 50.
                            Score += (10 - .QB.HUR / 10) * (100 - .QB.Sack) * .QB.ATTS / PassAtt
                            ' For a QB with HUR 50, SCR 4 and RB.RPG 4 alone, Scramble = 5 * 4 *
                            ' (1 + 4) / 5 = 20, which is under 28, so QBM is 5.
                            Scramble += (10 - .QB.HUR / 10) * .QB.SCR * (1 + .RB.RPG) / 5 * .QB.ATTS / PassAtt
                        End If
                    End If
                End If
            End With
        Next
        With glProfile.ProfileO
            ' Each Select Case takes the first case that matches, so the less-than bounds must
            ' stay in ascending order for the bands to come out right.
            Select Case QBPct
                Case Is < 46
                    .QB = 1
                Case Is < 49
                    .QB = 2
                Case Is < 52
                    .QB = 3
                Case Is < 55
                    .QB = 4
                Case Is < 58
                    .QB = 5
                Case Is < 61
                    .QB = 6
                Case Else
                    .QB = 7
            End Select

            Select Case QBInt
                Case Is < 96
                    .QBI = 1
                Case Is < 97
                    .QBI = 2
                Case Is < 98
                    .QBI = 3
                Case Is < 99
                    .QBI = 4
                Case Is < 100
                    .QBI = 5
                Case Is < 101
                    .QBI = 6
                Case Else
                    .QBI = 7
            End Select

            Select Case Scramble
                Case Is < 3
                    .QBM = 1
                Case Is < 4
                    .QBM = 2
                Case Is < 7
                    .QBM = 3
                Case Is < 14
                    .QBM = 4
                Case Is < 28
                    .QBM = 5
                Case Is < 53
                    .QBM = 6
                Case Else
                    .QBM = 7
            End Select
            ' This table runs backward: a low Score gives a high QBS. The Score of 50 from the
            ' earlier example falls under 57 and gives QBS 5, while anything at 108 or above gives
            ' QBS 1.
            Select Case Score
                Case Is < 32
                    .QBS = 7
                Case Is < 44
                    .QBS = 6
                Case Is < 57
                    .QBS = 5
                Case Is < 76
                    .QBS = 4
                Case Is < 92
                    .QBS = 3
                Case Is < 108
                    .QBS = 2
                Case Else
                    .QBS = 1
            End Select
            ' QBL defaults to 1 and is banded only when a receiver flagged tLen. LongPass adds the
            ' attempt-weighted PC(1) to TRuns. For example, 12 + 5 = 17 is under 18, so QBL is 3.
            .QBL = 1
            If tLen = True Then
                LongPass = Total
                LongPass += TRuns
                Select Case LongPass 'This is QBL
                    Case Is < 10
                        .QBL = 1
                    Case Is < 14
                        .QBL = 2
                    Case Is < 18
                        .QBL = 3
                    Case Is < 22
                        .QBL = 4
                    Case Is < 26
                        .QBL = 5
                    Case Is < 30
                        .QBL = 6
                    Case Else
                        .QBL = 7
                End Select
            End If
        End With
        ' TCatches is reused here as total carries (RPG) over backs with a positive RB.Pos and an
        ' RPGS of 0. It must be reset first, or the receiver total from above would dilute the
        ' weights.
        TCatches = 0
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT Then
                    If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                        If .RB.Pos > 0 And .RB.RPGS = 0 Then
                            TCatches += .RB.RPG
                        End If
                    End If
                End If
            End With
        Next
        PassYds = 0
        ' With no qualifying carries the loop is skipped and PassYds stays 0, so the RB band below
        ' resolves to 1 rather than dividing by zero.
        If TCatches > 0 Then
            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .Team = sT Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            If .RB.Pos > 0 And .RB.RPGS = 0 Then
                                ' Each back's run value is the result of fGetRun for his BaseRat
                                ' and team, plus Wind, plus RatA counted twice, plus LGR. That
                                ' value is weighted by his share of total carries.
                                PassYds += ((fGetRun(.RB.BaseRat, sT) + Wind + (.RB.RatA * 2) + .RB.LGR) * .RB.RPG) / TCatches
                            End If
                        End If
                    End If
                End With
            Next
        End If
        With glProfile.ProfileO
            Select Case PassYds
                Case Is < 12 + College
                    .RB = 1
                Case Is < 13 + College
                    .RB = 2
                Case Is < 15 + College
                    .RB = 3
                Case Is < 17 + College
                    .RB = 4
                Case Is < 19 + College
                    .RB = 5
                Case Is < 21 + College
                    .RB = 6
                Case Else
                    .RB = 7
            End Select
        End With

        ' Total field goal attempts over active kickers. This is the divisor for the two weighted
        ' kicking averages in the next loop.
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT And .K.FG_Att > 0 Then
                    If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                        KickAtt += .K.FG_Att
                    End If
                End If
            End With
        Next
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT And .K.FG_Att > 0 Then
                    If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                        ' For example, a kicker with R30 80 on 30 attempts and one with R30 60 on
                        ' 10 attempts give KickRat 80*30/40 + 60*10/40 = 60 + 15 = 75, which is
                        ' under 82, so fg is 5.
                        KickRat += (.K.R30 * .K.FG_Att) / KickAtt
                        KickLng += (.K.LNG * .K.FG_Att) / KickAtt
                    End If
                End If
            End With
        Next
        With glProfile.ProfileO
            Select Case KickRat
                Case Is < 35
                    .fg = 1
                Case Is < 49
                    .fg = 2
                Case Is < 61
                    .fg = 3
                Case Is < 74
                    .fg = 4
                Case Is < 82
                    .fg = 5
                Case Is < 88
                    .fg = 6
                Case Else
                    .fg = 7
            End Select
            ' KickLng is the attempt-weighted LNG. It is banded on its own scale, so a kicker can
            ' rate high on accuracy and low on distance.
            Select Case KickLng 'This is FGL
                Case Is < 33
                    .FGL = 1
                Case Is < 44
                    .FGL = 2
                Case Is < 47
                    .FGL = 3
                Case Is < 51
                    .FGL = 4
                Case Is < 53
                    .FGL = 5
                Case Is < 55
                    .FGL = 6
                Case Else
                    .FGL = 7
            End Select
        End With
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT And .K.FG_Att > 0 Then
                    If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                        If .K.FG_Att >= (KickAtt / 2) And glProfile.ProfileO.fg > 5 Then glProfile.ProfileO.KThreat &= Right("0000" & Format(.UID, ""), 4)
                    End If
                End If
            End With
        Next
        ' GetKThreat sets KThreat to the active kicker with the highest K.PV, using CurWeek as the
        ' roster week.
        GetKThreat(sT, CurWeek)
        'get P Threat
        KickAtt = 0
        KickRat = 0
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT And .P.P_Att > 0 Then
                    If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                        KickAtt += .P.P_Att
                    End If
                End If
            End With
        Next
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT And .P.P_Att > 0 Then
                    If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                        ' Attempt-weighted punter Rating. For example, one punter with Rating 7 on
                        ' all attempts gives KickRat 7, which is under 8, so Punt is 4.
                        KickRat += (.P.Rating * .P.P_Att) / KickAtt
                    End If
                End If
            End With
        Next
        With glProfile.ProfileO
            Select Case KickRat
                Case Is < 3
                    .Punt = 1
                Case Is < 4
                    .Punt = 2
                Case Is < 6
                    .Punt = 3
                Case Is < 8
                    .Punt = 4
                Case Is < 9
                    .Punt = 5
                Case Is < 11
                    .Punt = 6
                Case Else
                    .Punt = 7
            End Select

            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .Team = sT And .P.P_Att > 0 Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            If .P.P_Att >= (KickAtt / 2) And glProfile.ProfileO.Punt > 5 Then glProfile.ProfileO.PThreat &= Right("0000" & Format(.UID, ""), 4)
                        End If
                    End If
                End With
            Next
            ' GetPThreat fills PThreat the same way, keyed on P.PV.
            GetPThreat(sT, CurWeek)

            ' This band is inverted: a lower rounded RunDef gives a higher RD. A rounded value of
            ' 2 is under 3 and gives RD 3, and 4 or above gives RD 1.
            Select Case fRoundMe0(glTeamDB(sT).RunDef) 'This is RD
                Case Is < -3
                    .RD = 7
                Case Is < -2
                    .RD = 6
                Case Is < -1
                    .RD = 5
                Case Is < 1
                    .RD = 4
                Case Is < 3
                    .RD = 3
                Case Is < 4
                    .RD = 2
                Case Else
                    .RD = 1
            End Select

            ' PC is banded without rounding, so a fraction lands by the less-than bounds. For
            ' example, 1.9 is under 2 and gives PD 4, while 2.0 gives PD 3.
            Select Case glTeamDB(sT).PC 'This is PD
                Case Is < -6
                    .PD = 7
                Case Is < -3
                    .PD = 6
                Case Is < -1
                    .PD = 5
                Case Is < 2
                    .PD = 4
                Case Is < 4
                    .PD = 3
                Case Is < 6
                    .PD = 2
                Case Else
                    .PD = 1
            End Select

            ' Cat blends the two pass-defense ratings 80/20 and then shifts by the trimmed Yds
            ' code. For example, MLPD 2 and LPD 1 give 1.8. With Yds "5+" that becomes 2.8, which
            ' reaches the Else case, so LPD is 1.
            Cat = ((glTeamDB(sT).MLPD * 0.8) + (glTeamDB(sT).LPD * 0.2))
            Select Case Trim(glTeamDB(sT).Yds)
                Case "4+5+"
                    Cat += 4
                Case "4-5-"
                    Cat -= 4
                Case "5+"
                    Cat += 1
                Case "5-"
                    Cat -= 1
            End Select
            ' Between -1 and 0.2, only exactly -1 gives LPD 5. A Cat of -0.5 skips that equality
            ' case and gives LPD 4.
            Select Case Cat
                Case Is < -2.4
                    .LPD = 7
                Case Is < -1
                    .LPD = 6
                Case Is = -1
                    .LPD = 5
                Case Is < 0.2
                    .LPD = 4
                Case Is < 2.4
                    .LPD = 3
                Case Is < 2.6
                    .LPD = 2
                Case Else
                    .LPD = 1
            End Select

            ' The rounded interception value is matched exactly from -2 to 2, which stores 2 to 6
            ' in .id. Anything below -2 gives 1, and anything above 2 gives 7.
            Select Case fRoundMe0(glTeamDB(sT).Intercept) 'This is PI
                Case Is < -2
                    .id = 1
                Case Is = -2
                    .id = 2
                Case Is = -1
                    .id = 3
                Case Is = 0
                    .id = 4
                Case Is = 1
                    .id = 5
                Case Is = 2
                    .id = 6
                Case Else
                    .id = 7
            End Select
            ' Higher Sack ratings give a higher sD. For example, 5 is under 9 and gives sD 5.
            Select Case glTeamDB(sT).Sack 'This is SD
                Case Is < -13
                    .sD = 1
                Case Is < -8
                    .sD = 2
                Case Is < -3
                    .sD = 3
                Case Is < 3
                    .sD = 4
                Case Is < 9
                    .sD = 5
                Case Is < 16
                    .sD = 6
                Case Else
                    .sD = 7
            End Select
            ' The fumble rate as a fraction of 100, times the lost-fumble figure. OffFumb 50 and
            ' OffFumbL 40 give 20, which is under 22, so OFumble is 5. The band is inverted, so a
            ' low product rates high.
            Select Case (glTeamDB(sT).OffFumb / 100) * glTeamDB(sT).OffFumbL 'This is OFumble
                Case Is < 14
                    .OFumble = 7
                Case Is < 17
                    .OFumble = 6
                Case Is < 22
                    .OFumble = 5
                Case Is < 28
                    .OFumble = 4
                Case Is < 34
                    .OFumble = 3
                Case Is < 41
                    .OFumble = 2
                Case Else
                    .OFumble = 1
            End Select
            ' DFumble and DFumbleL use separate threshold sets that differ only in their middle
            ' bounds.
            Select Case glTeamDB(sT).DefFumb 'This is DFumble
                Case Is < -16
                    .DFumble = 1
                Case Is < -10
                    .DFumble = 2
                Case Is < -4
                    .DFumble = 3
                Case Is < 4
                    .DFumble = 4
                Case Is < 11
                    .DFumble = 5
                Case Is < 19
                    .DFumble = 6
                Case Else
                    .DFumble = 7
            End Select

            Select Case glTeamDB(sT).DefFumbL 'This is DFumbleL
                Case Is < -16
                    .DFumbleL = 1
                Case Is < -10
                    .DFumbleL = 2
                Case Is < -3
                    .DFumbleL = 3
                Case Is < 5
                    .DFumbleL = 4
                Case Is < 11
                    .DFumbleL = 5
                Case Is < 17
                    .DFumbleL = 6
                Case Else
                    .DFumbleL = 7
            End Select
            .RBThreat = ""

            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .Team = sT And .RB.RPG > 10 Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            TCatches = 0
                            PassYds = fGetRun(.RB.BaseRat, sT) + Wind + (.RB.RatA * 2) + .RB.LGR
                            Select Case PassYds + 4
                                Case Is < 14
                                    TCatches = 1
                                Case Is < 17
                                    TCatches = 2
                                Case Is < 19
                                    TCatches = 3
                                Case Is < 21
                                    TCatches = 4
                                Case Is < 23
                                    TCatches = 5
                                Case Is < 25
                                    TCatches = 6
                                Case Else
                                    TCatches = 7
                            End Select
                            If TCatches > 4 Then glProfile.ProfileO.RBThreat &= Right("0000" & Format(.UID, ""), 4)
                        End If
                    End If
                End With
            Next
            GetRBThreat(sT, CurWeek)

            .WRThreat = ""
            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .Team = sT And .Rec.CPG > 3 Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            TCatches = 0
                            PassYds = .Rec.PCRS + (.Rec.PCRL / 3)
                            Select Case PassYds
                                Case Is <= 1
                                    TCatches = 1
                                Case Is <= 2
                                    TCatches = 2
                                Case Is < 3
                                    TCatches = 3
                                Case Is < 6
                                    TCatches = 4
                                Case Is < 10
                                    TCatches = 5
                                Case Is < 12
                                    TCatches = 6
                                Case Else
                                    TCatches = 7
                            End Select
                            If TCatches > 4 Then
                                If .RB.Pos > 0 Then
                                    glProfile.ProfileO.WRThreat &= Right("0000" & Format(.UID, ""), 4)
                                Else
                                    glProfile.ProfileO.WRThreat &= Right("0000" & Format(.UID, ""), 4)
                                End If
                            End If
                        End If
                    End If
                End With
            Next
            GetWRThreat(sT, CurWeek)

            ' IDThreat is cleared here, and TCatches is zeroed before being reused for return
            ' totals.
            .IDThreat = ""
            TCatches = 0
            ' Each active defender with a positive DefPos is scored by averaging whichever of
            ' RunDef, PCDef, MPCDef and LPCDef are positive. Zero ratings are left out of the
            ' average rather than dragging it down.
            For i = 1 To glDefDB.Count - 1
                With glDefDB(i)
                    If .Team = sT Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            DefCnt = 0
                            DefSum = 0
                            If .Def.DefPos > 0 Then
                                If .Def.RunDef > 0 Then
                                    DefSum += .Def.RunDef
                                    DefCnt += 1
                                End If
                                If .Def.PCDef > 0 Then
                                    DefSum += .Def.PCDef
                                    DefCnt += 1
                                End If
                                If .Def.MPCDef > 0 Then
                                    DefSum += .Def.MPCDef
                                    DefCnt += 1
                                End If
                                If .Def.LPCDef > 0 Then
                                    DefSum += .Def.LPCDef
                                    DefCnt += 1
                                End If
                                ' DefSum is an Integer, so the average is rounded when stored.
                                ' Ratings 9 and 8 give 8.5, which rounds to even as 8, so that
                                ' defender misses the 9 threshold.
                                If DefCnt > 0 Then DefSum = DefSum / DefCnt
                                ' The checks are in priority order: a defender lands in at most
                                ' one of DefThreat, IDThreat or SDThreat. A strong all-round
                                ' average wins over high IntDef or SackDef.
                                If DefSum >= 9 Then
                                    glProfile.ProfileO.DefThreat &= Right("0000" & Format(.UID, ""), 4)
                                ElseIf .Def.IntDef > 20 Then
                                    glProfile.ProfileO.IDThreat &= Right("0000" & Format(.UID, ""), 4)
                                ElseIf .Def.SackDef > 20 Then
                                    glProfile.ProfileO.SDThreat &= Right("0000" & Format(.UID, ""), 4)
                                End If
                            End If
                        End If
                    End If
                End With
            Next
            ' GetDefThreat clears DefThreat but appends to SDThreat and IDThreat, so the entries
            ' collected in the loop above stay ahead of its picks.
            GetDefThreat(sT, CurWeek)
            ' Total kick-return attempts over active returners. This is the divisor for the
            ' weighted return rating and touchdowns that follow.
            TCatches = 0
            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .Team = sT And .KR.KR_Att > 0 Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            TCatches += .KR.KR_Att
                        End If
                    End If
                End With
            Next
            'get the average KR rat
            PassYds = 0
            TDs = 0
            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .Team = sT And .KR.KR_Att > 0 Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            ' Rat and TD are both weighted by each returner's share of attempts,
                            ' so a returner with few attempts moves the average little.
                            PassYds += (.KR.Rat * .KR.KR_Att) / TCatches
                            TDs += (.KR.TD * .KR.KR_Att) / TCatches
                        End If
                    End If
                End With
            Next
            Select Case PassYds
                Case Is < 5
                    .KR = 1
                Case Is < 6
                    .KR = 2
                Case Is < 7
                    .KR = 3
                Case Is < 9
                    .KR = 4
                Case Is < 10
                    .KR = 5
                Case Is < 12
                    .KR = 6
                Case Else
                    .KR = 7
            End Select
            ' The TD bands use greater-than: a weighted TDs of 0.5 gives KRT 2, and only exactly 0
            ' or less gives KRT 1.
            Select Case TDs
                Case Is > 7
                    .KRT = 7
                Case Is > 4
                    .KRT = 6
                Case Is > 3
                    .KRT = 5
                Case Is > 2
                    .KRT = 4
                Case Is > 1
                    .KRT = 3
                Case Is > 0
                    .KRT = 2
                Case Else
                    .KRT = 1
            End Select

            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .Team = sT And .KR.KR_Att > 0 Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            If .KR.KR_Att >= TCatches / 2 And glProfile.ProfileO.KR > 4 Then
                                glProfile.ProfileO.KRThreat &= Right("0000" & Format(.UID, ""), 4)
                            ElseIf glProfile.ProfileO.KRT > 4 And .KR.TD > 0 Then
                                glProfile.ProfileO.KRThreat &= Right("0000" & Format(.UID, ""), 4)
                            End If
                        End If
                    End If
                End With
            Next
            ' GetKRThreat sets KRThreat from the returner with the highest KR.PV.
            GetKRThreat(sT, CurWeek)
            'get PR threat
            TCatches = 0
            ' The same two-pass weighting as for kick returns, now over PR_Att. TCatches was reset
            ' just before, so the totals do not mix.
            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .Team = sT And .PR.PR_Att > 0 Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            TCatches += .PR.PR_Att
                        End If
                    End If
                End With
            Next

            PassYds = 0
            TDs = 0
            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .Team = sT And .PR.PR_Att > 0 Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            PassYds += (.PR.Rat * .PR.PR_Att) / TCatches
                            TDs += (.PR.TD * .PR.PR_Att) / TCatches
                        End If
                    End If
                End With
            Next
            ' The punt-return band uses <=, so a boundary value rounds down. A PassYds of exactly
            ' 6 gives PR 4, and 6.5 gives PR 5.
            Select Case PassYds
                Case Is <= 1
                    .PR = 1
                Case Is <= 2
                    .PR = 2
                Case Is <= 3
                    .PR = 3
                Case Is <= 6
                    .PR = 4
                Case Is <= 7
                    .PR = 5
                Case Is <= 8
                    .PR = 6
                Case Else
                    .PR = 7
            End Select
            Select Case TDs
                Case Is > 7
                    .PRT = 7
                Case Is > 4
                    .PRT = 6
                Case Is > 3
                    .PRT = 5
                Case Is > 2
                    .PRT = 4
                Case Is > 1
                    .PRT = 3
                Case Is > 0
                    .PRT = 2
                Case Else
                    .PRT = 1
            End Select

            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .Team = sT And .PR.PR_Att > 0 Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            If .PR.PR_Att >= TCatches / 2 And glProfile.ProfileO.PR > 4 Then
                                glProfile.ProfileO.PRThreat &= Right("0000" & Format(.UID, ""), 4)
                            ElseIf glProfile.ProfileO.PRT > 4 And .PR.TD > 0 Then
                                glProfile.ProfileO.PRThreat &= Right("0000" & Format(.UID, ""), 4)
                            End If
                        End If
                    End If
                End With
            Next
            ' GetPRThreat sets PRThreat from the returner with the highest PR.PV.
            GetPRThreat(sT, CurWeek)

            ' Above -1 the penalty value is matched only by exact equality. Any value not caught
            ' by a case, including one above 2, falls to Else and gives Pen 1.
            Select Case glTeamDB(sT).Pen
                Case Is < -3
                    .Pen = 7
                Case Is < -1
                    .Pen = 6
                Case Is = -1
                    .Pen = 5
                Case Is = 0
                    .Pen = 4
                Case Is = 1
                    .Pen = 3
                Case Is = 2
                    .Pen = 2
                Case Else
                    .Pen = 1
            End Select
            ' CG uses <= bounds, so exactly -3 still gives CG 1 and exactly 3 gives CG 6.
            Select Case glTeamDB(sT).CGF 'This is CG
                Case Is <= -3
                    .CG = 1
                Case Is <= -1
                    .CG = 2
                Case Is <= 0
                    .CG = 3
                Case Is <= 1
                    .CG = 4
                Case Is <= 2
                    .CG = 5
                Case Is <= 3
                    .CG = 6
                Case Else
                    .CG = 7
            End Select
            .QBThreat = ""
            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .Team = sT And .QB.IsQB And .QB.ATTS > 20 Then
                        If (.GOut = 0 Or .GOut >= CurWeek) And (.GIn = 0 Or .GIn <= CurWeek) Then
                            QBPct = .QB.PC(3)
                            Select Case QBPct
                                Case Is < 58
                                Case Is < 61
                                    glProfile.ProfileO.QBThreat &= Right("0000" & Format(.UID, ""), 4)
                                Case Else
                                    glProfile.ProfileO.QBThreat &= Right("0000" & Format(.UID, ""), 4)
                            End Select
                        End If
                    End If
                End With
            Next
            ' GetQBThreat sets QBThreat from the passer with the highest QB.PV.
            GetQBThreat(sT, CurWeek)
        End With
    End Sub
    ''' <summary>
    ''' Fills the game's DefProfile for side sT, which is 0 or 1, since 1 - sT is read as the
    ''' opponent. Uses that side's game roster, skipping entries with UID 0 and those flagged
    ''' InjNew_Inj, together with the game weather and the opponent's team Ratings.
    ''' </summary>
    Sub GetDefenseProfile(ByVal sT As Integer)
        Dim FGL As Integer
        Dim QBL As Boolean
        Dim Carries As Single
        Dim Atts As Single
        Dim Cat As Single
        Dim Wind As Single
        Dim TotalR As Single
        Dim TRuns As Single
        Dim TempD As Single
        Dim College As Integer = 0

        If glUserOpt.College Then College = 3
        Dim TCatches As Single = 0
        ' A new c_GameProfileD replaces any profile the side had, so every band below starts from
        ' its defaults.
        glGame(glGlobal.RTSGame).DefProfile(sT) = New c_GameProfileD()

        ' Unlike the season profile, any healthy player with an CPGS of 0 adds his CPG here,
        ' whether or not that CPG is positive.
        For i = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(i)
                If .UID > 0 And Not .InjNew_Inj Then
                    If .Rec.CPGS = 0 Then TCatches += .Rec.CPG
                End If
            End With
        Next
        TRuns = 0
        ' TRuns collects weighted PCRS plus a third of PCRL, while TempD collects weighted PCRL in
        ' full. TempD feeds the long-pass band, and TRuns is added to the QB completion figure.
        For i = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1 'The catches go average
            With glGame(glGlobal.RTSGame).Players(sT).Players(i)
                If .UID > 0 And Not .InjNew_Inj Then
                    If .Rec.CPGS = 0 Then
                        TRuns += (.Rec.PCRS * .Rec.CPG) / TCatches
                        TRuns += (.Rec.PCRL / 3 * .Rec.CPG) / TCatches
                        TempD += (.Rec.PCRL * .Rec.CPG) / TCatches
                        If .Rec.Yds(1) = 5 Then QBL = True
                    End If
                End If
            End With
        Next
        ' The opponent's team sack rating. It is subtracted from this side's QB Sack rating in the
        ' QBS score.
        Dim Sack As Integer = glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.Sack
        Dim QB As Integer = glGame(glGlobal.RTSGame).QB(sT)
        ' Each QB figure is adjusted by the game Weather entries at column 0 minus this side's own
        ' Weather entries with the same index, then by the opponent ratings a few lines down.
        Carries = glGame(glGlobal.RTSGame).Players(sT).Players(QB).QB.PC(3) + glGame(glGlobal.RTSGame).Weather(2, 0) + glGame(glGlobal.RTSGame).Weather(3, 0) - glGame(glGlobal.RTSGame).Teams(sT).Weather(2) - glGame(glGlobal.RTSGame).Teams(sT).Weather(3)
        Atts = glGame(glGlobal.RTSGame).Players(sT).Players(QB).QB.PC(1) + glGame(glGlobal.RTSGame).Weather(2, 0) + glGame(glGlobal.RTSGame).Weather(4, 0) - glGame(glGlobal.RTSGame).Teams(sT).Weather(2) - glGame(glGlobal.RTSGame).Teams(sT).Weather(4)
        Cat = glGame(glGlobal.RTSGame).Players(sT).Players(QB).QB.Intercept + glGame(glGlobal.RTSGame).Weather(2, 0) + glGame(glGlobal.RTSGame).Weather(5, 0) - glGame(glGlobal.RTSGame).Teams(sT).Weather(2) - glGame(glGlobal.RTSGame).Teams(sT).Weather(5)
        ' Here Wind holds the QBS score. For example, HUR 50, QB Sack 95 and opponent Sack 5 give
        ' (10 - 5) * (101 - (95 - 5)) = 5 * 11 = 55, which is under 57, so QBS is 5.
        Wind = (10 - glGame(glGlobal.RTSGame).Players(sT).Players(QB).QB.HUR / 10) * (101 - (glGame(glGlobal.RTSGame).Players(sT).Players(QB).QB.Sack - Sack))
        TotalR = (10 - glGame(glGlobal.RTSGame).Players(sT).Players(QB).QB.HUR / 10) * (glGame(glGlobal.RTSGame).Players(sT).Players(QB).QB.SCR)
        ' The opponent's PC rating is added to completion, and its Intercept rating is subtracted
        ' from the interception figure.
        Carries += glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.PC
        Cat -= glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.Intercept
        ' The same 80/20 blend of MLPD and LPD used for the team's LPD band, taken from the
        ' opponent and added to Atts.
        Atts += (glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.LPD * 0.2) + (glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.MLPD * 0.8)
        ' Only the two positive Yds codes change Atts here. Any other code leaves it as it is.
        Select Case Trim(glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.Yds)
            Case "4+5+"
                Atts += 4
            Case "5+"
                Atts += 1
        End Select
        With glGame(glGlobal.RTSGame).DefProfile(sT)
            ' For example, an adjusted completion of 50 plus a TRuns of 3 gives 53, which is under
            ' 55, so QB is 4.
            Select Case Carries + TRuns 'This is QB
                Case Is < 46
                    .QB = 1
                Case Is < 49
                    .QB = 2
                Case Is < 52
                    .QB = 3
                Case Is < 55
                    .QB = 4
                Case Is < 58
                    .QB = 5
                Case Is < 61
                    .QB = 6
                Case Else
                    .QB = 7
            End Select
            Select Case Cat 'This is QBI
                Case Is < 96
                    .QBI = 1
                Case Is < 97
                    .QBI = 2
                Case Is < 98
                    .QBI = 3
                Case Is < 99
                    .QBI = 4
                Case Is < 100
                    .QBI = 5
                Case Is < 101
                    .QBI = 6
                Case Else
                    .QBI = 7
            End Select

            Select Case Wind 'This is QBS
                Case Is < 32
                    .QBS = 7
                Case Is < 44
                    .QBS = 6
                Case Is < 57
                    .QBS = 5
                Case Is < 76
                    .QBS = 4
                Case Is < 92
                    .QBS = 3
                Case Is < 108
                    .QBS = 2
                Case Else
                    .QBS = 1
            End Select
            .QBL = 1
            ' Atts, the adjusted PC(1) plus the opponent blend, is added to TempD and banded on
            ' the same scale as the season QBL.
            If QBL = True Then
                Carries = Atts
                Carries += TempD
                Select Case Carries 'This is QBL
                    Case Is < 10
                        .QBL = 1
                    Case Is < 14
                        .QBL = 2
                    Case Is < 18
                        .QBL = 3
                    Case Is < 22
                        .QBL = 4
                    Case Is < 26
                        .QBL = 5
                    Case Is < 30
                        .QBL = 6
                    Case Else
                        .QBL = 7
                End Select
            End If

            ' TRuns is reused as the side's total carries. The reset matters because it still
            ' holds the receiver sum from above.
            TRuns = 0
            For i = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
                With glGame(glGlobal.RTSGame).Players(sT).Players(i)
                    If .UID > 0 And Not .InjNew_Inj Then
                        If .RB.RPGS = 0 And .RB.RPG > 0 Then
                            TRuns += .RB.RPG
                        End If
                    End If
                End With
            Next
            Atts = 0
            ' Wind is reused as the run weather adjustment: the game's Weather(1, 0) minus the
            ' side's Weather(1).
            Wind = glGame(glGlobal.RTSGame).Weather(1, 0) - glGame(glGlobal.RTSGame).Teams(sT).Weather(1)
            If TRuns > 0 Then
                For i = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
                    With glGame(glGlobal.RTSGame).Players(sT).Players(i)
                        If .UID > 0 And Not .InjNew_Inj Then
                            If .RB.RPGS = 0 And .RB.RPG > 0 Then
                                ' fGetRun here receives the glGA TeamID for the side, not the side
                                ' index itself.
                                Atts += ((fGetRun(.RB.BaseRat, glGA(glGlobal.RTSGame).TeamID(sT)) + Wind + (.RB.RatA * 2) + .RB.LGR) * .RB.RPG) / TRuns
                            End If
                        End If
                    End With
                Next
            End If
            ' The opponent's RunDef is added after the weighted average, so it shifts the whole
            ' value once and is not weighted by carries.
            Atts += glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.RunDef
            Select Case Atts 'This is RB
                Case Is < 12 + College
                    .RB = 1
                Case Is < 13 + College
                    .RB = 2
                Case Is < 14 + College
                    .RB = 3
                Case Is < 17 + College
                    .RB = 4
                Case Is < 19 + College
                    .RB = 5
                Case Is < 21 + College
                    .RB = 6
                Case Else
                    .RB = 7
            End Select

            ' FGL is an Integer, so the product is rounded when stored. For example, OffFumb 50
            ' plus DefFumb 10, over 100, times OffFumbL 30 plus DefFumbL 10, gives 0.6 * 40 = 24,
            ' which is under 28, so OFumble is 4.
            FGL = (((glGame(glGlobal.RTSGame).Teams(sT).Ratings.OffFumb + glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.DefFumb) / 100) * (glGame(glGlobal.RTSGame).Teams(sT).Ratings.OffFumbL + glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.DefFumbL))
            Select Case FGL 'This is Fumble
                Case Is < 14
                    .OFumble = 7
                Case Is < 17
                    .OFumble = 6
                Case Is < 22
                    .OFumble = 5
                Case Is < 28
                    .OFumble = 4
                Case Is < 34
                    .OFumble = 3
                Case Is < 41
                    .OFumble = 2
                Case Else
                    .OFumble = 1
            End Select
            ' Both sides' penalty ratings are added before banding, so a value of 0 (band 4) can
            ' come from two ratings that cancel.
            Select Case glGame(glGlobal.RTSGame).Teams(sT).Ratings.Pen + glGame(glGlobal.RTSGame).Teams(1 - sT).Ratings.Pen
                Case Is < -3
                    .Pen = 7
                Case Is < -1
                    .Pen = 6
                Case Is = -1
                    .Pen = 5
                Case Is = 0
                    .Pen = 4
                Case Is = 1
                    .Pen = 3
                Case Is = 2
                    .Pen = 2
                Case Else
                    .Pen = 1
            End Select
            ' Inside this inner With, CG is stored on the game's Profile(sT), not on
            ' DefProfile(sT). It is banded on the difference between this side's CGF and the
            ' opponent's.
            With glGame(glGlobal.RTSGame)
                Select Case .Teams(sT).Ratings.CGF - .Teams(1 - sT).Ratings.CGF 'This is CG
                    Case Is < -3
                        .Profile(sT).CG = 1
                    Case Is < -1
                        .Profile(sT).CG = 2
                    Case Is = -1
                        .Profile(sT).CG = 3
                    Case Is = 0
                        .Profile(sT).CG = 4
                    Case Is = 1
                        .Profile(sT).CG = 5
                    Case Is = 2
                        .Profile(sT).CG = 6
                    Case Else
                        .Profile(sT).CG = 7
                End Select
            End With
        End With
    End Sub
    ''' <summary>
    ''' Finds the active kicker of team sT with the largest K.PV in week TW. TPV starts at 0, so
    ''' only a strictly positive PV can win, and on a tie the earlier entry in glPlayersDB is kept.
    ''' </summary>
    Sub GetKThreat(ByVal sT As Integer, ByVal TW As Integer)
        Dim ThreatNum As Integer
        ' Cleared first, so KThreat is empty when no kicker qualifies.
        glProfile.ProfileO.KThreat = ""
        Dim TPV As Integer = 0
        ThreatNum = 0
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT And .K.FG_Att > 0 Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .K.PV > TPV Then
                            TPV = .K.PV
                            ThreatNum = .UID
                        End If
                    End If
                End If
            End With
        Next
        ' The UID is padded to four digits: UID 42 becomes "0042". A UID above 9999 keeps only its
        ' last four digits, for example 12345 becomes "2345".
        If ThreatNum > 0 Then glProfile.ProfileO.KThreat = Right("0000" & Format(ThreatNum, ""), 4)
    End Sub
    ''' <summary>
    ''' Same selection as GetKThreat for punters, keyed on P.PV and stored in PThreat.
    ''' </summary>
    Sub GetPThreat(ByVal sT As Integer, ByVal TW As Integer)
        Dim ThreatNum As Integer
        glProfile.ProfileO.PThreat = ""
        Dim TPV As Integer = 0
        ThreatNum = 0
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT And .P.P_Att > 0 Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .P.PV > TPV Then
                            TPV = .P.PV
                            ThreatNum = .UID
                        End If
                    End If
                End If
            End With
        Next
        If ThreatNum > 0 Then glProfile.ProfileO.PThreat = Right("0000" & Format(ThreatNum, ""), 4)
    End Sub
    ''' <summary>
    ''' Same selection for kick returners, keyed on KR.PV and stored in KRThreat.
    ''' </summary>
    Sub GetKRThreat(ByVal sT As Integer, ByVal TW As Integer)
        Dim ThreatNum As Integer
        glProfile.ProfileO.KRThreat = ""
        Dim TPV As Integer = 0
        ThreatNum = 0
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT And .KR.KR_Att > 0 Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .KR.PV > TPV Then
                            TPV = .KR.PV
                            ThreatNum = .UID
                        End If
                    End If
                End If
            End With
        Next
        If ThreatNum > 0 Then glProfile.ProfileO.KRThreat = Right("0000" & Format(ThreatNum, ""), 4)
    End Sub
    ''' <summary>
    ''' Same selection for punt returners, keyed on PR.PV and stored in PRThreat.
    ''' </summary>
    Sub GetPRThreat(ByVal sT As Integer, ByVal TW As Integer)
        Dim ThreatNum As Integer
        glProfile.ProfileO.PRThreat = ""
        Dim TPV As Integer = 0
        ThreatNum = 0
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT And .PR.PR_Att > 0 Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .PR.PV > TPV Then
                            TPV = .PR.PV
                            ThreatNum = .UID
                        End If
                    End If
                End If
            End With
        Next
        If ThreatNum > 0 Then glProfile.ProfileO.PRThreat = Right("0000" & Format(ThreatNum, ""), 4)
    End Sub
    ''' <summary>
    ''' Same selection for runners, keyed on RB.PV and stored in RBThreat.
    ''' </summary>
    Sub GetRBThreat(ByVal sT As Integer, ByVal TW As Integer)
        Dim ThreatNum As Integer
        glProfile.ProfileO.RBThreat = ""
        Dim TPV As Integer = 0
        ThreatNum = 0
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                ' Any positive RB carry count qualifies here, with no RB.Pos or RPGS filter,
                ' unlike the weighted run band.
                If .Team = sT And .RB.Rpg > 0 Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .RB.PV > TPV Then
                            TPV = .RB.PV
                            ThreatNum = .UID
                        End If
                    End If
                End If
            End With
        Next
        If ThreatNum > 0 Then glProfile.ProfileO.RBThreat = Right("0000" & Format(ThreatNum, ""), 4)
    End Sub
    ''' <summary>
    ''' Picks the top two receivers by Rec.PV. WRThreat can therefore hold one or two four-digit
    ''' UIDs back to back, and readers should split it in chunks of four.
    ''' </summary>
    Sub GetWRThreat(ByVal sT As Integer, ByVal TW As Integer)
        Dim ThreatNum As Integer
        glProfile.ProfileO.WRThreat = ""
        Dim TPV As Integer = 0
        ThreatNum = 0
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT And .Rec.Cpg > 0 Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .Rec.PV > TPV Then
                            TPV = .Rec.PV
                            ThreatNum = .UID
                        End If
                    End If
                End If
            End With
        Next
        If ThreatNum > 0 Then glProfile.ProfileO.WRThreat = Right("0000" & Format(ThreatNum, ""), 4)
        Dim TPV2 As Integer = 0
        Dim ThreatNum2 As Integer = 0
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                ' The second pass skips the UID already chosen, so the same player cannot fill
                ' both slots. Ties on PV again keep the earlier entry.
                If .Team = sT And .Rec.Cpg > 0 And .UID <> ThreatNum Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .Rec.PV > TPV2 Then
                            TPV2 = .Rec.PV
                            ThreatNum2 = .UID
                        End If
                    End If
                End If
            End With
        Next
        If ThreatNum2 <> 0 Then glProfile.ProfileO.WRThreat &= Right("0000" & Format(ThreatNum2, ""), 4)
    End Sub
    Sub GetQBThreat(ByVal sT As Integer, ByVal TW As Integer)
        glProfile.ProfileO.QBThreat = ""
        Dim ThreatNum As Integer = 0
        Dim TPV As Integer = 0
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .Team = sT And .QB.IsQB Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .QB.PV > TPV Then
                            TPV = .QB.PV
                            ThreatNum = .UID
                        End If
                    End If
                End If
            End With
        Next
        If ThreatNum > 0 Then glProfile.ProfileO.QBThreat = Right("0000" & Format(ThreatNum, ""), 4)
    End Sub
    ''' <summary>
    ''' Picks the top two defenders by PV into DefThreat. It then appends the top SackDef defender
    ''' to SDThreat and the top IntDef defender to IDThreat, using the same roster window.
    ''' </summary>
    Sub GetDefThreat(ByVal sT As Integer, ByVal TW As Integer)
        glProfile.ProfileO.DefThreat = ""
        Dim ThreatNum As Integer = 0
        Dim TPV As Integer = 0
        For i = 1 To glDefDB.Count - 1
            With glDefDB(i)
                If .Team = sT And .Def.DefPos > 0 Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .PV > TPV Then
                            TPV = .PV
                            ThreatNum = .UID
                        End If
                    End If
                End If
            End With
        Next
        If ThreatNum > 0 Then glProfile.ProfileO.DefThreat = Right("0000" & Format(ThreatNum, ""), 4)
        Dim ThreatNum2 As Integer = 0
        Dim TPV2 As Integer = 0
        For i = 1 To glDefDB.Count - 1
            With glDefDB(i)
                ' The second pick excludes the first winner's UID, so DefThreat holds two distinct
                ' defenders when at least two have a positive PV.
                If .Team = sT And .Def.DefPos > 0 And .UID <> ThreatNum Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .PV > TPV2 Then
                            TPV2 = .PV
                            ThreatNum2 = .UID
                        End If
                    End If
                End If
            End With
        Next
        If ThreatNum2 <> 0 Then glProfile.ProfileO.DefThreat &= Right("0000" & Format(ThreatNum2, ""), 4)
        ' ThreatNum and TPV are reset before the sack search, so its UID exclusion test excludes
        ' only UID 0.
        ThreatNum = 0
        TPV = 0
        For i = 1 To glDefDB.Count - 1
            With glDefDB(i)
                If .Team = sT And .Def.SackDef > 0 And .UID <> ThreatNum Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .Def.SackDef > TPV Then
                            TPV = .Def.SackDef
                            ThreatNum = .UID
                        End If
                    End If
                End If
            End With
        Next
        ' SDThreat is appended to and never cleared in this routine, so it keeps whatever was
        ' already stored in it.
        If ThreatNum <> 0 Then glProfile.ProfileO.SDThreat &= Right("0000" & Format(ThreatNum, ""), 4)


        'Interceptions
        ThreatNum = 0
        ' The interception search mirrors the sack search, keyed on Def.IntDef. Its UID is
        ' appended after any IDThreat entries from the defender loop in GetTeamProfileNew.
        TPV = 0
        For i = 1 To glDefDB.Count - 1
            With glDefDB(i)
                If .Team = sT And .Def.IntDef > 0 And .UID <> ThreatNum Then
                    If (.GOut = 0 Or .GOut >= TW) And (.GIn = 0 Or .GIn <= TW) Then
                        If .Def.IntDef > TPV Then
                            TPV = .Def.IntDef
                            ThreatNum = .UID
                        End If
                    End If
                End If
            End With
        Next
        If ThreatNum <> 0 Then glProfile.ProfileO.IDThreat &= Right("0000" & Format(ThreatNum, ""), 4)



    End Sub
End Module
