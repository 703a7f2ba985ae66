''' <summary>
''' Turns the outcome of a run play, already stored on the current game's Play object, into a
''' sequence of ShowComm commentary lines plus analyst remarks, penalty flags and scoring calls.
''' CommRun picks a commentary folder and line type from the yardage, the fumble, weather, stuff,
''' safety and out-of-bounds flags, and a suffix string built from the fumble, weather and assist
''' state. For gains over 20 yards CommRun hands off to LongGainRush, which narrates the run by yard
''' markers. Both routines read the game from glGame(glGlobal.RTSGame) and release only their local
''' reference at the end.
''' </summary>
Module Comm_Run
    ''' <summary>
    ''' sFumb says a fumble happened, and sQB and sWR are passed unchanged to every ShowComm call
    ''' for this play. The routine returns nothing; all output goes through ShowComm,
    ''' ThrowFlagOnField and the scoring routines.
    ''' </summary>
    Public Sub CommRun(ByVal sFumb As Boolean, Optional ByVal sQB As Boolean = False, Optional ByVal sWR As Boolean = False)
        Dim aYds As Integer
        Dim aBigGain As Boolean
        Dim aTG As Integer
        Dim aFume As Boolean
        Dim aShow As String = ""
        Dim aWeather As Integer
        Dim m_Game As c_Game = glGame(glGlobal.RTSGame)
        Dim f_Fume As Boolean = sFumb
        Dim aSurface As String = ""
        IRN("Comm Run Fumb")
        ' The fumble is only described when a roll from fRand(100, 2) is at or below
        ' glOptions.FumbleDes, so with FumbleDes at 40 a roll of 55 clears sFumb. f_Fume still
        ' holds the caller's original value for the big-gain test further down.
        If fRand(100, 2) > glOptions.FumbleDes And sFumb = True Then sFumb = False
        If sFumb Then m_Game.Play.NoShowFumble = True
        aTG = m_Game.ToGo
        If glInternet.Connected = True Then IRN("Comm Run measure")
        ' A first-down measurement is only considered on a clean play: no described fumble, no
        ' weather slip, no stuff and no penalty, plus a roll within glOptions.D1Measure.
        If sFumb = False And m_Game.Play.Weather_RushSlip = 0 And fRand(100, 2) <= glOptions.D1Measure And m_Game.Play.Stuff = False And m_Game.Play.PenNo = 0 Then
            If m_Game.ToGo + m_Game.Play.OriginalYardLine > 100 Then
                aTG = 100 - m_Game.Play.OriginalYardLine
            End If
            ' YardAdded records a gain that was exactly the distance needed (1) or one yard short
            ' (2), which are close calls near the sticks. Inside the 1-yard area (YardLine 99 and
            ' up) it is left at 0.
            If m_Game.YardLine < 99 Then
                If m_Game.Play.ReturnYds = m_Game.ToGo Then m_Game.Play.YardAdded = 1
                If m_Game.Play.ReturnYds = m_Game.ToGo - 1 Then m_Game.Play.YardAdded = 2
            End If
        End If
        Dim aGet As Boolean
        Dim aMiss As Boolean
        Dim aChoose As Boolean
        ' The out-of-bounds option lines apply only when the runner chose to go out of bounds, no
        ' measurement was set up, and the play had no lateral yardage.
        If m_Game.Play.YardAdded = 0 And m_Game.Play.ChooseOBR = True And m_Game.Play.OB = True And glGA(glGlobal.RTSGame).GAPBP(m_Game.PBPNo).LateralYds = 0 Then
            aChoose = True
            ' With ToGo 5, a return of 5 to 8 yards sets aGet (first down made), while 3 or 4
            ' yards sets aMiss (just short).
            If m_Game.Play.ReturnYds - m_Game.ToGo = 1 Or m_Game.Play.ReturnYds - m_Game.ToGo = 2 Or m_Game.Play.ReturnYds - m_Game.ToGo = 3 Or m_Game.Play.ReturnYds - m_Game.ToGo = 0 Then aGet = True
            If m_Game.Play.ReturnYds - m_Game.ToGo = -1 Or m_Game.Play.ReturnYds - m_Game.ToGo = -2 Then
                If m_Game.Play.YardAdded = 0 Then aMiss = True
            End If
        End If
        aYds = m_Game.Play.ReturnYds
        ' A run that was cut well short of its original result is forced into the long-run branch.
        ' For example, originalResult 20 and ReturnYds 8 gives a difference of 12, so aYds becomes
        ' 10 and aBigGain is set, which later selects the "Run\Run-Def" lines.
        If m_Game.Play.originalResult - m_Game.Play.ReturnYds > 6 And m_Game.Play.Stuff = False And m_Game.Play.ReturnYds > 5 And f_Fume = False Then
            aYds = 10
            aBigGain = True
        End If
        If m_Game.Play.HoldingPen = True Then ThrowFlagOnField()
        ' aShow becomes the suffix of the commentary folder name. For example, a fumble with a
        ' player assist and no weather fumble yields "FT+", giving "Run\RunSmall-FT+".
        If sFumb Then aShow &= "F"
        If m_Game.Play.Weather_Fumble Then
            ' A weather fumble rolls against Weather(6, 0). A result within Weather(6, 1) marks
            ' the cold-hands analyst remark shown near the end; otherwise "WR" is added to the
            ' suffix.
            aWeather = fRand(m_Game.Weather(6, 0), 2)
            If aWeather <= m_Game.Weather(6, 1) Then aFume = True Else aShow &= "WR"
        End If
        aShow &= "T"
        If m_Game.Play.Player_Assist > 0 Then aShow &= "+"
        Dim aErrand As String = ""
        Dim aType As String
        ' The weather-slip branch replaces all normal run commentary with the "Run\RunSlip"
        ' folder, and its type is chosen from the actual ReturnYds rather than aYds.
        If m_Game.Play.Weather_RushSlip > 0 And m_Game.Weather(1, 3) < 0 Then
            ' The surface comes from the college or pro stadium table, depending on
            ' glUserOpt.College. A surface code of 1 reads as grass and any other code reads as
            ' turf.
            Select Case If(glUserOpt.College, glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface, glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface)
                Case 1
                    aSurface = "grass"
                Case Else
                    aSurface = "turf"
            End Select
            aErrand = "Run\RunSlip"
            Select Case m_Game.Play.ReturnYds
                Case Is < 0
                    aType = "Loss"
                Case 0
                    aType = "NoGain"
                Case 1 To 3
                    aType = "Small"
                Case 4 To 8
                    Select Case m_Game.Play.PlayNumber
                        Case 1, 3
                            aType = "Medium"
                        Case Else
                            aType = "Medium-Outside"
                    End Select
                Case Else
                    Select Case m_Game.Play.PlayNumber
                        Case 1, 3
                            aType = "Long"
                        Case Else
                            aType = "Long-Outside"
                    End Select
                    ' A long slipping run plays several lines in a row: the run itself, then the
                    ' tackle, and possibly a missed-chance line. The last aType is spoken by the
                    ' final ShowComm call after the Select.
                    ShowComm(aErrand, aType, aSurface, sQB, sWR)
                    aType = "Long-Tackle"
                    ' With OriginalYardLine 60, ReturnYds 25 and a slip of 20, the sum is 105,
                    ' which is over 99. The runner would have scored without slipping, so
                    ' "Long-TDMissed" follows "Long-Tackle".
                    If m_Game.Play.ReturnYds + m_Game.Play.OriginalYardLine + m_Game.Play.Weather_RushSlip > 99 Then
                        ShowComm(aErrand, aType, aSurface, sQB, sWR)
                        aType = "Long-TDMissed"
                    ElseIf m_Game.Play.Weather_RushSlip > 20 And m_Game.Play.ReturnYds > 10 Then
                        ShowComm(aErrand, aType, aSurface, sQB, sWR)
                        aType = "Long-GainMissed"
                    End If
            End Select
        Else
            ' The normal branch uses aYds, which can differ from ReturnYds after the big-gain
            ' adjustment. PlayNumber 1 and 3 are treated as inside runs and every other value as
            ' an outside run.
            Select Case aYds
                Case Is < -3
                    aErrand = "Run\RunBigLoss-" & aShow
                    ' A safety replaces the loss folder but keeps the inside or outside type.
                    If m_Game.Play.SAF = True Then aErrand = "Run\RunSafety"
                    Select Case m_Game.Play.PlayNumber
                        Case 1, 3
                            aType = "Inside"
                        Case Else
                            aType = "Outside"
                            If m_Game.Play.PlayOB = True And sFumb = False Then aType &= "-OB"
                    End Select
                Case Is < 0
                    aErrand = "Run\RunLoss-" & aShow
                    If m_Game.Play.SAF = True Then aErrand = "Run\RunSafety"
                    Select Case m_Game.Play.PlayNumber
                        Case 1, 3
                            aType = "Inside"
                        Case Else
                            aType = "Outside"
                            If m_Game.Play.PlayOB = True And sFumb = False Then aType &= "-OB"
                    End Select
                    If m_Game.Play.SAF = False Then
                        ' A stuffed loss switches to the stuff folder. Its type "Stuff-" keeps a
                        ' trailing dash, unlike the "Stuff" type used on a no-gain stuff.
                        If m_Game.Play.Stuff = True Then
                            aErrand = "Run\RunStuff-" & aShow
                            aType = "Stuff-"
                        End If
                    End If
                Case 0
                    ' A zero-yard play with a measurement set up is voiced as a small gain rather
                    ' than no gain.
                    If m_Game.Play.YardAdded = 0 Then
                        aErrand = "Run\RunNoGain-" & aShow
                    Else
                        aErrand = "Run\RunSmall-" & aShow
                    End If
                    If m_Game.Play.Stuff = True Then
                        aErrand = "Run\RunStuff-" & aShow
                        aType = "Stuff"
                    Else
                        Select Case m_Game.Play.PlayNumber
                            Case 1, 3
                                aType = "Inside"
                            Case Else
                                aType = "Outside"
                                If m_Game.Play.PlayOB = True And sFumb = False Then aType &= "-OB"
                        End Select
                    End If
                Case 1 To 3
                    aErrand = "Run\RunSmall-" & aShow
                    ' On a touchdown or a good try, the TD folder replaces the suffixed one, and
                    ' the out-of-bounds option lines below are skipped.
                    If m_Game.Play.RushTD = True Or m_Game.Play.Good = True Then aErrand = "Run\RunSmall-TD"
                    Select Case m_Game.Play.PlayNumber
                        Case 1, 3
                            aType = "Inside"
                        Case Else
                            aType = "Outside"
                            If m_Game.Play.RushTD = False And m_Game.Play.Good = False Then
                                If m_Game.Play.PlayOB = True And sFumb = False Then
                                    ' When more than one option flag is set, aGet wins over aMiss,
                                    ' and aMiss wins over aChoose. Without any of them, an outside
                                    ' run out of bounds just gets "Outside-OB".
                                    If aGet = True Then
                                        aErrand = "Run\Run-Opt-OB"
                                        aType = "Small-GetD1"
                                    ElseIf aMiss = True Then
                                        aErrand = "Run\Run-Opt-OB"
                                        aType = "Small-MissD1"
                                    ElseIf aChoose = True Then
                                        aErrand = "Run\Run-Opt-OB"
                                        aType = "Small-Choose"
                                    Else
                                        aType = "Outside-OB"
                                    End If
                                End If
                            End If
                    End Select
                Case 4 To 8
                    aErrand = "Run\RunMedium-" & aShow
                    If m_Game.Play.RushTD = True Or m_Game.Play.Good = True Then aErrand = "Run\RunSmall-TD"
                    Select Case m_Game.Play.PlayNumber
                        Case 1, 3
                            aType = "Inside"
                        Case Else
                            aType = "Outside"
                            If m_Game.Play.RushTD = False And m_Game.Play.Good = False Then
                                If m_Game.Play.PlayOB = True And sFumb = False Then
                                    If aGet = True Then
                                        aErrand = "Run\Run-Opt-OB"
                                        aType = "Medium-GetD1"
                                    ElseIf aMiss = True Then
                                        aErrand = "Run\Run-Opt-OB"
                                        aType = "Medium-MissD1"
                                    ElseIf aChoose = True Then
                                        aErrand = "Run\Run-Opt-OB"
                                        aType = "Medium-Choose"
                                    Else
                                        aType = "Outside-OB"
                                    End If
                                End If
                            End If
                    End Select
                ' This branch is reached for aYds of 9 or more, including the forced value 10. It
                ' always voices the RunLong opening first, then adds detail based on the real
                ' ReturnYds.
                Case Else
                    Select Case m_Game.Play.PlayNumber
                        Case 1, 3
                            aErrand = "Run\RunLong"
                            aType = "Inside"
                        Case Else
                            aErrand = "Run\RunLong"
                            aType = "Outside"
                    End Select
                    ShowComm(aErrand, aType, "", sQB, sWR)
                    Select Case m_Game.Play.ReturnYds
                        ' ReturnYds of 1 to 8 can only arrive here through the big-gain
                        ' adjustment, and in practice that needs more than 5 yards. The result is
                        ' the defence-stopped-him lines.
                        Case 1 To 8
                            aErrand = "Run\Run-Def"
                            If m_Game.Play.RushTD = True Or m_Game.Play.Good = True Then
                                aErrand = "Run\RunLong-TD"
                                aType = "Long"
                            ElseIf m_Game.Play.PlayOB = True And sFumb = False Then
                                ' A final spot past 90 gives the near-goal variant, for example
                                ' OriginalYardLine 85 plus 7 yards equals 92.
                                If m_Game.Play.OriginalYardLine + m_Game.Play.ReturnYds > 90 Then aType = "1-OB-TD" Else aType = "1-OB"
                            Else
                                If m_Game.Play.OriginalYardLine + m_Game.Play.ReturnYds > 90 Then aType = "1-TD" Else aType = "1"
                            End If
                        Case 9 To 20
                            If m_Game.Play.RushTD = True Or m_Game.Play.Good = True Then
                                aErrand = "Run\RunLong-TD"
                                aType = "Long"
                            ElseIf m_Game.Play.PlayOB = True And sFumb = False Then
                                If aBigGain = True Then
                                    aErrand = "Run\Run-Def"
                                    If m_Game.Play.OriginalYardLine + m_Game.Play.ReturnYds > 80 Then aType = "2-OB-TD" Else aType = "2-OB"
                                ElseIf aGet = True Then
                                    aErrand = "Run\Run-Opt-OB"
                                    aType = "Long-GetD1"
                                ElseIf aMiss = True Then
                                    aErrand = "Run\Run-Opt-OB"
                                    aType = "Long-MissD1"
                                ElseIf aChoose = True Then
                                    aErrand = "Run\Run-Opt-OB"
                                    aType = "Long-Choose"
                                Else
                                    aErrand = "Run\RunLong-" & aShow
                                    aType = "Long-OB"
                                End If
                            Else
                                If aBigGain = True Then
                                    aErrand = "Run\Run-Def"
                                    If m_Game.Play.OriginalYardLine + m_Game.Play.ReturnYds > 80 Then aType = "2-TD" Else aType = "2"
                                Else
                                    aErrand = "Run\RunLong-" & aShow
                                    aType = "Long"
                                End If
                            End If
                        Case Else
                            ' Runs over 20 yards are narrated inside LongGainRush, so aErrand is
                            ' cleared to suppress the closing ShowComm. The only exception is a
                            ' big gain that was not a score, which still gets a Run-Def "3" line.
                            LongGainRush(aBigGain, sFumb, sQB, sWR)
                            aErrand = ""
                            If aBigGain = True Then
                                If m_Game.Play.RushTD = False And m_Game.Play.Good = False Then
                                    If m_Game.Play.PlayOB = True And sFumb = False Then
                                        aErrand = "Run\Run-Def"
                                        aType = "3-OB"
                                    Else
                                        aErrand = "Run\Run-Def"
                                        aType = "3"
                                    End If
                                End If
                            End If
                    End Select
            End Select
        End If
        ' An empty aErrand means the commentary for this play was already fully spoken.
        If aErrand <> "" Then ShowComm(aErrand, aType, aSurface, sQB, sWR)
        ' The shadow-QB analyst remark applies only to play codes 6 and 17 against a shadowing
        ' defence that did not allow a touchdown. On a failed shadow it is spoken only when the
        ' run gained 10 or more yards.
        If (glGA(glGlobal.RTSGame).GAPBP(m_Game.PBPNo).Play = 6 Or glGA(glGlobal.RTSGame).GAPBP(m_Game.PBPNo).Play = 17) And m_Game.Defense.ShadowQB = True And m_Game.Play.RushTD = False Then
            If m_Game.Play.ShadowFail = True Then
                If m_Game.Play.ReturnYds > 9 Then ShowComm("Analyst\Shadow", "ShadowFail", "", False, False)
            Else
                If m_Game.Play.ReturnYds < 1 Then
                    ShowComm("Analyst\Shadow", "Shadow<1", "", False, False)
                ElseIf m_Game.Play.ReturnYds < 6 Then
                    ShowComm("Analyst\Shadow", "Shadow<6", "", False, False)
                Else
                    ShowComm("Analyst\Shadow", "ShadowElse", "", False, False)
                End If
            End If
        End If
        If aFume Then
            ShowComm("Analyst\Cold", "Cold", "", False, False)
        End If
        ' The flag call comes after all run commentary, so any penalty is announced after the run
        ' itself.
        ThrowFlagOnField()
        ' A fumble returned for a touchdown does not get the rushing touchdown call.
        If m_Game.Play.RushTD = True And glGA(glGlobal.RTSGame).GAPBP(m_Game.PBPNo).FumbleTD = False Then
            Comm_Touchdown(-1, False)
            ShowComm("Run\RunGeneral", "TDRun", "", sQB, sWR)
        End If
        ' After a score that needs a try, the try result is voiced only when the defence did not
        ' return it (Pt2Def 0).
        If m_Game.Play.NeedXP = True And m_Game.Play.Pt2Def = 0 Then Comm_PT2()
        m_Game = Nothing
    End Sub
    ''' <summary>
    ''' sStop is the big-gain flag from CommRun. When it is set, the very-long and gain-bucket lines
    ''' are left out because CommRun adds its own Run-Def line.
    ''' </summary>
    Public Sub LongGainRush(ByVal sStop As Boolean, ByVal sFumb As Boolean, ByVal sQB As Boolean, ByVal sWR As Boolean)
        Dim aPos As Integer
        Dim aClock As Integer
        Dim aErrand As String
        Dim aType As String
        Dim aFoldOrg As String = ""
        Dim showPosition As String = ""
        Dim m_Game As c_Game = Second_and_Ten.glGame(glGlobal.RTSGame)
        ' Position is the final spot rounded down to a ten, minus one more ten when the units
        ' digit is below 4. For example, 73 becomes 60 and 77 becomes 70, so a marker is only
        ' called once the runner is clearly past it.
        Dim Position As Integer = m_Game.Play.OriginalYardLine + m_Game.Play.ReturnYds
        If Position Mod 10 < 4 Then
            Position = Int(Position / 10) * 10 - 10
        Else
            Position = Int(Position / 10) * 10
        End If
        If sFumb = True Then aFoldOrg &= "F"
        aFoldOrg &= "T"
        If m_Game.Play.Player_Assist > 0 Then aFoldOrg &= "+"
        ' Markers at or behind the starting yard line are skipped. The loop stops at the first
        ' marker beyond Position.
        For aPos = 10 To 90 Step 10
            ' A flag can be thrown before any marker, whenever fRand(3, 2) returns 1.
            If fRand(3, 2) = 1 Then ThrowFlagOnField()
            If m_Game.Play.OriginalYardLine < aPos Then
                aErrand = "Long\Long"
                If Position >= aPos Then
                    If aPos = 50 Then
                        aType = "OverMidfield"
                    ElseIf aPos = 90 And m_Game.Play.OriginalYardLine + m_Game.Play.ReturnYds >= 100 Then
                        aType = "TD"
                    ElseIf aPos < 50 Then
                        aType = "Over"
                        showPosition = Format(aPos, "")
                    Else
                        aType = "Into"
                        ' Beyond midfield the marker is read as the opponent's yard line, so aPos
                        ' 70 is announced as "30".
                        showPosition = "" & (100 - Format(aPos, ""))
                    End If
                    ShowComm(aErrand, aType, showPosition, sQB, sWR)
                    aClock += 1
                    ' From the third marker on, a touchdown run may end early with "Gone". The
                    ' roll is compared with aClock, so the chance grows with each further marker
                    ' passed.
                    If aClock > 2 Then
                        If m_Game.Play.RushTD = True And sStop = False Then
                            IRN("Comm Long Gain Long Gone")
                            If fRand(10, 2) <= aClock Then
                                aErrand = "Run\RunLong"
                                aType = "Gone"
                                ShowComm(aErrand, aType, "", sQB, sWR)
                                Exit For
                            End If
                        End If
                    End If
                Else
                    Exit For
                End If
            End If
        Next
        ' aFoldOrg builds the same F/T/+ suffix as aShow in CommRun, but without the weather part.
        aErrand = "Run\RunLong-" & aFoldOrg
        If sStop = False Then
            If m_Game.Play.RushTD = False And m_Game.Play.Good = False Then
                If m_Game.Play.PlayOB = True And sFumb = False Then
                    aType = "VeryLong-OB"
                Else
                    aType = "VeryLong"
                End If
                ShowComm(aErrand, aType, "", sQB, sWR)
            End If
        End If
        ' Scores stop here; the scoring calls come from CommRun afterwards.
        If m_Game.Play.RushTD = True Or m_Game.Play.Good = True Then Exit Sub
        If sFumb = False And sStop = False Then
            aErrand = "Long\Long"
            ' Gains are grouped into bands: under 30, 30 to 49, 50 to 69, and 70 or more.
            Select Case m_Game.Play.ReturnYds
                Case Is < 30
                    aType = "Gain30"
                Case Is < 50
                    aType = "Gain50"
                Case Is < 70
                    aType = "Gain70"
                Case Else
                    aType = "Gain100"
            End Select
            ShowComm(aErrand, aType, "", sQB, sWR)
        End If
        m_Game = Nothing
    End Sub
End Module
