Module Engine_Pass_Incomplete
	Sub IncompletePass(Optional ByVal sThrowAway As Boolean = False)

		'SPECIAL TEAMS INITIATE IN FINISH PLAY
		With glGame(glGlobal.RTSGame)
			.Play.Incomplete = True
			If .Play.PlayType = 13 Then
				'SPECIAL TEAMS INITIATE IN FINISH PLAY
				glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 29
			ElseIf glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FakeFG Then
				'PASS
				glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 33
			Else
				'PASS
				glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 3
			End If
			' Must follow the PlayType 13 check above, which reads the old type.
			.Play.PlayType = 3
			.Play.ChooseOBP = False

			GetPassCatch()

			If .Play.GoForEZ Then
				'IF THEY WANT TO SCORE ON THIS PLAY THEY PICK RANDOM NUMBER
				IRN("Inc Pass Length")
				.PassCatch = CInt(100 - .YardLine + fRand(8, 1))
			End If

			' Caps the throw at the goal line, so from the 95 a 10-yard catch becomes 5.
			If (.Play.OriginalYardLine + .PassCatch) > 99 Then .PassCatch = 100 - .Play.OriginalYardLine

			' Only a pass ending exactly at the goal line qualifies: under IncTo20, a fourth-down
			' incompletion into the end zone moves the ball back to the 80, except on an extra
			' point.
			If .PassCatch + .Play.OriginalYardLine = 100 Then
				If (glSeasonRules.IncTo20 = True) And (.Play.NeedXP = False) Then
					If .Down = 4 Then
						If .YardLine > 80 Then
							.YardLine = 80
							.Play.IntoEZ = True
						End If
					End If
				End If
			End If

			If .Play.Hurried Then
				'IF PLAYER WAS HURRIED, GIVE HURRY PLAYERS A CHANCE FOR TACKLE
				GetHurry()
			End If

			If .Play.Player_Hurry = 0 Then
				GetPD()
			End If


			CommIncomplete()

			If .Play.FlagDown = False Then
				FinishPlay(False)
			End If
		End With

	End Sub

	Sub IncompletePassUP(Optional ByVal sThrowAway As Boolean = False)
		'SPECIAL TEAMS INITIATE IN FINISH PLAY
		With glGame(glGlobal.RTSGame)
			.Play.Incomplete = True
			.Play.PlayType = 3
			'PASS
			glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 3

			GetPassCatch()

			If (.YardLine + .PassCatch) > 99 Then .PassCatch = 100 - .Play.OriginalYardLine

			ShowComm("Incomplete\Inc-UP", "CatchUP", "", False, False)
		End With
	End Sub
End Module
