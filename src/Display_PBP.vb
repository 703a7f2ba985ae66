' Builds the play-by-play text for a football game's box-score detail grid from c_PBP play
' records. ShowPBPDetail is the entry point. It writes the clock and down columns through
' ShowPBPDown, picks a play-specific fPBP* formatter by the Play code, and appends injury, fumble
' and timeout notes; ShowPBPFumble and ShowPBPPen then add their own lines. The formatters turn
' raw yard numbers into named field positions through fPBPYL and player ids into names through the
' fGet* helpers. Lines reach glSeasonW.g_BoxDetail through PrintPBPNew, which advances the
' caller's ByRef row counter, while a row of -1 sends each finished sentence to StraightComm
' instead.
Imports System.Windows.Media

Module Display_PBP
    ''' <summary>
    ''' Each fGet* helper looks up one player id from the play record in glUIDDB and joins the
    ''' trimmed cName and sName with a single space. None of them checks the id, so several callers
    ''' test fields such as BlockPlayer, ReturnedBy or SackedBy before calling when no player may be
    ''' involved.
    ''' </summary>
    Function fGetFlea(mPBP As c_PBP) As String
        fGetFlea = Trim(glUIDDB(mPBP.Flea).cName) & " " & Trim(glUIDDB(mPBP.Flea).sName)
    End Function
    Function fGetBlock(mPBP As c_PBP)
        fGetBlock = Trim(glUIDDB(mPBP.BlockPlayer).cName) & " " & Trim(glUIDDB(mPBP.BlockPlayer).sName)
    End Function
    Function fGetP(mPBP As c_PBP) As String
        ' Player may be stored negated, and the sign is dropped for the lookup, so Player = -23
        ' and Player = 23 both resolve to glUIDDB(23).
        If mPBP.Player < 0 Then
            fGetP = Trim(glUIDDB(-mPBP.Player).cName) & " " & Trim(glUIDDB(-mPBP.Player).sName)
        Else
            fGetP = Trim(glUIDDB(mPBP.Player).cName) & " " & Trim(glUIDDB(mPBP.Player).sName)
        End If
    End Function
    Function fGetSack(mPBP As c_PBP) As String
        fGetSack = Trim(glUIDDB(mPBP.SackedBy).cName) & " " & Trim(glUIDDB(mPBP.SackedBy).sName)
    End Function
    Function fGetQB(mPBP As c_PBP) As String
        fGetQB = Trim(glUIDDB(mPBP.QB).cName) & " " & Trim(glUIDDB(mPBP.QB).sName)
    End Function
    Function fGetRet(mPBP As c_PBP) As String
        fGetRet = Trim(glUIDDB(mPBP.ReturnedBy).cName) & " " & Trim(glUIDDB(mPBP.ReturnedBy).sName)
    End Function
    Function fGetLatKO(mPBP As c_PBP) As String
        fGetLatKO = Trim(glUIDDB(mPBP.LateralKOR).cName) & " " & Trim(glUIDDB(mPBP.LateralKOR).sName)
    End Function
    Function fGetLatWR(mPBP As c_PBP) As String
        fGetLatWR = Trim(glUIDDB(mPBP.LateralWR).cName) & " " & Trim(glUIDDB(mPBP.LateralWR).sName)
    End Function
    Function fGetLatInt(mPBP As c_PBP) As String
        fGetLatInt = Trim(glUIDDB(mPBP.LateralInt).cName) & " " & Trim(glUIDDB(mPBP.LateralInt).sName)
    End Function
    Function fGetInt(mPBP As c_PBP) As String
        fGetInt = Trim(glUIDDB(mPBP.InterceptedBy).cName) & " " & Trim(glUIDDB(mPBP.InterceptedBy).sName)
    End Function
    Function fGetInjPBP(mPBP As c_PBP) As String
        fGetInjPBP = Trim(glUIDDB(mPBP.InjuryNumber).cName) & " " & Trim(glUIDDB(mPBP.InjuryNumber).sName)
    End Function
    Function fGetFumbR(mPBP As c_PBP) As String
        fGetFumbR = Trim(glUIDDB(mPBP.FumblePlayerRec).cName) & " " & Trim(glUIDDB(mPBP.FumblePlayerRec).sName)
    End Function
    ''' <summary>
    ''' Appends one grid row and writes DisplayText into column 7 of row irow, then advances irow.
    ''' Beyond the two cases noted below, 1 gives yellow text (penalty lines) and 2 red text
    ''' (fumbles, interceptions, blocked and pooch kicks). Any other value keeps the skin's
    ''' foreground brush.
    ''' </summary>
    Sub PrintPBPNew(DisplayText As String, ByRef irow As Integer, Optional iBrush As Integer = 0)
        'if iBrush = 0 then ordinary
        'if iBrush = 3 then fancy touchdown

        AddGridRow(glSeasonW.g_BoxDetail, CInt(glSeasonW.ActualHeight / 40))

        ' The row added just above is sized as the window's ActualHeight divided by 40, converted
        ' with CInt, so an 800-pixel window gives rows of 20.
        Dim wBrush As Brush = New SolidColorBrush(glSkin.Fore)
        Select Case iBrush
            Case 1
                wBrush = New SolidColorBrush(glSkin.Yellow)
            Case 3
                ' The green border covers column 7 of this row only and is added before the text
                ' block for the same cell.
                AddGridBorder(glSeasonW.g_BoxDetail, New SolidColorBrush(glSkin.Green), irow, 7, 1, 1, False)
                wBrush = Brushes.White
            Case 2
                wBrush = New SolidColorBrush(glSkin.Red)
        End Select

        ' Insert returns a new string with one leading space, so the caller's DisplayText is left
        ' as it was.
        AddGridTB(glSeasonW.g_BoxDetail, DisplayText.Insert(0, " "), wBrush, irow, 7, "LW", 16, 1, 1, "", "", 0, 0F, 0F)

        ' Advancing the ByRef counter lets ShowPBPDetail, ShowPBPFumble and ShowPBPPen each print
        ' consecutive lines for one play without writing over one another.
        irow += 1

    End Sub
    ''' <summary>
    ''' Renders one play. With iRow &gt; -1 (grid mode), the down columns, the first-down code and
    ''' the score are written into row iRow, and each text line goes through PrintPBPNew, which
    ''' advances iRow. With iRow = -1, only text lines are produced and each goes to StraightComm.
    ''' Output order is the play line (two for some interceptions), then the fumble recovery line,
    ''' then the penalty line.
    ''' </summary>
    Sub ShowPBPDetail(ByRef iRow As Integer, mPBP As c_PBP)
        Dim rbPlay As String
        ' rbPlay is the letter in front of the first-down count: "R" unless the play is a
        ' completion (Play 2), which switches it to "P".
        rbPlay = "R"
        Dim wPBP As c_PBP
        wPBP = mPBP
        ' ShowPBPDown must run before any PrintPBPNew call, because it fills columns 0–4 of row
        ' iRow, the same row the first text line then occupies.
        If iRow > -1 Then ShowPBPDown(mPBP, iRow)

        Dim sPlay As String = ""
        Dim iColor As Integer = 0

        ' When Flea holds a player id (> 0), this handoff sentence becomes a prefix. Several
        ' formatters then omit the leading QB or runner name so their text continues this
        ' sentence.
        If wPBP.Flea > 0 Then
            sPlay = fGetQB(mPBP) & " handoff to "
            sPlay = sPlay & fGetFlea(mPBP) & " who laterals it back."
        End If
        ' NoPlay1 takes precedence over everything. A fumbled snap is worded here only for Play
        ' codes other than 17, 7, 9, 38 and 10. Those codes reach the Select below, where
        ' fPBPQBRun, fPBPFG, fPBPFumblePunt and fPBPFakePunt word the bad snap themselves, while
        ' 38 ignores it. Both branches replace sPlay, so any Flea prefix is discarded.
        If wPBP.NoPlay1 Then
            sPlay = "Play Flagged Dead"
        ElseIf wPBP.FumbledSnap And Not wPBP.Play = 17 And Not wPBP.Play = 7 And Not wPBP.Play = 9 And Not wPBP.Play = 38 And Not wPBP.Play = 10 Then
            sPlay = fGetQB(mPBP) & " drops the snap."
            iColor = 2
        Else
            ' Play chooses the formatter, and its text is appended to the Flea prefix, which is
            ' empty when Flea <= 0. A Play code not listed leaves sPlay unchanged, so only the
            ' prefix plus any injury or timeout note is printed.
            Select Case wPBP.Play
                Case 14, 15, 27
                    sPlay = sPlay & fPBPKickoff(mPBP)
                Case 28
                    sPlay = sPlay & fPBPFakePuntPC(mPBP) 'fake punt player catch
                Case 32
                    sPlay = sPlay & fPBPFakeFGPC(mPBP) 'fake FG player catch
                Case 30
                    sPlay = sPlay & fPBPFakePuntRB(mPBP) 'fake punt player runs
                Case 29
                    sPlay = sPlay & fPBPFakePuntPI(mPBP) 'fake punt player intended an incomplete pass
                Case 33
                    sPlay = sPlay & fPBPFakeFGPI(mPBP) '"FAKE FG: " - pass incomplete
                Case 16
                    sPlay = sPlay & fPBPOSK(mPBP)
                Case 1
                    sPlay = sPlay & fPBPRun(mPBP)
                Case 11
                    sPlay = sPlay & fPBPEAR(mPBP) 'case 11 - end around run
                Case 10
                    sPlay = sPlay & fPBPFakePunt(mPBP) 'player runs
                Case 21
                    sPlay = sPlay & fPBPFakeFG(mPBP) 'player runs
                Case 36
                    sPlay = sPlay & fPBPFakeFGN(mPBP) 'fake field goal normal - player runs
                Case 22
                    sPlay = sPlay & fPBPFGPunt(mPBP) 'player kicks a field goal on purpose and punts it.
                Case 13
                    sPlay = sPlay & fPBPKneel(mPBP)
                Case 12
                    sPlay = sPlay & fPBPSneak(mPBP)
                Case 17
                    sPlay = sPlay & fPBPQBRun(mPBP)
                Case 6
                    sPlay = sPlay & fPBPQBScramble(mPBP) 'Quarterback runs around aimlessly
                Case 2
                    sPlay = sPlay & fPBPComplete(mPBP)
                    rbPlay = "P"
                Case 5
                    sPlay = sPlay & fPBPSack(mPBP)
                Case 7
                    sPlay = sPlay & fPBPFG(mPBP) 'field goal is attemtped
                Case 3
                    sPlay = sPlay & fPBPIncomplete(mPBP)
                Case 23
                    sPlay = sPlay & fPBPQBPass(mPBP)
                Case 24
                    sPlay = sPlay & fPBPOLPass(mPBP)
                Case 25
                    sPlay = sPlay & fPBPPuntIS() 'punt snapped through end zone
                ' An interception can produce two lines. Unless TB is set, the throw-and-pick
                ' sentence is closed with a period and printed at once in red. sPlay is then
                ' replaced with fPBPIntercepted2's return text, which the later print emits as a
                ' second line. With TB set, everything stays on one line.
                Case 4, 31, 35
                    sPlay = sPlay & fPBPIntercepted1(mPBP)
                    If Not wPBP.TB Then
                        sPlay = sPlay & "."
                        If iRow = -1 Then
                            StraightComm(sPlay, 0, 0)
                        Else
                            PrintPBPNew(sPlay, iRow, 2)
                        End If
                        sPlay = fPBPIntercepted2(mPBP)
                    End If
                Case 9
                    ' Play 9 is excluded from the earlier fumbled-snap wording, so its bad snap is
                    ' handled here by fPBPFumblePunt and coloured red.
                    If wPBP.FumbledSnap Then
                        iColor = 2
                        sPlay = sPlay & fPBPFumblePunt(mPBP)
                    Else
                        sPlay = sPlay & fPBPPunt(mPBP)
                    End If
                ' Pooch, blocked punt, blocked pooch and blocked field goal lines start red. On
                ' the non-fumble path a score below raises iColor to 3.
                Case 38
                    iColor = 2
                    sPlay = sPlay & fPBPPoochPunt(mPBP)
                Case 18
                    iColor = 2
                    sPlay = sPlay & fPBPBlockedPunt(mPBP)
                Case 39
                    iColor = 2
                    sPlay = sPlay & fPBPBlockedPoochPunt(mPBP)
                Case 8
                    sPlay = sPlay & fPBPXP(mPBP)
                Case 19
                    iColor = 2
                    sPlay = sPlay & fPBPBlockedFG(mPBP)
                Case Else
                    sPlay = sPlay
            End Select

        End If

        ' The first-down code goes in column 5 and is written only in grid mode.
        Dim sFirstDownNo As String = ""
        Dim sAccept As String = "" 'acceptance print, to put accept or decline
        If wPBP.FirstDown And iRow > -1 Then
            ' Negative FirstDownNo values from -1 to -99 print their absolute value after the
            ' run/pass letter, so -7 on a run gives "R7". Values of -100 or less have 100 added
            ' back and take "X", so -103 gives "X3". A non-negative value takes "X" when Flag is
            ' set and R or P otherwise, so 5 on a flagged pass gives "X5".
            If wPBP.FirstDownNo < 0 Then
                If wPBP.FirstDownNo > -100 Then
                    sFirstDownNo = rbPlay & CStr(-wPBP.FirstDownNo)
                Else
                    sFirstDownNo = "X" & CStr(-(100 + wPBP.FirstDownNo))
                End If
            Else
                If Not wPBP.Flag Then
                    sFirstDownNo = rbPlay & CStr(wPBP.FirstDownNo)
                Else
                    sFirstDownNo = "X" & CStr(wPBP.FirstDownNo)
                End If
            End If
            ' A positive FirstDownByPen adds a second part, so "R4" with FirstDownByPen = 2
            ' becomes "R4X2".
            If wPBP.FirstDownByPen > 0 Then sFirstDownNo = sFirstDownNo & "X" & CStr(wPBP.FirstDownByPen)
            AddGridTB(glSeasonW.g_BoxDetail, sFirstDownNo, New SolidColorBrush(glSkin.Fore), iRow, 5, "C", 16, 1, 1, "", "", 0, 0F, 0F)
        End If
        ' InjuryType 1–3 appends "Injured" and 4–6 appends "Shaken Up". Zero, negatives and 7 or
        ' more add nothing. The named player comes from InjuryNumber.
        If wPBP.InjuryType > 0 And wPBP.InjuryType < 7 Then
            If wPBP.InjuryType > 3 Then
                sPlay = sPlay & " (" & fGetInjPBP(mPBP) & " Shaken Up) "
            Else
                sPlay = sPlay & " (" & fGetInjPBP(mPBP) & " Injured) "
            End If
        End If
        ' On a fumble the play line is printed immediately in red, then the score, then
        ' ShowPBPFumble prints the recovery on the next line. The suffix is " FUMBLED" when any
        ' lateral player is set and " FUMBLE" otherwise. There is no suffix for a fumbled snap, a
        ' fumbled hand-off or a set Flea, whose formatter text already mentions the loose ball.
        If wPBP.Fumble Then
            If wPBP.LateralKOR > 0 Or wPBP.LateralInt > 0 Or wPBP.LateralWR > 0 Then
                sPlay = sPlay & " FUMBLED"
            Else
                If Not wPBP.FumbledSnap And Not wPBP.FumbledHandOff And wPBP.Flea <= 0 Then
                    sPlay = sPlay & " FUMBLE"
                End If
            End If
            If iRow = -1 Then
                StraightComm(sPlay, 0, 0)
            Else
                PrintPBPNew(sPlay, iRow, 2)
            End If
            ' A play counts as scoring when any TD or safety flag is set, or when a field goal
            ' (7), extra point (8) or two-point try is Good. The score goes to column 6 only when
            ' Flag is not set or PenNo is 10 or 4, the grounding and holding codes that the
            ' penalty and incomplete texts pair with a safety. An extra point still shows the
            ' score but keeps its normal colour.
            If wPBP.TD Or wPBP.SAF Or wPBP.ReturnTD Or wPBP.FumbleTD Or (wPBP.Play = 7 And wPBP.Good) Or (wPBP.Play = 8 And wPBP.Good) Or (wPBP.PT2 And wPBP.Good) Then
                If Not wPBP.Flag Or wPBP.PenNo = 10 Or wPBP.PenNo = 4 Then
                    If Not wPBP.Play = 8 Then iColor = 3
                    If Not iRow = -1 Then
                        AddGridTB(glSeasonW.g_BoxDetail, CStr(wPBP.OffScoreAfter) & " - " & CStr(wPBP.DefScoreAfter), New SolidColorBrush(glSkin.Fore), iRow, 6, "C", 16, 1, 1, "", "", 0, 0F, 0F)
                    End If
                End If
            End If
            ' ShowPBPFumble returns at once when Slapped is set, so such a play gets no recovery
            ' line.
            ShowPBPFumble(mPBP, iRow)
        Else
            ' This is the same scoring test as in the fumble branch, but here the colour chosen is
            ' applied to the line printed below.
            If wPBP.TD Or wPBP.SAF Or wPBP.ReturnTD Or wPBP.FumbleTD Or (wPBP.Play = 7 And wPBP.Good) Or (wPBP.Play = 8 And wPBP.Good) Or (wPBP.PT2 And wPBP.Good) Then
                If Not wPBP.Flag Or wPBP.PenNo = 10 Or wPBP.PenNo = 4 Then
                    If Not wPBP.Play = 8 Then iColor = 3
                    If Not iRow = -1 Then
                        AddGridTB(glSeasonW.g_BoxDetail, CStr(wPBP.OffScoreAfter) & " - " & CStr(wPBP.DefScoreAfter), New SolidColorBrush(glSkin.Fore), iRow, 6, "C", 16, 1, 1, "", "", 0, 0F, 0F)
                    End If
                End If
            End If
            ' Timeout encodes the team. A positive value is team index + 1, so 1 names TeamID(0)
            ' and 2 names TeamID(1). -3 is an injury timeout with no team. Any other negative is
            ' -(index + 1), so -1 names TeamID(0).
            If wPBP.Timeout > 0 Then
                sPlay = sPlay & " TIMEOUT " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(wPBP.Timeout - 1))
            ElseIf wPBP.Timeout = -3 Then
                sPlay = sPlay & " INJURY TIMEOUT"
            ElseIf wPBP.Timeout < 0 Then
                sPlay = sPlay & " INJURY TIMEOUT " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(-wPBP.Timeout - 1))
            End If
            ' This single print carries the whole line, including any interception return text
            ' from fPBPIntercepted2 and the injury and timeout notes.
            If iRow = -1 Then
                StraightComm(sPlay, 0, 0)
            Else
                PrintPBPNew(sPlay, iRow, iColor)
            End If

        End If
        ' The penalty line always follows the play line and any fumble line, in both grid and
        ' commentary modes.
        If wPBP.PenNo > 0 Then ShowPBPPen(mPBP, iRow)
        wPBP = Nothing
    End Sub
    ''' <summary>
    ''' Builds one yellow line for the penalty on team PenTeam. It gives the penalty name from PenNo
    ''' and how the penalty was handled, plus the yardage and enforcement spot when Flag is set. In
    ''' commentary mode the line goes to StraightComm instead.
    ''' </summary>
    Private Sub ShowPBPPen(mPBP As c_PBP, ByRef iRow As Integer)
        Dim wPBP As c_PBP
        wPBP = mPBP

        ' PenTeam is a 0/1 index into the game's TeamID array, the same indexing used for Team
        ' throughout this module.
        Dim sPenalty As String = "PENALTY on " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(wPBP.PenTeam)) & ", "
        Dim sPenPrint As String = ""
        ' PenNo 3/4, 5/6 and 15/16 share a name. A PenNo with no Case here leaves the name empty,
        ' so the line reads "PENALTY on X, " followed directly by the handling text.
        Select Case wPBP.PenNo
            Case 1
                sPenPrint = "Encroachment"
            Case 2
                sPenPrint = "False start"
            Case 3, 4
                sPenPrint = "Holding"
            Case 5, 6
                sPenPrint = "Pass interference"
            Case 7
                sPenPrint = "12 men on field"
            Case 8
                sPenPrint = "Illegal receiver downfield"
            Case 9
                sPenPrint = "Roughing the passer"
            Case 10
                sPenPrint = "Intentional grounding"
            Case 11
                sPenPrint = "Face mask"
            Case 12
                sPenPrint = "Flagrant face mask"
            Case 13
                sPenPrint = "Running into kicker"
            Case 14
                sPenPrint = "Roughing the kicker"
            Case 15, 16
                sPenPrint = "Personal foul"
            Case 17
                sPenPrint = "Illegal block"
            Case 18
                sPenPrint = "Illegal man downfield"
            Case 19
                sPenPrint = "Offsetting penalties"
            Case 20
                sPenPrint = "Illegal forward pass"
            Case 21
                sPenPrint = "Delay of game"
            Case 22
                sPenPrint = "Kick did not go 10 yards"
            Case 23
                sPenPrint = "Personal Foul and Unsportsmanlike conduct"
            Case 24
                sPenPrint = "Roughing the Passer and Unsportsmanlike conduct"
            Case 25
                sPenPrint = "Kick Out of Bounds"
            Case 26
                sPenPrint = "Climbing on Teammate"
            Case 27
                sPenPrint = "Excessive Celebration, 15 yards"
            Case 28
                sPenPrint = "Illegal Contact"
        End Select

        ' The end-zone safety wording applies only when Flag is set, PenNo is 4, SAF is set, and
        ' the penalty walks the ball exactly to the goal line. For example, YardLine 3 with
        ' PenLength -3 sums to 0. Every other case takes the general path below.
        If wPBP.Flag And wPBP.PenNo = 4 And wPBP.SAF And wPBP.YardLine + wPBP.PenLength = 0 Then
            sPenPrint = sPenPrint & " enforced in the end-zone. SAFETY"
            sPenalty = sPenalty & sPenPrint
        Else
            ' PenRet 1 and 2 add return wording, and any other value adds nothing.
            If wPBP.PenRet = 1 Then sPenPrint = sPenPrint & " on the return"
            If wPBP.PenRet = 2 Then sPenPrint = sPenPrint & " assessed from the end of the return"
            sPenalty = sPenalty & sPenPrint
            ' When Flag is not set, the penalty is not enforced on this play. With PenKO it is
            ' carried forward: to the next possession in college overtime (Qtr > 4), to the point
            ' after try under KO2024, and to the kickoff otherwise. Without PenKO the text reads
            ' "Declined".
            If Not wPBP.Flag Then
                If wPBP.PenKO Then
                    If wPBP.Qtr > 4 And glUserOpt.College Then
                        sPenalty = sPenalty & ". Enforced on the next possession"

                    ElseIf glSeasonRules.KO2024 Then
                        sPenalty = sPenalty & ". Enforced on the point after try"
                    Else

                        sPenalty = sPenalty & ". Enforced on the kickoff"
                    End If
                Else
                    sPenalty = sPenalty & ". Declined"
                End If
            Else
                ' The distance is shown without sign, so a PenLength of -10 prints "10 yards".
                sPenalty = sPenalty & ", " & CStr(Math.Abs(wPBP.PenLength)) & " yards"
                sPenalty = sPenalty & ", enforced"
                ' The field half of the enforcement spot is flipped when exactly one of "PenRet >
                ' 0" and "FumbleLost" holds. A return penalty without a lost fumble passes True,
                ' so PenEnforced 30 is named as team 1 − Team's 30.
                If wPBP.PenRet > 0 Then
                    If wPBP.FumbleLost Then
                        sPenalty = sPenalty & fPBPYL(wPBP.PenEnforced, " at ", False, mPBP)
                    Else
                        sPenalty = sPenalty & fPBPYL(wPBP.PenEnforced, " at ", True, mPBP)
                    End If
                Else
                    If wPBP.FumbleLost Then
                        sPenalty = sPenalty & fPBPYL(wPBP.PenEnforced, " at ", True, mPBP) 'before fumble lost, line of scrimmage HADN'T changed, so "SOMEONE'S" line of scrimmage was switched after returns were called.
                    Else
                        sPenalty = sPenalty & fPBPYL(wPBP.PenEnforced, " at ", False, mPBP)
                    End If
                End If
                ' For a no-play result, college intentional grounding (PenNo 10) is reported as a
                ' sack for the absolute Yards. Other no-plays append "No play.", except grounding
                ' with SAF, whose safety text already came from fPBPIncomplete.
                If wPBP.NoPlay Then
                    If wPBP.PenNo = 10 And glUserOpt.College Then sPenalty = sPenalty & ", Sacked for " & CStr(Math.Abs(wPBP.Yards)) & " yards." Else If Not (wPBP.PenNo = 10 And wPBP.SAF) Then sPenalty = sPenalty & ", No play."
                Else
                    sPenalty = sPenalty & "."
                End If
            End If
        End If

        If iRow = -1 Then
            StraightComm(sPenalty, 0, 0)
        Else
            PrintPBPNew(sPenalty, iRow, 1)
        End If


        wPBP = Nothing
    End Sub
    ''' <summary>
    ''' Fills columns 0–4 of row iRow: game clock, quarter, down, distance and ball position. Down
    ''' and distance stay blank for Play codes 8, 14, 15, 16 and 27 (extra point, kickoff and onside
    ''' formatters) and whenever Down is 0 or less.
    ''' </summary>
    Sub ShowPBPDown(mPBP As c_PBP, ByRef iRow As Integer)
        Dim skip As Boolean = False
        Dim wPBP As c_PBP
        Dim wString As String
        wPBP = mPBP

        Select Case wPBP.Play
            Case 8, 14, 15, 16, 27
                skip = True
        End Select

        ' Time and Quarter
        wString = Format(Int(wPBP.Time / 60), "#0") & ":" & Format(wPBP.Time - Int(wPBP.Time / 60) * 60, "00")
        ' Time is in seconds. For 125, Int(125 / 60) = 2 and 125 − 120 = 5, giving "2:05". The
        ' "00" format keeps the seconds to two digits.
        AddGridTB(glSeasonW.g_BoxDetail, wString, New SolidColorBrush(glSkin.Fore), iRow, 0, "C", 16, 1, 1, "", "", 0, 0F, 0F)

        ' Every quarter above 4 is labelled "OT" with no number.
        If wPBP.Qtr > 4 Then
            wString = "OT"
        Else
            wString = "Q" & CStr(wPBP.Qtr)
        End If

        AddGridTB(glSeasonW.g_BoxDetail, wString, New SolidColorBrush(glSkin.Fore), iRow, 1, "C", 16, 1, 1, "", "", 0, 0F, 0F)


        If Not skip And wPBP.Down > 0 Then
            AddGridTB(glSeasonW.g_BoxDetail, CStr(wPBP.Down), New SolidColorBrush(glSkin.Fore), iRow, 2, "C", 16, 1, 1, "", "", 0, 0F, 0F)


            ' Format with an empty pattern gives the plain number. When ToGo reaches exactly 100,
            ' for example YardLine 92 with ToGo 8, "GL" is shown instead.
            wString = Format(wPBP.ToGo, "")
            If wPBP.ToGo + wPBP.YardLine = 100 Then wString = "GL"
            AddGridTB(glSeasonW.g_BoxDetail, wString, New SolidColorBrush(glSkin.Fore), iRow, 3, "C", 16, 1, 1, "", "", 0, 0F, 0F)

        End If


        ' The ball position text comes from fGetDriveYL, given the offense index and the raw
        ' YardLine.
        wString = fGetDriveYL(wPBP.Team, wPBP.YardLine)
        AddGridTB(glSeasonW.g_BoxDetail, wString, New SolidColorBrush(glSkin.Fore), iRow, 4, "C", 16, 1, 1, "", "", 0, 0F, 0F)



        wPBP = Nothing
    End Sub
    ''' <summary>
    ''' Ignores sW and returns an empty string for every input.
    ''' </summary>
    Function fGetPBPDef(sW As Integer) As String
        Return ""
    End Function
    ''' <summary>
    ''' Prints the fumble recovery line: the recovering team or player, the recovery spot (college
    ''' mode only), any return yardage and end spot, a touchdown or safety, and a team timeout.
    ''' Spots are built from FumbleSpot, either directly or as 100 − FumbleSpot, and
    ''' FumbleYardsAdjust enters only in college mode.
    ''' </summary>
    Sub ShowPBPFumble(mPBP As c_PBP, ByRef iRow As Integer)
        Dim sTeam As Integer = 0
        Dim sFumble As String = " to "
        Dim sRecovery As String = ""
        Dim iColor As Integer = 0

        Dim wPBP As c_PBP
        wPBP = mPBP
        ' fPBPComplete already ended a slapped ball with its touchback text, so nothing more is
        ' printed here.
        If wPBP.Slapped Then
            Exit Sub
        End If
        ' sTeam is the recovering team index: FumbleTeam, or 1 − FumbleTeam when the fumble was
        ' lost.
        sTeam = wPBP.FumbleTeam
        If wPBP.FumbleLost Then
            sTeam = 1 - wPBP.FumbleTeam
        End If
        ' FumblePlayerRec 0 names only the team. -1 means the ball went out of bounds and switches
        ' the later spot connector to " at ". Any other value names the player, with the full team
        ' name in parentheses.
        If wPBP.FumblePlayerRec = 0 Then
            sRecovery = "Recovered by " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(sTeam))
        ElseIf wPBP.FumblePlayerRec = -1 Then
            sRecovery = "Fumble went Out of Bounds"
            sFumble = " at "

        Else
            sRecovery = "Recovered by " & fGetFumbR(mPBP) & " (" & fGetYearName(glGA(glGlobal.RTSGame).TeamID(sTeam)) & ")"
        End If
        Dim sSpot As Integer = 0
        ' The recovery spot is written only in college mode. Plays 4, 9, 14, 15, 16, 27 and 38
        ' choose the conversion by FumbleLost, and a fumbled punt snap is always converted as 100
        ' − FumbleSpot + adjust. For example, FumbleSpot 30 with adjust 2, lost on a kickoff,
        ' gives 72, passed unreversed and named as team 1 − Team's 28. Other plays keep the raw
        ' spot when the offense recovered and convert it otherwise.
        If glUserOpt.College Then
            Select Case wPBP.Play
                Case 4, 9, 14, 15, 16, 27, 38
                    If wPBP.Play = 9 And wPBP.FumbledSnap Then
                        sSpot = (100 - wPBP.FumbleSpot + wPBP.FumbleYardsAdjust)
                        sRecovery = sRecovery & fPBPYL(sSpot, " at ", True, mPBP)
                    Else
                        If Not wPBP.FumbleLost Then
                            sSpot = (wPBP.FumbleSpot + wPBP.FumbleYardsAdjust)
                            sRecovery = sRecovery & fPBPYL(sSpot, " at ", True, mPBP)
                        Else
                            sSpot = (100 - wPBP.FumbleSpot + wPBP.FumbleYardsAdjust)
                            sRecovery = sRecovery & fPBPYL(sSpot, " at ", False, mPBP)
                        End If
                    End If
                Case Else
                    If sTeam = wPBP.Team And Not wPBP.Play = 9 And Not wPBP.Play = 38 Then
                        sSpot = (wPBP.FumbleSpot + wPBP.FumbleYardsAdjust)
                        sRecovery = sRecovery & fPBPYL(sSpot, " at ", False, mPBP)
                    ElseIf sTeam <> wPBP.Team And (wPBP.Play = 14 Or wPBP.Play = 27 Or wPBP.Play = 15 Or wPBP.Play = 16 Or wPBP.Play = 4) Then
                        sSpot = (wPBP.FumbleSpot + wPBP.FumbleYardsAdjust)
                        sRecovery = sRecovery & fPBPYL(sSpot, " at ", True, mPBP)
                    Else
                        sSpot = (100 - (wPBP.FumbleSpot + wPBP.FumbleYardsAdjust))
                        sRecovery = sRecovery & fPBPYL(sSpot, " at ", True, mPBP)
                    End If
            End Select
        End If
        Dim sYards As Integer = 0
        ' Outside college mode the return yards are FumbleYds as stored. In college mode
        ' FumbleYardsAdjust is added when the fumble was lost and subtracted otherwise, so
        ' FumbleYds 20 with adjust 3 gives 23 or 17.
        If wPBP.FumbleTD Then
            If glUserOpt.College Then
                If wPBP.FumbleLost Then
                    sYards = (wPBP.FumbleYds + wPBP.FumbleYardsAdjust)
                Else
                    sYards = (wPBP.FumbleYds - wPBP.FumbleYardsAdjust)
                End If
            Else
                sYards = wPBP.FumbleYds
            End If
            sRecovery = sRecovery & ", Returned for " & CStr(sYards) & " yards. TOUCHDOWN"
            iColor = 3
        Else
            If glUserOpt.College Then
                If wPBP.FumbleLost Then
                    sYards = (wPBP.FumbleYds + wPBP.FumbleYardsAdjust)
                Else
                    If wPBP.FumblePlayerRec = wPBP.FumblePlayer Then
                        sYards = (wPBP.FumbleYds - wPBP.FumbleYardsAdjust)
                    Else
                        sYards = (wPBP.FumbleYds - wPBP.FumbleYardsAdjust)
                    End If
                End If
            Else
                sYards = wPBP.FumbleYds
            End If
            ' The return clause appears when the yards are non-zero, or outside college mode when
            ' the ball went out of bounds. Otherwise the line just ends with a period. "Returned"
            ' is added only when a real player (id > 0) recovered.
            If sYards <> 0 Or (Not glUserOpt.College And wPBP.FumblePlayerRec = -1 And Not (glUserOpt.College And wPBP.FumblePlayerRec = -1)) Then
                If wPBP.FumblePlayerRec > 0 Then sRecovery = sRecovery & ", Returned"
                ' The end spot is built like the recovery spot, with FumbleYds in place of
                ' FumbleYardsAdjust and 100 − FumbleSpot + FumbleYds in the converted cases. For
                ' example, the offense recovering its own fumble at FumbleSpot 30 and advancing 5
                ' gives 35, named unreversed as its own 35.
                Select Case wPBP.Play
                    Case 4, 9, 14, 15, 16, 27, 38
                        If wPBP.Play = 9 And wPBP.FumbledSnap Then
                            sSpot = (100 - wPBP.FumbleSpot + wPBP.FumbleYds)
                            sRecovery = sRecovery & fPBPYL(sSpot, sFumble, True, mPBP)
                        Else
                            If Not wPBP.FumbleLost Then
                                If glUserOpt.College Then
                                    sSpot = (wPBP.FumbleSpot + wPBP.FumbleYds)
                                Else
                                    sSpot = (wPBP.FumbleSpot + wPBP.FumbleYds)
                                End If
                                sRecovery = sRecovery & fPBPYL(sSpot, sFumble, True, mPBP)
                            Else
                                If glUserOpt.College Then
                                    sSpot = (100 - wPBP.FumbleSpot + wPBP.FumbleYds)
                                Else
                                    sSpot = (100 - wPBP.FumbleSpot + wPBP.FumbleYds)

                                End If
                                sRecovery = sRecovery & fPBPYL(sSpot, sFumble, False, mPBP)
                            End If
                        End If
                        ' An out-of-bounds fumble gets a spot but no yardage clause, and exactly 1
                        ' yard takes the singular word.
                        If wPBP.FumblePlayerRec <> -1 Then
                            If sYards = 1 Then
                                sRecovery = sRecovery & " for " & CStr(sYards) & " yard."
                            Else
                                sRecovery = sRecovery & " for " & CStr(sYards) & " yards."
                            End If
                        End If
                    Case Else
                        If sTeam = wPBP.Team And Not wPBP.Play = 9 And Not wPBP.Play = 38 Then
                            If glUserOpt.College Then
                                sSpot = (wPBP.FumbleSpot + wPBP.FumbleYds)
                            Else
                                sSpot = (wPBP.FumbleSpot + wPBP.FumbleYds)
                            End If
                            sRecovery = sRecovery & fPBPYL(sSpot, sFumble, False, mPBP)
                        ElseIf sTeam <> wPBP.Team And (wPBP.Play = 14 Or wPBP.Play = 27 Or wPBP.Play = 15 Or wPBP.Play = 16 Or wPBP.Play = 4) Then
                            If glUserOpt.College Then
                                sSpot = (wPBP.FumbleSpot + wPBP.FumbleYds)
                            Else
                                sSpot = (wPBP.FumbleSpot + wPBP.FumbleYds)
                            End If
                            sRecovery = sRecovery & fPBPYL(sSpot, sFumble, True, mPBP)
                        Else
                            If glUserOpt.College Then
                                sSpot = (100 - wPBP.FumbleSpot + wPBP.FumbleYds)
                            Else
                                sSpot = (100 - wPBP.FumbleSpot + wPBP.FumbleYds)
                            End If
                            sRecovery = sRecovery & fPBPYL(sSpot, sFumble, True, mPBP)
                        End If
                        If wPBP.FumblePlayerRec <> -1 Then
                            If sYards = 1 Then
                                sRecovery = sRecovery & " for " & CStr(sYards) & " yard."
                            Else
                                sRecovery = sRecovery & " for " & CStr(sYards) & " yards."
                            End If
                        End If
                End Select
            Else
                sRecovery = sRecovery & "."
            End If
        End If
        ' A fumble safety switches the line to the scoring colour. Only positive Timeout values
        ' add a team timeout here, so injury timeouts are not shown on this line.
        If wPBP.FumbleSaf Then
            sRecovery = sRecovery & " SAFETY"
            iColor = 3
        End If
        If wPBP.Timeout > 0 Then
            sRecovery = sRecovery & " TIMEOUT " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(wPBP.Timeout - 1))
        End If
        If iRow = -1 Then
            StraightComm(sRecovery, 0, 0)
        Else
            PrintPBPNew(sRecovery, iRow, iColor)
        End If

        wPBP = Nothing
    End Sub
    Function fPBPYL(sYL As Integer, sstring As String, sReverse As Boolean, mPBP As c_PBP) As String
        'this takes the numeric yard line (sYL, sstring for beginning string, Boolean of
        'whether to reverse the string at the 50 - as in, if the ball is on the opponents
        'side of the field from the offense's perspective - and the play associated with
        'mPBP - the play.
        'the total string is returned.

        Dim wstring As String = ""
        Dim sTeam(1) As String
        Dim wPBP As c_PBP

        wPBP = mPBP
        ' Both short team names are fetched on every call, and indexes 0 and 1 match the 0/1
        ' values of Team.
        sTeam(0) = fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(0))
        sTeam(1) = fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1))

        ' Values are counted from Team's own goal line. Unreversed, 30 is named as Team's 30 and
        ' 70 as team 1 − Team's 30, while sReverse swaps the two names. 0 and 100 both return an
        ' empty string, and 50 gives "Midfield" with a trailing space.
        If sYL = 0 Then 'zero, nothing is printed
        ElseIf sYL = 100 Then
            wstring = ""
        ElseIf sYL = 50 Then
            wstring = wstring & sstring & "Midfield "
        ElseIf sYL < 50 Then
            If sReverse Then
                wstring = wstring & sstring & Trim(sTeam(1 - wPBP.Team)) & " " & Format(sYL, "")
            Else
                wstring = wstring & sstring & Trim(sTeam(wPBP.Team)) & " " & Format(sYL, "")
            End If
        Else
            If sReverse Then
                wstring = wstring & sstring & Trim(sTeam(wPBP.Team)) & " " & Format(100 - sYL, "")
            Else
                wstring = wstring & sstring & Trim(sTeam(1 - wPBP.Team)) & " " & Format(100 - sYL, "")
            End If
        End If
        wPBP = Nothing

        Return wstring
    End Function

    'this function returns the kickoff string.
    Function fPBPKickoff(mPBP As c_PBP) As String
        Dim wstring As String
        Dim fSpot As Integer

        ' There are three endings. A fair catch is followed by a touchback. A plain touchback
        ' reports a distance of 100 − YardLine, so a kick from 35 reads 65 yards. Otherwise the
        ' kick lands in play at YardLine + KickDist, so from 35 a 60-yard kick lands at 95, named
        ' as the receiver's 5.
        If mPBP.FCTB Then
            wstring = fGetP(mPBP) & " kicks " & Format(mPBP.KickDist, "") & " yards. Fair Catch by " & fGetRet(mPBP) & ". Touchback."
        ElseIf mPBP.TB Then
            wstring = fGetP(mPBP) & " kicks " & Format(100 - mPBP.YardLine, "") & " yards to end zone, Touchback."
        Else
            ' On an out-of-bounds kick, the receiving team gets the ball 35 yards past YardLine
            ' when KOOBRule is 1 and 30 yards past it otherwise. From 35 that gives spot 70 or 65,
            ' named as the receiver's 30 or 35. KickPen suppresses this placement text.
            If mPBP.KickOB Then
                fSpot = mPBP.YardLine + mPBP.KickDist
                wstring = fGetP(mPBP) & " kicks " & Format(mPBP.KickDist, "") & " yards, out of bounds."
                If Not mPBP.KickPen Then
                    If glSeasonRules.KOOBRule = 1 Then
                        wstring = wstring & fGetYearName(glGA(glGlobal.RTSGame).TeamID(1 - mPBP.Team)) & " ball" & fPBPYL(mPBP.YardLine + 35, " at ", False, mPBP) & "."
                    Else
                        wstring = wstring & fGetYearName(glGA(glGlobal.RTSGame).TeamID(1 - mPBP.Team)) & " ball" & fPBPYL(mPBP.YardLine + 30, " at ", False, mPBP) & "."
                    End If
                End If
            Else
                If mPBP.Play = 27 Then
                    wstring = "Free-Kick by " & fGetP(mPBP) & " " & Format(mPBP.KickDist, "") & " yards"
                Else
                    wstring = fGetP(mPBP) & " kicks " & Format(mPBP.KickDist, "") & " yards"
                End If

                fSpot = mPBP.YardLine + mPBP.KickDist

                wstring = wstring & fPBPYL(fSpot, " to ", False, mPBP) & "."
            End If
            ' Return text is skipped when KickPen is set or the kick went out of bounds.
            If Not mPBP.KickPen Then 'if a penalty was enfored, the description of what happened to the return team will not be shown.

                If Not mPBP.KickOB Then
                    ' With OSKR set, the recovery is credited to Team, the kicking side. A spot
                    ' past 99 is reported as the end zone rather than passed to fPBPYL, which
                    ' prints nothing for 100.
                    If mPBP.OSKR Then
                        wstring = wstring & " Recovered by " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(mPBP.Team))
                        fSpot = mPBP.YardLine + mPBP.KickDist

                        If mPBP.YardLine + mPBP.KickDist > 99 Then
                            wstring = wstring & " in the end zone."
                        Else
                            wstring = wstring & fPBPYL(fSpot, " at ", False, mPBP) & "."
                        End If

                    Else
                        wstring = wstring & " " & fGetRet(mPBP)

                        ' Returns run back toward the kicker's goal, so ReturnYds and then
                        ' LateralYds are subtracted from the landing spot. Landing at 95, a
                        ' 25-yard return reaches 70 (receiver's 30), and a 10-yard lateral then
                        ' reaches 60 (receiver's 40). Lateral yardage is printed only when
                        ' positive.
                        If mPBP.LateralKOR > 0 Then
                            fSpot = fSpot - mPBP.ReturnYds
                            Dim st As String
                            If mPBP.ReturnYds = 1 Then
                                st = "yard"
                            Else
                                st = "yards"
                            End If

                            wstring = wstring & fPBPYL(fSpot, " to ", False, mPBP) & " for " & Format(mPBP.ReturnYds, "") & " " & st & " - Lateral to "
                            wstring = wstring & fGetLatKO(mPBP)
                            If mPBP.LateralYds > 0 Then
                                fSpot = fSpot - mPBP.LateralYds
                                If mPBP.LateralYds = 1 Then
                                    st = "yard"
                                Else
                                    st = "yards"
                                End If

                                wstring = wstring & fPBPYL(fSpot, " to ", False, mPBP) & " for " & Format(mPBP.LateralYds, "") & " " & st & "."
                            End If
                        Else
                            Dim st As String
                            Dim yl As String
                            If mPBP.OB And Not mPBP.FumbleOB Then
                                wstring = wstring & " pushed ob"
                                yl = " at "
                            Else
                                yl = " to "
                            End If
                            fSpot = fSpot - mPBP.ReturnYds
                            wstring = wstring & fPBPYL(fSpot, yl, False, mPBP)
                            If mPBP.ReturnYds = 1 Then
                                st = "yard"
                            Else
                                st = "yards"
                            End If
                            wstring = wstring & " for " & Format(mPBP.ReturnYds, "") & " " & st & "."
                        End If
                        If mPBP.ReturnTD Then wstring = wstring & " TOUCHDOWN"
                        If mPBP.ReturnSaf Then wstring = wstring & " SAFETY"
                    End If
                End If
            End If
        End If
        fPBPKickoff = wstring
    End Function
    'this prints onsides kickoff
    Function fPBPOSK(mPBP As c_PBP) As String
        ' Builds the onside kick line. Recovery text is added only when PenNo is 0: OSKR credits
        ' Team, otherwise 1 − Team, and both are placed at YardLine + KickDist.
        Dim wstring As String
        Dim fSpot As Integer
        wstring = "Onside Kickoff by " & fGetP(mPBP) & "."

        If mPBP.PenNo = 0 Then 'if a penalty was enfored, the description of what happened to the return team will not be shown.
            If mPBP.OSKR Then
                wstring = wstring & " Recovered by " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(mPBP.Team))
                fSpot = mPBP.YardLine + mPBP.KickDist
                wstring = wstring & fPBPYL(fSpot, " at ", False, mPBP) & "."
            Else
                wstring = wstring & " Recovered by " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(1 - mPBP.Team))
                fSpot = mPBP.YardLine + mPBP.KickDist
                wstring = wstring & fPBPYL(fSpot, " at ", False, mPBP) & "."
            End If
        End If
        fPBPOSK = wstring
    End Function
    ''' <summary>
    ''' The runner's name is left out when Flea &gt; 0, since ShowPBPDetail's prefix already
    ''' introduced the play, and that case reports only where the ball came loose (YardLine +
    ''' Yards). A fumbled hand-off also ends here, without fPBPEOP's yardage ending.
    ''' </summary>
    Function fPBPRun(mPBP As c_PBP) As String
        Dim wstring As String = ""

        If mPBP.Flea <= 0 Then wstring = fGetP(mPBP)
        If mPBP.FumbledHandOff Then
            wstring = wstring & " fumbled hand off from " & fGetQB(mPBP)
        Else
            If mPBP.Flea > 0 Then
                wstring = wstring & " Ball Loose" & fPBPYL(mPBP.YardLine + mPBP.Yards, " at ", False, mPBP)
            Else
                ' PlayNumber 0–3 label the run type, and every other value, negatives included,
                ' reads "QB Option".
                Select Case mPBP.PlayNumber
                    Case 0
                        wstring = wstring & " Short YDG"
                    Case 1
                        wstring = wstring & " Inside"
                    Case 2
                        wstring = wstring & " Outside"
                    Case 3
                        wstring = wstring & " Draw"
                    Case Else
                        wstring = wstring & " QB Option"
                End Select
                wstring = wstring & fPBPEOP(mPBP)
            End If
        End If
        fPBPRun = wstring
    End Function
    Function fPBPEAR(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = fGetP(mPBP) & " end-around" & fPBPEOP(mPBP)
        fPBPEAR = wstring
    End Function
    ''' <summary>
    ''' Shared ending for runs, scrambles, sacks and catches: yardage, end spot, and TOUCHDOWN,
    ''' SAFETY or the two-point result. The TD and safety words are suppressed when the score
    ''' belongs to a fumble, interception or return, whose own lines print them.
    ''' </summary>
    Function fPBPEOP(mPBP As c_PBP) As String
        Dim wstring As String = ""
        Dim wYards As Integer
        Dim bTD, bSaf As Boolean
        Dim fSpot As Integer
        Dim sYD As String


        wYards = mPBP.Yards
        bTD = mPBP.TD
        If mPBP.FumbleTD Or mPBP.IntTD Or mPBP.ReturnTD Then bTD = False
        bSaf = mPBP.SAF
        If mPBP.FumbleSaf Or mPBP.IntSaf Or mPBP.ReturnSaf Then bSaf = False
        ' With a lateral, the first carrier's gain ends at YardLine + Yards and LateralYds is
        ' added on. For example, 40 + 8 = 48 is named as Team's 48, then + 12 = 60 is named as
        ' team 1 − Team's 40. A lateral ending exactly at 100 omits the spot.
        If mPBP.LateralWR > 0 Then
            fSpot = mPBP.YardLine + wYards
            If wYards = 1 Then
                sYD = "yard"
            Else
                sYD = "yards"
            End If
            wstring = wstring & " for " & Format(wYards, "") & " " & sYD
            wstring = wstring & fPBPYL(fSpot, " to ", False, mPBP) & " Lateral to "
            fSpot = fSpot + mPBP.LateralYds
            wstring = wstring & fGetLatWR(mPBP)
            If mPBP.LateralYds > 0 Then
                If Not fSpot = 100 Then wstring = wstring & fPBPYL(fSpot, " to ", False, mPBP)
                If mPBP.LateralYds = 1 Then
                    sYD = "yard"
                Else
                    sYD = "yards"
                End If
                wstring = wstring & " for " & Format(mPBP.LateralYds, "") & " " & sYD & "."
            End If
        Else
            ' Without a lateral, the end spot is omitted on a TD or safety and when it is exactly
            ' 100. " at " follows "pushed ob" and " to " is used otherwise. YardLine 40 with Yards
            ' -3 gives 37, named as Team's own 37 "for -3 yards."
            If Not (mPBP.TD Or mPBP.SAF) Then
                Dim yl As String
                If mPBP.OB And Not mPBP.FumbleOB Then
                    wstring = " pushed ob"
                    yl = " at "
                Else
                    wstring = ""
                    yl = " to "
                End If
                fSpot = mPBP.YardLine + wYards
                If Not fSpot = 100 Then wstring = wstring & fPBPYL(fSpot, yl, False, mPBP)
            End If
            If wYards = 1 Then
                sYD = "yard"
            Else
                sYD = "yards"
            End If
            wstring = wstring & " for " & Format(wYards, "") & " " & sYD & "."
        End If
        If bTD Then wstring = wstring & " TOUCHDOWN"
        If bSaf Then wstring = wstring & " SAFETY"

        ' PT2 marks a two-point try, and the wording depends only on Good.
        If mPBP.PT2 Then
            If mPBP.Good Then
                wstring = wstring & " 2Pt Conversion Good"
            Else
                wstring = wstring & " 2Pt Conversion No Good"
            End If
        End If

        fPBPEOP = wstring
    End Function

    ''' <summary>
    ''' FumbledSnap changes the opening to a bobbled-snap run. Both forms then take fPBPEOP's
    ''' yardage ending.
    ''' </summary>
    Function fPBPFakePunt(mPBP As c_PBP) As String
        Dim wstring As String
        If mPBP.FumbledSnap Then
            wstring = fGetP(mPBP) & " Bobbled Snap on Punt - Runs"
        Else
            wstring = "FAKE PUNT: " & fGetP(mPBP) & " runs"
        End If

        wstring = wstring & fPBPEOP(mPBP)
        fPBPFakePunt = wstring
    End Function
    ''' <summary>
    ''' The fake-kick pass formatters name the QB as passer and Player as receiver. The completed
    ''' forms take fPBPEOP's ending, while the incomplete forms (Play 29 and 33) close with a period
    ''' and no yardage.
    ''' </summary>
    Function fPBPFakePuntPC(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = "FAKE PUNT: " & fGetQB(mPBP) & " pass to " & fGetP(mPBP)
        wstring = wstring & fPBPEOP(mPBP)
        fPBPFakePuntPC = wstring
    End Function
    Function fPBPFakeFGPC(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = "FAKE FG: " & fGetQB(mPBP) & " pass to " & fGetP(mPBP)
        wstring = wstring & fPBPEOP(mPBP)
        fPBPFakeFGPC = wstring
    End Function
    Function fPBPFakePuntRB(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = "FAKE PUNT: " & fGetP(mPBP) & " runs"
        wstring = wstring & fPBPEOP(mPBP)
        fPBPFakePuntRB = wstring
    End Function
    Function fPBPFakePuntPI(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = "FAKE PUNT: " & fGetQB(mPBP) & " pass incomplete to " & fGetP(mPBP) & "."
        fPBPFakePuntPI = wstring
    End Function
    Function fPBPFakeFGPI(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = "FAKE FG: " & fGetQB(mPBP) & " pass incomplete to " & fGetP(mPBP) & "."
        fPBPFakeFGPI = wstring
    End Function
    ''' <summary>
    ''' Play 21 reads as a bobbled field goal snap followed by the run ending, while Play 36 below
    ''' carries the "FAKE FG" label.
    ''' </summary>
    Function fPBPFakeFG(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = fGetP(mPBP) & " Bobbled Snap on FG" & fPBPEOP(mPBP)
        fPBPFakeFG = wstring
    End Function
    Function fPBPFakeFGN(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = "FAKE FG: " & fGetP(mPBP) & " run " & fPBPEOP(mPBP)
        fPBPFakeFGN = wstring
    End Function
    Function fPBPKneel(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = fGetP(mPBP) & " QB Kneel" & fPBPEOP(mPBP)
        fPBPKneel = wstring
    End Function
    Function fPBPSneak(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = fGetP(mPBP) & " QB Sneak" & fPBPEOP(mPBP)
        fPBPSneak = wstring
    End Function
    ''' <summary>
    ''' A fumbled snap and a fumbled hand-off change the opening. A fumbled hand-off reads as a
    ''' backward pass with no yardage ending, leaving ShowPBPDetail's fumble suffix and
    ''' ShowPBPFumble to finish the story.
    ''' </summary>
    Function fPBPQBRun(mPBP As c_PBP) As String
        Dim wstring As String
        If mPBP.FumbledSnap Then
            wstring = "Fumbled snap and bobbles by " & fGetP(mPBP)
        ElseIf mPBP.FumbledHandOff Then
            wstring = "Backward pass thrown by " & fGetP(mPBP)
        Else
            wstring = fGetP(mPBP) & " QB Run"
        End If
        If Not mPBP.FumbledHandOff Then
            wstring = wstring & fPBPEOP(mPBP)
        End If
        fPBPQBRun = wstring
    End Function
    Function fPBPQBScramble(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = fGetP(mPBP) & " QB Scramble"
        ' "(HM)" is attached with no space before it when HailMary is set.
        If mPBP.HailMary Then
            wstring = wstring & "(HM)"
        End If
        wstring = wstring & fPBPEOP(mPBP)
        fPBPQBScramble = wstring
    End Function
    ''' <summary>
    ''' The opening word follows this precedence: HailMary, FakePunt, FakeFG, positive Flea
    ''' ("Pass"), negative Flea ("option pass"), and only then the PlayNumber label. The QB's name
    ''' leads unless Flea &gt; 0, because ShowPBPDetail's prefix already names him.
    ''' </summary>
    Function fPBPComplete(mPBP As c_PBP) As String
        Dim wstring As String = ""
        If mPBP.Flea <= 0 Then wstring = fGetQB(mPBP)
        If mPBP.HailMary Then
            wstring = wstring & " Hail Mary "
        ElseIf mPBP.FakePunt Then
            If mPBP.FumbledSnap Then
                wstring = wstring & " Bad Snap on Punt - Pass "
            Else
                wstring = wstring & " Fake Punt - Pass "
            End If
        ElseIf mPBP.FakeFG Then
            If mPBP.FumbledSnap Then
                wstring = wstring & " Bad Snap on FG - Pass "
            Else
                wstring = wstring & " Fake FG - Pass "
            End If
        ElseIf mPBP.Flea > 0 Then
            wstring = wstring & " Pass "
        ElseIf mPBP.Flea < 0 Then
            wstring = wstring & " option pass "
        Else
            ' Defense < 0 together with PlayNumber above 6 adds "P/A -". PlayNumber 4–10 maps to a
            ' pattern word, and any other value adds none, leaving just "QB to receiver".
            If mPBP.Defense < 0 And mPBP.PlayNumber > 6 Then wstring = wstring & " P/A -"
            Select Case mPBP.PlayNumber
                Case 4
                    wstring = wstring & " screen "
                Case 5
                    wstring = wstring & " flare "
                Case 6
                    wstring = wstring & " quick toss "
                Case 7
                    wstring = wstring & " medium short "
                Case 8
                    wstring = wstring & " medium "
                Case 9
                    wstring = wstring & " medium long "
                Case 10
                    wstring = wstring & " long "
            End Select
        End If
        wstring = wstring & "to " & fGetP(mPBP)
        wstring = wstring & fPBPEOP(mPBP)
        ' A slapped ball is reported here as a touchback, and ShowPBPFumble prints nothing for it.
        If mPBP.Slapped Then wstring = wstring & " ball slapped out of grasp - Touchback"
        fPBPComplete = wstring
    End Function
    Function fPBPQBPass(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = fGetQB(mPBP) & " pass batted in air and he makes the catch"
        wstring = wstring & fPBPEOP(mPBP)
        fPBPQBPass = wstring
    End Function
    Function fPBPOLPass(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = fGetQB(mPBP) & " pass batted in air - "
        wstring = wstring & "complete to OL "
        ' The lineman's name is added only when Player is positive; otherwise the text runs
        ' straight into the yardage ending.
        If mPBP.Player > 0 Then wstring = wstring & fGetP(mPBP)
        wstring = wstring & fPBPEOP(mPBP)
        fPBPOLPass = wstring
    End Function
    Function fPBPSack(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = fGetQB(mPBP) & " sacked"
        If mPBP.HailMary Then wstring = wstring & "(HM)"
        ' SackedBy 0 leaves the sacker unnamed.
        If mPBP.SackedBy <> 0 Then wstring = wstring & " by " & fGetSack(mPBP)
        wstring = wstring & fPBPEOP(mPBP)
        fPBPSack = wstring
    End Function
    ''' <summary>
    ''' With FumbledSnap, the line reports the holder losing the snap and the ball loose at YardLine
    ''' + Yards. Otherwise it gives FGLength with Good or No Good. A return (ReturnedBy &gt; 0)
    ''' names the returner and, unless TD, a spot of 100 − (InterceptedYds + ReturnYds): 100 − (0 +
    ''' 20) = 80 is named as team 1 − Team's 20. The yard/yards word comes from ReturnYds.
    ''' </summary>
    Function fPBPFG(mPBP As c_PBP) As String
        Dim wstring As String
        Dim fSpot As Integer
        Dim sYD As String
        If mPBP.ReturnYds = 1 Then
            sYD = "yard"
        Else
            sYD = "yards"
        End If
        If mPBP.FumbledSnap Then
            wstring = "Snap for FG not handled by holder - Ball free"
            wstring = wstring & fPBPYL(mPBP.YardLine + mPBP.Yards, " at ", False, mPBP)
        Else
            wstring = fGetP(mPBP) & " " & Format(mPBP.FGLength, "") & " yard field goal is "
            If mPBP.Good Then
                wstring = wstring & " Good"
            Else
                wstring = wstring & " No Good"
            End If
        End If
        If mPBP.ReturnedBy > 0 Then
            wstring = wstring & ". " & fGetRet(mPBP)
            If Not mPBP.TD Then
                Dim yl As String
                fSpot = 100 - (mPBP.InterceptedYds + mPBP.ReturnYds)
                yl = " to "
                wstring = wstring & fPBPYL(fSpot, yl, False, mPBP)
            End If
            wstring = wstring & " for " & Format(mPBP.ReturnYds, "") & " " & sYD & "."
            If mPBP.ReturnTD Then wstring = wstring & " TOUCHDOWN"
        End If
        fPBPFG = wstring
    End Function
    Function fPBPIncomplete(mPBP As c_PBP) As String
        Dim wstring As String = ""
        If mPBP.Flea <= 0 Then wstring = fGetQB(mPBP)
        ' SAF together with PenNo 10 replaces the whole description with the end-zone grounding
        ' safety text.
        If mPBP.SAF And mPBP.PenNo = 10 Then 'intentional grounding in the end zone
            wstring = wstring & " intentional grounding in the end-zone. SAFETY."

        Else
            If mPBP.HailMary Then
                wstring = wstring & " Hail Mary "
            ElseIf mPBP.FakePunt Then
                If mPBP.FumbledSnap Then
                    wstring = wstring & " Bad Snap on Punt - Pass "
                Else
                    wstring = wstring & " Fake Punt - Pass "
                End If
            ElseIf mPBP.FakeFG Then
                If mPBP.FumbledSnap Then
                    wstring = wstring & " Bad Snap on FG - Pass "
                Else
                    wstring = wstring & " Fake FG - Pass "
                End If
            ElseIf mPBP.Flea > 0 Then
                wstring = wstring & " Pass "
            ElseIf mPBP.Flea < 0 Then
                wstring = wstring & " option pass "
            Else
                If mPBP.PlayNumber > 0 And mPBP.Defense < 0 And mPBP.PlayNumber > 6 Then wstring = wstring & " P/A -"
                ' PlayNumber -1 and 0 give the throw-away and spike wordings, which name no
                ' receiver. The "incomplete to" clause follows only for PlayNumber > 0, while a
                ' failed two-point note is added for any PlayNumber.
                Select Case mPBP.PlayNumber
                    Case -1
                        wstring = wstring & " throws the football away to kill the clock"
                    Case 0
                        wstring = wstring & " spikes the football"
                    Case 4
                        wstring = wstring & " screen "
                    Case 5
                        wstring = wstring & " flare "
                    Case 6
                        wstring = wstring & " quick toss "
                    Case 7
                        wstring = wstring & " medium short "
                    Case 8
                        wstring = wstring & " medium "
                    Case 9
                        wstring = wstring & " medium long "
                    Case 10
                        wstring = wstring & " long "
                End Select
            End If
            If mPBP.PlayNumber > 0 Then wstring = wstring & "incomplete to " & fGetP(mPBP) & "."
            If mPBP.PT2 Then wstring = wstring & " 2Pt Conversion No Good"
        End If
        fPBPIncomplete = wstring
    End Function
    ''' <summary>
    ''' Play 31 prefixes "FAKE PUNT: ", and Play 35 prefixes "FAKE FG: " with the QB and "pass", so
    ''' the QB is not named twice. With FakeFG set and no bad snap, no pattern word is added.
    ''' PlayNumber 0 skips the "intended for" clause.
    ''' </summary>
    Function fPBPIntercepted1(mPBP As c_PBP) As String
        Dim wstring As String = ""
        If mPBP.Play = 31 Then wstring = "FAKE PUNT: "
        If mPBP.Play = 35 Then wstring = "FAKE FG: " & fGetQB(mPBP) & " pass "
        If mPBP.Flea <= 0 And Not mPBP.Play = 35 Then wstring = wstring & fGetQB(mPBP)
        If mPBP.HailMary Then
            wstring = wstring & " Hail Mary "
        ElseIf mPBP.FakePunt Then
            If mPBP.FumbledSnap Then
                wstring = wstring & " Bad Snap on Punt - Pass "
            Else
                wstring = wstring & " Fake Punt - Pass "
            End If
        ElseIf mPBP.FakeFG Then
            If mPBP.FumbledSnap Then
                wstring = wstring & " Bad Snap on FG - Pass "
            End If
        ElseIf mPBP.Flea > 0 Then
            wstring = wstring & " Pass "
        ElseIf mPBP.Flea < 0 Then
            wstring = wstring & " option pass "
        Else
            If mPBP.PlayNumber > 0 And mPBP.Defense < 0 And mPBP.PlayNumber > 6 Then wstring = wstring & " P/A -"
            Select Case mPBP.PlayNumber
                Case 4
                    wstring = wstring & " screen "
                Case 5
                    wstring = wstring & " flare "
                Case 6
                    wstring = wstring & " quick toss "
                Case 7
                    wstring = wstring & " medium short "
                Case 8
                    wstring = wstring & " medium "
                Case 9
                    wstring = wstring & " medium long "
                Case 10
                    wstring = wstring & " long "
            End Select
        End If
        If Not mPBP.PlayNumber = 0 Then wstring = wstring & "intended for " & fGetP(mPBP) & "."
        wstring = wstring & " INTERCEPTED"
        If mPBP.InterceptedBy > 0 Then wstring = wstring & " by " & fGetInt(mPBP)
        Dim fSpot As Integer
        ' The catch spot is counted from the passer's goal, so 40 + 25 = 65 is named as team 1 −
        ' Team's 35. TB then appends the touchback.
        fSpot = mPBP.YardLine + mPBP.Yards
        wstring = wstring & fPBPYL(fSpot, " at ", False, mPBP)
        If mPBP.TB Then wstring = wstring & ", Touchback."
        fPBPIntercepted1 = wstring
    End Function
    ''' <summary>
    ''' Second interception line, the return measured from the catch spot. Return yards are
    ''' subtracted because they run toward the passer's goal: a catch at 65 with a 20-yard return
    ''' reaches 45, named as the passing team's 45. A lateral subtracts LateralYds further. The spot
    ''' is omitted on TD or safety, and IntTD, ReturnSaf and Pt2Def add their scoring words.
    ''' </summary>
    Function fPBPIntercepted2(mPBP As c_PBP) As String
        Dim wstring As String = ""
        Dim fSpot As Integer
        fSpot = mPBP.YardLine + mPBP.Yards
        If mPBP.InterceptedBy > 0 Then wstring = fGetInt(mPBP)
        If mPBP.LateralInt > 0 Then
            fSpot = fSpot - mPBP.InterceptedYds
            Dim st As String
            If mPBP.InterceptedYds = 1 Then
                st = "yard"
            Else
                st = "yards"
            End If
            wstring = wstring & fPBPYL(fSpot, " to ", False, mPBP) & " for " & Format(mPBP.InterceptedYds, "") & " " & st & " - Lateral to "
            fSpot = fSpot - mPBP.LateralYds
            wstring = wstring & fGetLatInt(mPBP)
            If mPBP.LateralYds > 0 Then
                If mPBP.LateralYds = 1 Then
                    st = "yard"
                Else
                    st = "yards"
                End If
                wstring = wstring & fPBPYL(fSpot, " to ", False, mPBP) & " for " & Format(mPBP.LateralYds, "") & " " & st & "."
            End If
        Else
            If Not (mPBP.TD Or mPBP.SAF) Then
                Dim yl As String
                If mPBP.OB And Not mPBP.FumbleOB Then
                    wstring = wstring & " pushed ob"
                    yl = " at "
                Else
                    wstring = wstring & ""
                    yl = " to "
                End If
                fSpot = fSpot - mPBP.InterceptedYds
                wstring = wstring & fPBPYL(fSpot, yl, False, mPBP)
            End If
            Dim st As String
            If mPBP.InterceptedYds = 1 Then
                st = "yard"
            Else
                st = "yards"
            End If
            wstring = wstring & " for " & Format(mPBP.InterceptedYds, "") & " " & st & "."
        End If
        If mPBP.IntTD Then wstring = wstring & " TOUCHDOWN"
        If mPBP.ReturnSaf Then wstring = wstring & " SAFETY"
        If mPBP.Pt2Def Then wstring = wstring & " 2 PTS for Defense"

        Return wstring
    End Function
    ''' <summary>
    ''' The punt lands at YardLine + Yards. A punt from 30 for 45 yards lands at 75, named as the
    ''' receiver's 25, and a 10-yard return brings it to 65, the receiver's 35. With TB only the
    ''' distance and touchback are given. Otherwise the ending is a fair catch, the ball rolling out
    ''' of bounds, no return (ReturnedBy 0), or a return.
    ''' </summary>
    Function fPBPPunt(mPBP As c_PBP) As String
        'punt string

        Dim wstring As String = ""
        Dim fSpot As Integer

        Dim sYD As String
        ' This word belongs to the return yardage, while the punt distance picks its own singular
        ' or plural word inline.
        If mPBP.ReturnYds = 1 Then
            sYD = "yard"
        Else
            sYD = "yards"
        End If

        If mPBP.TB Then
            wstring = wstring & fGetP(mPBP) & " punts " & Format(mPBP.Yards, "") & " yards to end zone, Touchback"
        Else
            wstring = wstring & fGetP(mPBP) & " punts " & Format(mPBP.Yards, "") & " " & If(mPBP.Yards = 1, "yard", "yards")
            fSpot = mPBP.YardLine + mPBP.Yards
            wstring = wstring & fPBPYL(fSpot, " to ", False, mPBP)
            wstring = wstring & "."

            If mPBP.fc Then
                wstring = wstring & " Fair catch by " & fGetRet(mPBP) & "."
            ElseIf mPBP.TB Then
                wstring = wstring & " Touchback."
            Else 'normal, run back.
                If mPBP.PuntOB Then
                    wstring = wstring & " Ball rolls out of bounds."
                ElseIf mPBP.ReturnedBy = 0 Then
                    wstring = wstring & " Not returned."
                Else
                    wstring = wstring & " " & fGetRet(mPBP)
                    If Not (mPBP.TD Or mPBP.SAF) Then
                        Dim yl As String

                        fSpot = (mPBP.YardLine + mPBP.Yards) - mPBP.ReturnYds
                        If mPBP.OB And Not mPBP.FumbleOB Then
                            wstring = wstring & " pushed ob"
                            yl = " at "
                        Else
                            yl = " to "
                        End If
                        wstring = wstring & fPBPYL(fSpot, yl, False, mPBP)
                    End If
                    wstring = wstring & " for " & Format(mPBP.ReturnYds, "") & " " & sYD & "."
                    If mPBP.ReturnTD Then wstring = wstring & " TOUCHDOWN"
                    If mPBP.ReturnSaf Then wstring = wstring & " SAFETY"
                End If

            End If
        End If
        fPBPPunt = wstring
    End Function
    ''' <summary>
    ''' Follows the same structure and field arithmetic as fPBPPunt, with "quick kicks" wording, and
    ''' ShowPBPDetail prints it in red.
    ''' </summary>
    Function fPBPPoochPunt(mPBP As c_PBP) As String
        'punt string

        Dim wstring As String = ""
        Dim fSpot As Integer
        Dim sYD As String
        If mPBP.ReturnYds = 1 Then
            sYD = "yard"
        Else
            sYD = "yards"
        End If
        If mPBP.TB Then
            wstring = wstring & fGetP(mPBP) & " quick kicks " & Format(mPBP.Yards, "") & " yards to end zone, Touchback"
        Else
            wstring = wstring & fGetP(mPBP) & " quick kicks " & Format(mPBP.Yards, "") & " " & If(mPBP.Yards = 1, "yard", "yards")
            fSpot = mPBP.YardLine + mPBP.Yards
            wstring = wstring & fPBPYL(fSpot, " to ", False, mPBP)
            wstring = wstring & "."

            If mPBP.fc Then
                wstring = wstring & " Fair catch by " & fGetRet(mPBP) & "."
            ElseIf mPBP.TB Then
                wstring = wstring & " Touchback."
            Else 'normal, run back.
                If mPBP.PuntOB Then
                    wstring = wstring & " Ball rolls out of bounds."
                ElseIf mPBP.ReturnedBy = 0 Then
                    wstring = wstring & " Not returned."
                Else
                    wstring = wstring & " " & fGetRet(mPBP)
                    If Not (mPBP.TD Or mPBP.SAF) Then
                        Dim yl As String

                        fSpot = (mPBP.YardLine + mPBP.Yards) - mPBP.ReturnYds
                        If mPBP.OB And Not mPBP.FumbleOB Then
                            wstring = wstring & " pushed ob"
                            yl = " at "
                        Else
                            yl = " to "
                        End If
                        wstring = wstring & fPBPYL(fSpot, yl, False, mPBP)
                    End If
                    wstring = wstring & " for " & Format(mPBP.ReturnYds, "") & " " & sYD & "."
                    If mPBP.ReturnTD Then wstring = wstring & " TOUCHDOWN"
                    If mPBP.ReturnSaf Then wstring = wstring & " SAFETY"
                End If
            End If
        End If
        fPBPPoochPunt = wstring
    End Function
    ''' <summary>
    ''' Play 22 has no return path. The line ends after the landing spot with a fair catch,
    ''' touchback or out-of-bounds note, and the last two carry no closing period.
    ''' </summary>
    Function fPBPFGPunt(mPBP As c_PBP) As String
        'aborted FG punt

        Dim wstring As String = ""
        Dim fSpot As Integer

        If mPBP.TB Then
            wstring = wstring & fGetP(mPBP) & " Aborted FG punts " & Format(mPBP.Yards, "") & " yards to end zone, Touchback"
        Else
            wstring = wstring & fGetP(mPBP) & " Aborted FG punts " & Format(mPBP.Yards, "") & " yards"
            fSpot = mPBP.YardLine + mPBP.Yards
            wstring = wstring & fPBPYL(fSpot, " to ", False, mPBP)
            wstring = wstring & "."

            If mPBP.fc Then
                wstring = wstring & " Fair catch by " & fGetRet(mPBP)
            ElseIf mPBP.TB Then
                wstring = wstring & " Touchback"
            Else
                If mPBP.PuntOB Then wstring = wstring & " and rolls out of bounds"
            End If
        End If
        fPBPFGPunt = wstring
    End Function
    ''' <summary>
    ''' The ball ends at YardLine + Yards, and exactly -10 is reported as SAFETY with no spot, as
    ''' with YardLine 5 and Yards -15. Every other value, other negatives included, goes through
    ''' fPBPYL.
    ''' </summary>
    Function fPBPFumblePunt(mPBP As c_PBP) As String
        Dim wstring As String
        wstring = "Snap over head of " & fGetP(mPBP)
        Dim fSpot As Integer
        fSpot = mPBP.YardLine + mPBP.Yards
        If fSpot = -10 Then
            wstring = wstring & " SAFETY"
        Else
            wstring = wstring & fPBPYL(fSpot, " to ", False, mPBP)
        End If
        fPBPFumblePunt = wstring
    End Function
    ''' <summary>
    ''' The defense (1 − Team) recovers at YardLine + Yards, the player named with the short team
    ''' name when BlockPlayer is set. ReturnYds is then subtracted from that spot for the end spot,
    ''' unless the play was a TD or safety.
    ''' </summary>
    Function fPBPBlockedFG(mPBP As c_PBP)
        Dim wstring
        Dim fSpot As Integer
        Dim sYD As String
        If mPBP.ReturnYds = 1 Then
            sYD = "yard"
        Else
            sYD = "yards"
        End If
        wstring = fGetP(mPBP) & " " & Format(mPBP.FGLength, "") & " yard field goal is BLOCKED"

        fSpot = mPBP.YardLine + mPBP.Yards
        wstring = wstring & ". Recovered by "
        If mPBP.BlockPlayer = 0 Then
            wstring = wstring & fGetYearName(glGA(glGlobal.RTSGame).TeamID(1 - mPBP.Team)) & fPBPYL(fSpot, " at ", False, mPBP)
        Else
            wstring = wstring & fGetBlock(mPBP) & " (" & fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1 - mPBP.Team)) & ")" & fPBPYL(fSpot, " at ", False, mPBP)
        End If

        If Not (mPBP.TD Or mPBP.SAF) Then
            Dim yl As String
            If mPBP.OB And Not mPBP.FumbleOB Then
                wstring = wstring & " pushed ob"
                yl = " at "
            Else
                yl = " to "
            End If
            fSpot = fSpot - mPBP.ReturnYds
            wstring = wstring & fPBPYL(fSpot, yl, False, mPBP)
        End If
        wstring = wstring & " for " & Format(mPBP.ReturnYds, "") & " " & sYD & "."
        If mPBP.ReturnTD Then wstring = wstring & " TOUCHDOWN"
        If mPBP.ReturnSaf Then wstring = wstring & " SAFETY"

        Return wstring
    End Function
    ''' <summary>
    ''' ReturnSaf short-circuits into the end-zone safety wording with no recovery or return text.
    ''' Otherwise recovery and return follow the same arithmetic as the blocked field goal.
    ''' </summary>
    Function fPBPBlockedPunt(mPBP As c_PBP)
        Dim wstring
        Dim fSpot As Integer
        Dim sYD As String
        If mPBP.ReturnYds = 1 Then
            sYD = "yard"
        Else
            sYD = "yards"
        End If
        wstring = fGetP(mPBP) & " punt is blocked"
        fSpot = mPBP.YardLine + mPBP.Yards
        wstring = wstring & fPBPYL(fSpot, " at ", False, mPBP)

        wstring = wstring & "."

        If mPBP.ReturnSaf Then
            wstring = wstring & " Through the endzone for a SAFETY"
        Else
            If mPBP.BlockPlayer > 0 Then
                wstring = wstring & " Recovered by " & fGetBlock(mPBP) & " (" & fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1 - mPBP.Team)) & ")"
            Else
                wstring = wstring & " Recovered by " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(1 - mPBP.Team))
            End If
            If Not (mPBP.TD Or mPBP.SAF) Then
                Dim yl As String
                If mPBP.OB And Not mPBP.FumbleOB Then
                    wstring = wstring & " pushed ob"
                    yl = " at "
                Else
                    yl = " to "
                End If
                fSpot = fSpot - mPBP.ReturnYds
                wstring = wstring & fPBPYL(fSpot, yl, False, mPBP)
            End If
            wstring = wstring & " for " & Format(mPBP.ReturnYds, "") & " " & sYD & "."
            If mPBP.ReturnTD Then wstring = wstring & " TOUCHDOWN"
            If mPBP.ReturnSaf Then wstring = wstring & " SAFETY"
        End If

        Return wstring
    End Function
    ''' <summary>
    ''' Same logic as the blocked punt, with "quick kick" wording, and ShowPBPDetail prints it in
    ''' red.
    ''' </summary>
    Function fPBPBlockedPoochPunt(mPBP As c_PBP)
        Dim wstring
        Dim fSpot As Integer
        Dim sYD As String
        If mPBP.ReturnYds = 1 Then
            sYD = "yard"
        Else
            sYD = "yards"
        End If
        wstring = fGetP(mPBP) & " quick kick is blocked"
        fSpot = mPBP.YardLine + mPBP.Yards
        wstring = wstring & fPBPYL(fSpot, " at ", False, mPBP)
        wstring = wstring & "."

        If mPBP.ReturnSaf Then
            wstring = wstring & " Through the endzone for a SAFETY"
        Else
            If mPBP.BlockPlayer > 0 Then
                wstring = wstring & " Recovered by " & fGetBlock(mPBP) & " (" & fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1 - mPBP.Team)) & ")"
            Else
                wstring = wstring & " Recovered by " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(1 - mPBP.Team))
            End If
            If Not (mPBP.TD Or mPBP.SAF) Then
                Dim yl As String
                If mPBP.OB And Not mPBP.FumbleOB Then
                    wstring = wstring & " pushed ob"
                    yl = " at "
                Else
                    yl = " to "
                End If
                fSpot = fSpot - mPBP.ReturnYds
                wstring = wstring & fPBPYL(fSpot, yl, False, mPBP)
            End If
            wstring = wstring & " for " & Format(mPBP.ReturnYds, "") & " " & sYD & "."
            If mPBP.ReturnTD Then wstring = wstring & " TOUCHDOWN"
            If mPBP.ReturnSaf Then wstring = wstring & " SAFETY"
        End If

        Return wstring
    End Function
    ''' <summary>
    ''' Takes no play data, so the text is the same every time Play 25 is shown.
    ''' </summary>
    Function fPBPPuntIS() As String
        'RESERVED FOR PUNTS THAT GO THROUGH THE END-ZONE, NOT CAUGHT BY PUNT RETURN.
        Return "Punt intentionally snapped through the end-zone. SAFETY"
    End Function
    Function fPBPXP(mPBP As c_PBP) As String
        'extra point

        Dim wstring As String
        ' With Pt2Def the extra point is credited to BlockPlayer as a return for a touchdown.
        ' Otherwise the kicker's name is followed by Good or No Good.
        If mPBP.Pt2Def Then
            wstring = fGetBlock(mPBP)
            wstring = wstring & " XP returned for TD"
        Else
            wstring = fGetP(mPBP) & " extra point is "
            If mPBP.Good Then
                wstring = wstring & "Good"
            Else
                wstring = wstring & "No Good"
            End If
        End If
        Return wstring
    End Function

End Module
