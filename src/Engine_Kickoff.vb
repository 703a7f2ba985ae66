''' <summary>
''' Resolves a kickoff or free kick: Kickoff runs a loop that resets per-play state, logs
''' play-by-play fields and calls KickOffBall, which rolls dice and hands off by KoType to a deep,
''' squib, onside or free-kick routine. Each kick routine sets YardLine to the landing spot counted
''' from the receiving team's goal (negative means in the end zone), records KickDist and KOLength,
''' and may mark a touchback, out of bounds or a flag through KickOB or OSKPenalty. Without a flag,
''' Kickoff places touchbacks, changes possession, runs the return and finishes the play; with a
''' flag it shows the penalty and can kick again. All state is shared through glGame and glGA
''' indexed by glGlobal.RTSGame.
''' </summary>
Module Engine_Kickoff
	Sub Kickoff()
		' PenCall holds ThisPlay at entry; a flagged kick restores ThisPlay to it so the loop
		' kicks again, and a clean kick clears it to 0, which ends the loop.
		Dim PenCall As Integer
		Dim ForcePen As Boolean, KOStart As Boolean
		
		With glGame(glGlobal.RTSGame)
			
			.XPAdjust = False
			PenCall = .Play.ThisPlay
			ClearComm()

			.Play.NeedXP = False
			.KickedXP = False
			.ClockStopped = True
			.FullPlay = False
			.Play24 = False
			.Score = False
			.Play.NoPlay = False
			.JustKickedOff = True
			
			Dim sStart As Integer
			
			' sStart keeps the kicking team at entry, so a re-kick after a penalty still logs the
			' first kicker in OriginalPoss.
			sStart = .Poss
			
			KOStart = False
			
			Dim toMany As Integer
			Do
				
				' KOStart is False only on the first pass; on a re-kick the snap is logged again
				' and the old penalty fields are cleared so the previous flag does not leak into
				' the new kick.
				If KOStart = True Then
					SetPBP_Snap()
					.Play.FlagDown = False
					.Play.NoPens = 0
					.Play.PenD1 = False
					.Play.PenLength = 0
					.Play.PenNo = 0
					.Play.PenReturn = 0
					.Play.PenTeam = 0
					.Play.SpecialTeam = True
				End If
				
				.DefIO(Team.Home) = False
				.DefIO(Team.vis) = False

				' The Original* snapshot is taken before the kick moves YardLine; KickOB measures
				' its maximum distance and out-of-bounds spot from OriginalYardLine.
				.Play.Player = .KOKick(.Poss)
				.Play.OriginalPoss = sStart
				.Play.OriginalYardLine = .YardLine
				.Play.OriginalToGo = .ToGo
				.Play.OriginalDown = .Down
				.Play.FlagDown = False
				
				' In pro overtime, the team kicking while the clock still shows the full OT1
				' length is stored in OT1st.
				If glGA(glGlobal.RTSGame).OT And glUserOpt.College = False And .Seconds = GetQuarterLength(OT1) Then .OT1st = .Poss

				.Play.TB = False
				.Play.OB = False
				.Play.PlayOB = False
				
				glGA(glGlobal.RTSGame).GAPBP(.PBPNo).YardLine = .YardLine
				glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Team = .Poss
				glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Time = .Seconds
				glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Qtr = glGA(glGlobal.RTSGame).Quarter
				glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.KOKick(.Poss)).UID
				glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickOB = False
				
				.PlayType = 0
				KickOffBall()
				
				IRN("KO-Pen Check")
				' toMany becomes 1 once a random check throws a flag, so later passes of this call
				' skip the random penalty roll.
				If toMany = 0 Then
					' A flag already set by the kick (KickOB rule 3 or OSKPenalty) skips this.
					' Otherwise it fires on the test option, on ForcePen, or on a deep or squib
					' kick where d3 is 1, d2 is odd with its last digit at most PenCheck, fRand(4,
					' 1) returns 1 and no UP play was logged.
					If .Play.FlagDown = False And (glUserOpt.Test_PenKick Or ForcePen Or (.KoType < 3 And .Dice(eDice.d3) = 1 And (.Dice(eDice.d2) Mod 10) <= .PenCheck And .Dice(eDice.d2) Mod 2 = 1 And fRand(4, 1) = 1 And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = False)) Then
						GetPenalty(6)
						If .Play.FlagDown = True Then toMany = toMany + 1
					End If
				End If
				' The test option lasts for one kick only.
				glUserOpt.Test_PenKick = False
				.Play.PlayType = 0
				
				' Possession changes only on a clean kick; the kick's own touchback is placed
				' before the change.
				If .Play.FlagDown = False Then
					If .Play.TB Then Touchback()
					ChangePossession(False, True)

                    ' The return runs only for a live ball. KOReturn can still end in a touchback,
                    ' and FCTB picks TouchbackFC, which skips the touchback commentary.
                    If .Play.TB = False And .Play.OB = False Then
                        KOReturn(KOStart)
                        If .Play.TB = True Then
                            If .Play.FCTB Then
                                TouchbackFC()
                            Else
                                Touchback()
                            End If
                            glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).FCTB = True
                            glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).ReturnedBy = .Players(.Poss).Players(.Play.Player).UID
                        End If
                    End If

                    If .Play.TB Then .Play.TB = .Play.TB

                    .Play.PlayType = 5
                    If .Play.FlagDown = False Then
                        ' The returner injury check runs only when a returner was logged, and it
                        ' targets the team opposite OldPoss.
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnedBy > 0 Then
                            MustInjure("KR", .Play.Player, 1 - .OldPoss, 2)
                        End If
                        FinishPlay(False)
                        .Play.SpecialTeam = True
                    End If
                    ' Clearing ThisPlay here is what lets the loop condition end after a clean
                    ' kick.
                    If .Play.ThisPlay = PenCall Then .Play.ThisPlay = 0

                Else
                    ' Flag branch: the play-by-play entry is marked as a kick penalty and
                    ' commentary and time update are shown unless AutoPlay is on. Online games
                    ' force KoType to 0 before the repeat.
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickPen = True
                    ShowPenalty()
                    If .AutoPlay = False Then
                        UpdateTime()
                        FireComm(False, True)
                    End If
                    .Play.ThisPlay = PenCall
                    .PlayInProgress = True
                    If glInternet.Connected Then .KoType = 0
                End If
				
				KOStart = True

			Loop Until (.Play.ThisPlay <> PenCall Or .KoType = 3 Or .Score = True Or .SafOnKO Or .Teams(.OldPoss).AIOff = False)
			
			' A safety on the kickoff sets ThisPlay to 6 and moves into Safety; KoType and Score
			' are reset so the next kickoff starts clean.
			If .SafOnKO Then .Play.ThisPlay = 6
			
			.Safety = .SafOnKO
			.SafOnKO = False
			.KoType = 0
			.Score = False
			
			UpdateDown(True)
			
		End With
		
	End Sub
	
	''' <summary>
	''' Season rules are checked in order and the last true one wins, so TB25 together with KO2024
	''' gives 30 and TB35 overrides both.
	''' </summary>
	Sub Touchback()
		If glGame(glGlobal.RTSGame).Play.FCTB = False Then
			ShowComm("Kick\Kickoff", "KOTB", "", False, False)
		End If
		glGame(glGlobal.RTSGame).YardLine = 20
        If glSeasonRules.TB25 Then glGame(glGlobal.RTSGame).YardLine = 25
        If glSeasonRules.KO2024 Then glGame(glGlobal.RTSGame).YardLine = 30
        If glSeasonRules.TB35 Then glGame(glGlobal.RTSGame).YardLine = 35
        glGame(glGlobal.RTSGame).Play.TB = True
		glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).TB = True
	End Sub
	''' <summary>
	''' Same placement as Touchback but with no commentary; Kickoff uses it when KOReturn sets FCTB.
	''' </summary>
	Sub TouchbackFC()
		glGame(glGlobal.RTSGame).YardLine = 20
        If glSeasonRules.TB25 Then glGame(glGlobal.RTSGame).YardLine = 25
        If glSeasonRules.KO2024 Then glGame(glGlobal.RTSGame).YardLine = 30
        If glSeasonRules.TB35 Then glGame(glGlobal.RTSGame).YardLine = 35
        glGame(glGlobal.RTSGame).Play.TB = True
		glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).TB = True
	End Sub

	''' <summary>
	''' Dice are rolled once here for deep, squib and onside kicks; KickoffQK rolls again itself. A
	''' KoType outside 1 to 4, such as 0, produces no kick result.
	''' </summary>
	Sub KickOffBall()
		
		Dim Yard As Integer, TBMax As Integer
		Dim BackYards As Integer
		
		Dim OBPossible As Integer
		
		With glGame(glGlobal.RTSGame)
			
            Yard = .YardLine

            BackYards = 45 - (glSeasonRules.KOYL * 5)
            OBPossible = 30 - BackYards
			
			.JustKickedOff = True
			
			glGlobal.RollDiceTitle = "Kickoff"
			
			RollDice()
			

			TBMax = 98
            If glUserOpt.College Then TBMax = 95

            Dim sAdj As Integer = 0
            Dim sPts As Integer = 0

            If .Players(.Poss).Players(.KOKick(.Poss)).K.KO_Att = 0 Then
                If glUserOpt.College And glSeasonRules.KOYL = 3 Then
                    sAdj = -10
                    sPts = 6
                End If
            End If

            ShowDice("KO", False)
			
			'1=Deep, 2=Squib, 3=Onside, 4=Free kick
			Select Case .KoType
				Case 1
					KickoffDeep()
				Case 2
					KickoffSquib()
				Case 3
					KickoffOS()
				Case 4
					KickoffQK()
			End Select
			
		End With
		
	End Sub

	''' <summary>
	''' Deep kick: BackYards is the kick length from the kicking spot, chosen from the d1 band or an
	''' UP value, then adjusted by weather, end-zone limits and season rules before YardLine and
	''' KickDist are set.
	''' </summary>
	Sub KickoffDeep()
		
		Dim Yard As Integer, TBMax As Integer, TBTarget As Integer
		Dim KickBase As Integer, OBPossible As Integer
		Dim sAdj As Integer = 0
        Dim sPts As Integer = 0
        Dim TBDice As Boolean
		
		
		With glGame(glGlobal.RTSGame)
			
            ' KickBase is 45 - 5*KOYL and OBPossible is 5*KOYL - 15; KOYL 7 gives KickBase 10 and
            ' OBPossible 20, and KOYL 3 gives 30 and 0. OBPossible is added to in-bounds kick
            ' lengths and passed to KickOB.
            KickBase = 45 - (glSeasonRules.KOYL * 5)
            OBPossible = 30 - KickBase

            Yard = .YardLine

            TBMax = 98
            If glUserOpt.College Then TBMax = 95

            ' TBMax is the top of the last in-bounds band; a d1 roll above it sends the kick out
            ' of bounds, so 99 leaves only a roll of 100 for that.
            If glUserOpt.College And glSeasonRules.BaseYear > 2013 Then TBMax = 99

            ' A college kicker with no kickoff attempts under KOYL 3 gets sAdj -10, which shrinks
            ' the touchback band, and sPts 6, which shortens kicks in the other bands.
            If .Players(.Poss).Players(.KOKick(.Poss)).K.KO_Att = 0 Then
                If glUserOpt.College And glSeasonRules.KOYL = 3 Then
                    sAdj = -10
                    sPts = 6
                End If
            End If

            ' An odd d2 with d3 and d4 both 0 offers an UP kickoff; if fUPKickOff handles the
            ' kick, nothing more is done here, otherwise the dice are rolled again.
            If .Dice(eDice.d2) Mod 2 = 1 And .Dice(eDice.d3) = 0 And .Dice(eDice.d4) = 0 Then
                If fUPKickOff() Then Exit Sub
                RollDice()
				ShowDice("KO", False)
			End If


			' The opening line of commentary depends on whether the clock still shows the full
			' length of Q1, Q3 or OT1.
			If glGA(glGlobal.RTSGame).Quarter = Q1 And .Seconds = GetQuarterLength(Q1) Then
				ShowComm("Kick\Kickoff", "KOStart", "", False, False)
				KOWeatherComm()
			ElseIf glGA(glGlobal.RTSGame).Quarter = Q3 And .Seconds = GetQuarterLength(Q3) Then 
				ShowComm("Kick\Kickoff", "KOQ3", "", False, False)
				KOWeatherComm()	
			ElseIf glGA(glGlobal.RTSGame).Quarter = OT1 And .Seconds = GetQuarterLength(OT1) Then
				ShowComm("Kick\Kickoff", "KOOT", "", False, False)
				KOWeatherComm()
			Else
				ShowComm("Kick\Kickoff", "KORestart", "", False, False)
			End If
			
			glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = Play.KickoffDeep
			
			' The kicker's TB rating is capped at 95; a zero rating falls back to a value chosen
			' from the college team's year or to 20.
			TBTarget = .Players(.Poss).Players(.KOKick(.Poss)).K.TB
			If TBTarget > 95 Then TBTarget = 95
			If TBTarget = 0 Then
                If glUserOpt.College And glTeamDB(glGA(glGlobal.RTSGame).TeamID(.Poss)).Year = 2012 Then
                    TBTarget = 45
                ElseIf glUserOpt.College And glTeamDB(glGA(glGlobal.RTSGame).TeamID(.Poss)).Year = 2012 Then
                    TBTarget = 35
                ElseIf glUserOpt.College And glTeamDB(glGA(glGlobal.RTSGame).TeamID(.Poss)).Year = 2019 Then
                    TBTarget = 25
                Else
                    TBTarget = 20
                End If
            End If

            Dim BackYards As Integer = 0
            ' UP values 3, 4, 5, 6 and 8 replace the dice table with a distance around 70; 8 is
            ' the only one that adds to 70.
            If .UP = 3 Then
				BackYards = 70 - .Dice(eDice.d4)
            ElseIf .UP = 4 Then
                IRN("KO Up YL")
                BackYards = 70 - (fRand(3, 1) - 1)
			ElseIf .UP = 5 Then
                IRN("KO Up YL")
                BackYards = 70 - (fRand(3, 1) - 1)
            ElseIf .UP = 6 Then
                IRN("KO Up YL")
                BackYards = 70 - fRand(5, 1)
            ElseIf .UP = 8 Then
                IRN("KO Up YL")
                BackYards = 70 + fRand(5, 1)

            Else

                Dim YearAdj As Integer = 0

                ' The first matching band wins. With TBTarget 20, sAdj 0, TBReturn 0 and TBAdj 3
                ' the first band ends at 24, so d1 up to 24 gives 72 + d4 and sets TBDice, 25 to
                ' 80 subtracts KOR, sPts and d4 from 71, and so on; a first band above 80 swallows
                ' the next band.
                Select Case .Dice(eDice.d1)
                    Case Is <= TBTarget + 4 + sAdj + glOptions.TBReturn + (glSeasonOpt.TBAdj - 3) * 4
                        BackYards = 72 + .Dice(eDice.d4) + YearAdj
                        TBDice = True
                    Case Is <= 80
                        BackYards = 71 + YearAdj - (.Players(.Poss).Players(.KOKick(.Poss)).K.KOR + sPts + .Dice(eDice.d4))
                    Case Is <= 90
                        BackYards = 75 + YearAdj - (.Players(.Poss).Players(.KOKick(.Poss)).K.KOR + sPts + .Dice(eDice.d4))
                    Case Is <= TBMax
                        BackYards = 60 - (.Players(.Poss).Players(.KOKick(.Poss)).K.KOR + sPts + .Dice(eDice.d4))
                    Case Else
                        KickOB(OBPossible, False)

                End Select
			End If

			' Weather adds the kick adjustment and subtracts the kicking team's kickoff weather
			' value.
			If glSeasonOpt.Weather = True Then
                KickAdj(eStat.KOKick)
                BackYards = BackYards + .Play.KickAdj(0)
                BackYards = BackYards - .Teams(.Poss).Weather(eStat.KOKick)
			End If
			
			' Out-of-bounds kicks skip this block because KickOB already set YardLine and
			' KOLength.
			If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickOB = False Then
				
				BackYards = BackYards + OBPossible
				.YardLine = 100 - Yard - BackYards
				
				' The landing spot is held at -10; YardLine -13 becomes -10 and BackYards drops by
				' 3.
				If .YardLine < -10 Then
					BackYards = BackYards + (.YardLine + 10)
					.YardLine = -10
				End If

                ' Under KO2024 a kick landing beyond the 19 is carried to the 19: YardLine 25
                ' gives KOvr 6, YardLine 19 and BackYards 6 longer.
                If glSeasonRules.KO2024 Then
                    If .YardLine > 19 Then
                        Dim KOvr As Integer = .YardLine - 19
                        BackYards += KOvr
                        .YardLine -= KOvr
                    End If
                End If

                ' TB works as the chance out of 100 that an end-zone kick stays live: a fRand(100,
                ' 1) roll above it is a touchback. The default is 30 (100 for pro 2009), deeper
                ' spots lower it, so -5 gives 10, or 30 after the pro 2009 tripling, and pro 2013
                ' sets 100.
                If .YardLine < 1 Then
					Dim TB As Integer
                    If .Teams(.Poss).Year = 2009 And glUserOpt.College = False Then
                        TB = 100
                    Else
                        TB = 30
                    End If
					
					Select Case .YardLine
						Case -4
							TB = 20
						Case -5
							TB = 10
						Case -6
							TB = 5
						Case -7
							TB = 1
						Case -8, -9, -10
							TB = 0
					End Select


                    If TB < 100 Then
                        If .Teams(.Poss).Year = 2009 Then
                            If glUserOpt.College = False Then
                                TB = TB * 3
                            End If
                        End If
                    End If

                    If .Teams(.Poss).Year = 2013 And glUserOpt.College = False Then TB = 100

                    IRN("KO TB Tgt")
					TBTarget = fRand(100, 1)
                    ' A touchback is also forced at -10, or after the second quarter when the
                    ' receiving team leads.
                    If TBTarget > TB Or (.YardLine = -10) Or ((glGA(glGlobal.RTSGame).Quarter > 2 And glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) > glGA(glGlobal.RTSGame).Pts(0, .Poss))) Then
                        .Play.TB = True
                        FindPlayerStats(.KOKick(.Poss), .Poss)
                    End If
					' College spots in the end zone are moved to 0 and the distance shortened by
					' the same amount.
					If glUserOpt.College = True Then
						If .YardLine < 0 Then
							BackYards = BackYards + .YardLine
							.YardLine = 0
						End If
					End If
				End If
			Else
                BackYards = .Play.KOLength
            End If
			
			' A kick from the touchback dice band that lands in the end zone but survived the
			' return roll is still a touchback.
			If .YardLine < 0 And TBDice = True And .Play.TB = False Then
				.Play.TB = True
				FindPlayerStats(.KOKick(.Poss), .Poss)
			End If
			
			glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist = BackYards
			.Play.KOLength = BackYards
			
		End With
	End Sub
	
	''' <summary>
	''' Period length in seconds: regulation quarters are 900, overtime is 600 under OT10 and 900
	''' otherwise.
	''' </summary>
	Function GetQuarterLength(ByVal QTR As Integer)
		Select Case QTR
			Case Q1, Q2, Q3, Q4
				Return 900
			Case Else
                If glSeasonRules.OT10 Then
                    Return 600
                Else
                    Return 900
                End If
		End Select
		
	End Function
	
	''' <summary>
	''' Squib kick: d1 up to 60 gives 50 - d4, up to 80 gives 40 - d4, up to 98 gives 60 - d4, and
	''' 99 or more goes out of bounds through KickOB with 15 yards taken off.
	''' </summary>
	Sub KickoffSquib()
        Dim Yard As Integer, KOYards As Integer
        Dim KickBase As Integer, OBPossible As Integer
		
		With glGame(glGlobal.RTSGame)
            KickBase = 45 - (glSeasonRules.KOYL * 5)
            OBPossible = 30 - KickBase

            Yard = .YardLine

            If glGA(glGlobal.RTSGame).Quarter = Q1 And .Seconds = GetQuarterLength(Q1) Then
                ShowComm("Kick\Kickoff", "KOStart", "", False, False)
                KOWeatherComm()
            ElseIf glGA(glGlobal.RTSGame).Quarter = Q3 And .Seconds = GetQuarterLength(Q3) Then
                ShowComm("Kick\Kickoff", "KOQ3", "", False, False)
                KOWeatherComm()

            ElseIf glGA(glGlobal.RTSGame).Quarter = OT1 And .Seconds = GetQuarterLength(OT1) Then
                ShowComm("Kick\Kickoff", "KOOT", "", False, False)
                KOWeatherComm()
            Else
                ShowComm("Kick\Kickoff", "KORestart", "", False, False)
            End If
			
			glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = Play.KickoffSquib
			
			Select Case .Dice(eDice.d1)
				Case Is <= 60
					KOYards = 50 - .Dice(eDice.d4)
				Case Is <= 80
					KOYards = 40 - .Dice(eDice.d4)
                Case Is <= 98
					KOYards = 60 - .Dice(eDice.d4)
                Case Else
                    KickOB(OBPossible, True)
            End Select
			
            ' This commentary test uses KOYards before OBPossible is added.
            If .YardLine + KOYards > 80 Then
                ShowComm("Kick\Kickoff", "UPSquib20", "", False, False)
            Else
                ShowComm("Kick\Kickoff", "UPSquib", "", False, False)
            End If

            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickOB = False Then
                KOYards = KOYards + OBPossible
                ' The kick is capped at the goal line: Yard 35 with KOYards 70 becomes 65, leaving
                ' YardLine 0.
                If KOYards + Yard > 100 Then
                    KOYards = 100 - Yard
                End If

                .YardLine = 100 - Yard - KOYards
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist = KOYards

                .Play.KOLength = KOYards
            Else
                KOYards = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist
            End If

		End With
		
	End Sub
	
	''' <summary>
	''' Onside kick: SRoll is the kicking team's count of earlier onside tries (OSK1 home, OSK2
	''' visitor), raised by one at the end of every try.
	''' </summary>
	Sub KickoffOS()
		
		Dim SRoll As Integer, OSK As Integer
		
		With glGame(glGlobal.RTSGame)

            SRoll = .OSK1
            If .Poss = Team.vis Then SRoll = .OSK2

            ShowComm("Kick\Kickoff", "Onside", "", False, False)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = Play.KickoffOnside

            ' The recovery chance is 15, or 7 under OSK2018 or KO2024; a first try before the
            ' fourth quarter doubles it, and a kick from beyond the 50 resets it to the base
            ' value.
            OSK = 15
            If glSeasonRules.OSK2018 Or glSeasonRules.KO2024 Then OSK = 7

            If glGA(glGlobal.RTSGame).Quarter < 4 And SRoll = 0 Then
                OSK = 30
                If glSeasonRules.OSK2018 Or glSeasonRules.KO2024 Then OSK = 15
            End If

            If .YardLine > 50 Then
                OSK = 15
                If glSeasonRules.OSK2018 Or glSeasonRules.KO2024 Then OSK = 7
            End If

            ' With YardLine 35 and d4 5, a recovery puts the ball at 50 for the kicker and a
            ' failed try leaves the receiver at 100 - 50 = 50.
            Select Case .Dice(eDice.d1)
                Case Is <= OSK
                    .YardLine = .YardLine + 10 + .Dice(eDice.d4)
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist = 10 + .Dice(eDice.d4)
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OSKR = True

                    .Play.OSKR = True
                    ChangePossession(False, True)
                Case Is <= 95
                    .YardLine = 100 - (.YardLine + 10 + .Dice(eDice.d4))
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist = 10 + .Dice(eDice.d4)
                Case Else
                    ' A top roll in pro play with no earlier onside violation travels only 5 +
                    ' Int(d4 / 2) and is flagged; college, or a game where OSK is already set,
                    ' treats it as a normal failed try.
                    If glUserOpt.College = True Or .OSK Then
                        .YardLine = 100 - (.YardLine + 10 + .Dice(eDice.d4))
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist = 10 + .Dice(eDice.d4)
                    Else
                        .YardLine = .YardLine + 5 + Int(.Dice(eDice.d4) / 2)
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist = 5 + Int(.Dice(eDice.d4) / 2)
                        OSKPenalty()

                    End If

            End Select

            Select Case .Poss
                Case Team.Home
                    .OSK1 += 1
                Case Team.vis
                    .OSK2 += 1
            End Select

            ' SquibRec is set for every onside outcome.
            .Play.SquibRec = True

        End With

	End Sub
	
	''' <summary>
	''' Free kick by the punter: a dice band picks a two-digit length from a table, then d4, weather
	''' and 15 yards are added and the landing spot is set from the kicking spot.
	''' </summary>
	Sub KickoffQK()
		
		Dim L_Long As Integer, KOYard As Integer
		Dim PuntRet As Integer, KOYards As Integer
		
		With glGame(glGlobal.RTSGame)
			
			glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = Play.KickoffFreeKick
			
			' L_Long (punter rating minus 1) indexes the 30-character tables and KOYard (LG minus
			' 4, shifted by wind, held to 0 to 5) indexes the 12-character ones; each index picks
			' two characters starting at 1 + index*2, so KOYard 2 reads characters 5 and 6.
			L_Long = .Players(.Poss).Players(.Punt(.Poss)).P.Rating - 1
			KOYard = .Players(.Poss).Players(.Punt(.Poss)).P.LG - 4
			
			.Play.Player = .Punt(.Poss)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Punt(.Poss)).UID
            ShowComm("Kick\Kickoff", "KOFreeKick", "", False, False)
			
			' Wind stronger than 13 lowers KOYard by one when kicking into it and raises it by one
			' otherwise.
			If fGetGameWeather(0).WindS > 13 And fIntoWind() Then KOYard -= 1
			If fGetGameWeather(0).WindS > 13 And fIntoWind() = False Then KOYard += 1
			If KOYard < 0 Then KOYard = 0
			If KOYard > 5 Then KOYard = 5
			
			glGlobal.RollDiceTitle = "FreeKick"
			
			RollDice()
			
			ShowDice("FreeKick", False)
			
            Select Case .Dice(eDice.d1)

                Case Is <= 2
                    .Play.ReturnYds = Val(Mid$("405060708090", 1 + (KOYard * 2), 2))
                Case Is <= 4
                    .Play.ReturnYds = Val(Mid$("405055657585", 1 + (KOYard * 2), 2))
                Case Is <= 6
                    .Play.ReturnYds = Val(Mid$("404550555555", 1 + (KOYard * 2), 2))
                    If KOYard > 3 Then .Play.ReturnYds += .Dice(eDice.d4)
                Case Is <= 10
                    .Play.ReturnYds = Val(Mid$("404550505050", 1 + (KOYard * 2), 2))
                Case Is <= 20
                    .Play.ReturnYds = Val(Mid$("404545454545", 1 + (KOYard * 2), 2))
                Case Is <= 30
                    .Play.ReturnYds = Val(Mid$("303234363840424446485050515354", 1 + (L_Long * 2), 2))
                Case Is <= 40
                    .Play.ReturnYds = Val(Mid$("283032343638404244464848495152", 1 + (L_Long * 2), 2))
                Case Is <= 50
                    .Play.ReturnYds = Val(Mid$("262830323436384042444646474950", 1 + (L_Long * 2), 2))
                Case Is <= 60
                    .Play.ReturnYds = Val(Mid$("242628303234363840424444454748", 1 + (L_Long * 2), 2))
                Case Is <= 70
                    .Play.ReturnYds = Val(Mid$("222426283032343638404242434546", 1 + (L_Long * 2), 2))
                Case Is <= 85
                    .Play.ReturnYds = Val(Mid$("353535353535353535353539414143", 1 + (L_Long * 2), 2))
                Case Is <= 95
                    .Play.ReturnYds = Val(Mid$("303030303030303030303034363638", 1 + (L_Long * 2), 2))
                Case Is <= 99
                    .Play.ReturnYds = 20 + .Dice(eDice.d4)
                Case 100
                    .Play.ReturnYds = 10 + (.Dice(eDice.d4) * 2)
            End Select

            .Play.ReturnYds += .Dice(eDice.d4)

            If glSeasonOpt.Weather = True Then
                KickAdj(eStat.FGKick)
                .Play.ReturnYds = .Play.ReturnYds + .Play.KickAdj(0)
                .Play.ReturnYds = .Play.ReturnYds + .Teams(.Poss).Weather(eStat.FGKick)
            End If

            .Play.ReturnYds += 15
            KOYards = .Play.ReturnYds
            ' ReturnYds only carries the free-kick length and is cleared so the return starts from
            ' zero.
            .Play.ReturnYds = 0
            PuntRet = .YardLine
            .YardLine = 100 - PuntRet - KOYards

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist = KOYards
            .Play.KOLength = KOYards

            IRN("QKTB")
			' Beyond three yards deep is always a touchback; anywhere else in the end zone it is a
			' touchback when fRand(10, 1) exceeds 7.
			If .YardLine < -3 Or (.YardLine < 0 And fRand(10, 1) > 7) Then
				.Play.TB = True
				FindPlayerStats(.Punt(.Poss), .Poss)
				If glUserOpt.College = True Then
					If .YardLine < 0 Then
						KOYards = KOYards + .YardLine
						.YardLine = 0
					End If
				End If
			End If
        End With
		
	End Sub
	
	''' <summary>
	''' Out-of-bounds kick: the distance is 54 + fRand(15, 1) + sMod, 15 less for a squib, and
	''' anything past the goal line is pulled back to MaxOB minus fRand(5, 1).
	''' </summary>
	Sub KickOB(ByVal sMod As Integer, Optional ByVal sSquib As Boolean = False)
        Dim MaxOB As Integer
		
		With glGame(glGlobal.RTSGame)
            MaxOB = 100 - .Play.OriginalYardLine

            IRN("KO OB")
			glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist = 54 + fRand(15, 1) + sMod
			If sSquib = True Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist - 15
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist > MaxOB Then IRN("sKtoGL") : glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist = MaxOB - fRand(5, 1)
			.Play.KOLength = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickDist
			
			ShowComm("Kick\Kickoff", "KOOB", Format(100 - .Play.OriginalYardLine - .Play.KOLength), False, False)
			
			' Rules 1 and 2 give the receiver the ball 30 or 35 yards beyond the kicking spot, so
			' OriginalYardLine 35 gives YardLine 35 or 30. Rule 3 throws penalty 25 on the kicking
			' team, which Kickoff handles in its flag branch; any other value sets only distance
			' and commentary.
			Select Case glSeasonRules.KOOBRule
				Case 1, 2
					glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickOB = True
					.Play.KickOB = True
					.Play.OB = True
					.Play.PlayOB = True
					glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
					
					.YardLine = 100 - (.Play.OriginalYardLine + 30 + (glSeasonRules.KOOBRule - 1) * 5)
					If glSeasonRules.KOOBRule = 1 Then
						ShowComm("Kick\Kickoff", "KOOB35", "", False, False)
					Else
						ShowComm("Kick\Kickoff", "KOOB40", "", False, False)
					End If

                Case 3

                    OutputKOOB()

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickOB = True
					.Play.NoPens += 1
					.Play.PenTeam = .Poss
					.Play.FlagDown = True
					.Play.PenNo = 25
			End Select
			
		End With
	End Sub
	
	''' <summary>
	''' Flags penalty 22 on the kicking team and sets OSK, which KickoffOS checks so a later top
	''' onside roll is not flagged again.
	''' </summary>
	Sub OSKPenalty()
		
		With glGame(glGlobal.RTSGame)
			
			.Play.NoPens += 1
			.Play.PenTeam = .Poss
			.Play.FlagDown = True
			.Play.PenNo = 22
			
			.OSK = True
			
		End With
		
	End Sub
	
End Module
