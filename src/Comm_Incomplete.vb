''' <summary>
''' Builds the spoken play-by-play for an incomplete pass from the current game's play record,
''' handing commentary sections and keys to ShowComm in the order they are heard. It first rolls the
''' side decisions: whether this is a throwaway, whether a catch query is raised and whether that
''' query is out of bounds. It then plays the throw line and one outcome line, picked from batted
''' ball, pass interference, pass defended or the recorded PassReason. A raised query is then
''' resolved as not OK, and a pending conversion hands off to Comm_PT2. Penalty 10 and Hail Mary
''' plays take short paths that skip the rest.
''' </summary>
Module Comm_Incomplete

    Public Sub CommIncomplete()

        'This is the main function for all incomplete passes

        'Variables: Temporary

        Dim iPD As Integer
        Dim sTrim As String
        Dim sTrimThrow As String
        Dim sTrimMid As String

        Dim bQuery As Boolean
        Dim bQueryOB As Integer
        Dim bThrowaway As Boolean

        ' sStart becomes "O" for outside passes and "I" for hurried inside passes and is appended
        ' to the Throw key, so an outside PassLength 1 pass plays "ThrowLO".
        Dim sStart As String = ""

        With glGame(glGlobal.RTSGame)

            'Setup Outside only for now
            If .Play.PassOutside Then sStart = "O"
            If .sHurry(.Poss) And Not .Play.PassOutside Then sStart = "I"

            ' A throwaway needs a down other than fourth, a fRand(100, 2) roll within the
            ' Throwaway option, and a penalty other than 5 or 6. It only changes the line used
            ' when PassReason matches no other case.
            If Not .Down = 4 And fRand(100, 2) <= glOptions.Throwaway Then If .Play.PenNo <> 5 And .Play.PenNo <> 6 Then bThrowaway = True

            ' No out-of-bounds query is possible for hurried inside passes, for clutch defence, or
            ' when the catch spot (PassCatch plus OriginalYardLine) is exactly 100 or below 1.
            ' Otherwise outside passes always get one, and other passes get one on a fRand(10, 2)
            ' roll under 4. The -1 is read later through the <> False tests.
            If sStart = "I" Or (.PassCatch + .Play.OriginalYardLine = 100 Or .PassCatch + .Play.OriginalYardLine < 1) Or .Play.ClutchDef Then
                bQueryOB = 0
            Else
                If glInternet.Connected = True Then Internet_RN.IRN("Comm Inc OB")
                If fRand(10, 2) < 4 Or sStart = "O" Then
                    bQueryOB = -1
                End If
            End If

            If glInternet.Connected = True Then Internet_RN.IRN("Comm Inc Query")

            ' The query happens on a fRand(100, 2) roll within the IncDes option, and it clears
            ' both assist players.
            If fRand(100, 2) <= glOptions.IncDes Then
                bQuery = True
                .Play.Player_Assist = 0
                .Play.Player_Assist1 = 0
            End If

            ' iPD is 7 only under clutch defence, and it gates both pass-interference lines below.
            If .Play.ClutchDef Then iPD = 7

            ' Penalty 10 plays only the IG line, skipping the query and two-point steps as well.
            If .Play.PenNo = 10 Then
                ShowComm("Pass\IG", "IG", "", False, False)
            Else
                ' A Hail Mary cancels any query, plays its own throw and incompletion lines,
                ' checks for a flag and returns before the two-point step.
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True Then
                    bQuery = False
                    ShowComm("Pass\HailMary", "HailMary", "", False, False)
                    ShowComm("Incomplete\Inc-HM", "HM", "", False, False)
                    ThrowFlagOnField()
                    Exit Sub
                End If
                ' After Trim, the two-character table maps PassLength 1 to "L", 2 to "ML", 3 to
                ' "M", 4 to "MS" and 5 to "S".
                sTrim = Trim(Mid("L MLM MSS ", 1 + ((.Play.PassLength - 1) * 2), 2))
                sTrimThrow = Trim(Mid("L MLM MSS ", 1 + ((.Play.PassLength - 1) * 2), 2))
                ' sTrimMid maps lengths 1 to 3 to "L" and lengths 4 and 5 to "S"; it is used only
                ' for the interference keys.
                sTrimMid = Trim(Mid("LLLSS", .Play.PassLength, 1))
                'Start with the Pass\Throw<length><str> section
                'The incomplete catch sections are <length> (<L,LM,MS,SS>
                'The sStart used to store the "O" for Outside passes
                'Adjust here if necessary

                If .Play.PassLength = 5 Then 'screen or rb short
                    ' With PassLength 5, PlayNumber 4 gives "ThrowSC" with no suffix; otherwise
                    ' ThisPlay 4 gives "ThrowSRB" plus any sStart suffix. Only the throw key
                    ' changes; later lines keep sTrim.
                    If .Play.PlayNumber = 4 Then
                        sTrimThrow = "SC"
                        sStart = ""
                    ElseIf .Play.ThisPlay = 4 Then
                        sTrimThrow = "SRB"
                    End If
                End If

                'Play Comm
                ShowComm("Pass\Throw", "Throw" + sTrimThrow + sStart, "", False, False)
                ' Placed here, any flag call falls between the throw and the outcome.
                ThrowFlagOnField()

                'Play the Play
                If bQuery = True Then 'Catch Section but no head Numbers
                    'Catches a Query Here
                    If bQueryOB <> False Then
                        ' Keys join pass length and boundary, e.g. "MSCatchOB" for a length-4
                        ' out-of-bounds query.
                        ShowComm("Query\Query", sTrim + "CatchOB", "", False, False)
                    Else
                        ShowComm("Query\Query", sTrim + "CatchIB", "", False, False)
                    End If
                Else
                    If glInternet.Connected = True Then Internet_RN.IRN("Comm Batted")

                    ' A batted ball needs a fRand(20, 2) roll of 1 and is barred for penalties 5
                    ' and 6 and for play number 10. Penalty 5 under clutch defence with a fRand(4,
                    ' 2) roll of 1 instead marks DummyPI and plays "LPI" or "SPI".
                    If fRand(20, 2) = 1 And Not .Play.PenNo = 5 And Not .Play.PenNo = 6 And Not .Play.PlayNumber = 10 Then
                        ShowComm("Incomplete\Inc-Bat", "Bat", "", False, False)
                    ElseIf Not bQuery And .Play.PenNo = 5 And fRand(4, 2) = 1 And iPD = 7 Then
                        .Play.DummyPI = -1
                        ShowComm("Incomplete\Inc-PI", sTrimMid + "PI", "", False, False)
                    ElseIf Not bQuery And Not .Play.FlagDown And fRand(50, 2) = 1 And iPD = 7 And .Play.PenNo = 0 Then
                        ' This no-call interference line needs no flag down, no penalty, clutch
                        ' defence and a fRand(50, 2) roll of 1.
                        ShowComm("Incomplete\Inc-PI", sTrimMid + "PINO", "", False, False)
                    Else 'Incomplete
                        'Defensive Battled Down
                        If .Play.Player_PD > 0 Then
                            ' A recorded pass defender takes precedence over PassReason.
                            ShowComm("Incomplete\Inc-PD", sTrim, "", False, False)
                        Else
                            Select Case .Play.PassReason
                                Case 1
                                    ShowComm("Incomplete\Inc-QB", sTrim, "", False, False)
                                Case 3
                                    ShowComm("Incomplete\Inc-Rec", sTrim, "", False, False)
                                Case 2
                                    ShowComm("Incomplete\Inc-Def", sTrim, "", False, False)
                                Case 12
                                    ShowComm("Incomplete\Inc-Temp", sTrim, "", False, False)
                                Case 13
                                    ' WindD 4 and 8 play the crosswind line; for any other
                                    ' direction, fIntoWind chooses between against and with.
                                    Select Case glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindD
                                        Case 4, 8
                                            ShowComm("Incomplete\Inc-WindCross", sTrim, "", False, False)
                                        Case Else
                                            If fIntoWind() Then
                                                ShowComm("Incomplete\Inc-WindAgainst", sTrim, "", False, False)
                                            Else
                                                ShowComm("Incomplete\Inc-WindWith", sTrim, "", False, False)
                                            End If
                                    End Select
                                Case 14
                                    ' Any snow amount above 0 selects the snow line; otherwise the
                                    ' rain line plays.
                                    If glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.sNoW > 0 Then
                                        ShowComm("Incomplete\Inc-Snow", sTrim, "", False, False)
                                    Else
                                        ShowComm("Incomplete\Inc-Rain", sTrim, "", False, False)
                                    End If
                                Case 15 'Pass Interference
                                    ShowComm("Incomplete\Inc-Int", sTrim, "", False, False)
                                Case Else
                                    If bThrowaway Then
                                        ShowComm("Incomplete\Inc-Throwaway", sTrim, "", False, False)
                                    Else
                                        ShowComm("Incomplete\Inc-N", sTrim, "", False, False)
                                    End If
                            End Select
                        End If
                    End If
                End If

                ' The boundary line is always followed by QueryNotOK, so the incompletion stands.
                If bQuery = True Then
                    If bQueryOB <> False Then
                        ShowComm("Query\Query", "QueryOB", "", False, False)
                    Else
                        ShowComm("Query\Query", "QueryIB", "", False, False)
                    End If
                    ShowComm("Query\Query", "QueryNotOK", "", False, False)
                End If

                ' Comm_PT2 runs when a conversion is still needed and Pt2Def is 0.
                If .Play.NeedXP And .Play.Pt2Def = 0 Then Comm_PT2()

            End If

        End With

    End Sub

End Module
