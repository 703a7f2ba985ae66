' Prints a football game's box score and play-by-play through a PrintDocument subclass, reading
' the game in glGA(glGlobal.RTSGame) along with the schedule, team, player and stadium tables.
' PrintPage lays out one page per call: it recomputes margins, column offsets and a 70-row grid,
' prints the header, then prints the section chosen by the module's page state. The routines share
' module-level fields rather than parameters: mThisRow is the running row, mPBPCount the current
' play, mWSStart the next stat section, and mPage and mPBP the page sequence, all reset in
' BeginPrint. Sections that can overflow a page return a completion flag, which PrintPage turns
' into HasMorePages.
Imports System.Drawing.Printing

Module Print_Boxscore
    ''' <summary>
    ''' Filled by GetPrintList with installed printer names starting at index 1; the initial ReDim
    ''' leaves index 0 as an empty slot.
    ''' </summary>
    Public glPrintList() As String

    ''' <summary>
    ''' Holds the stat section number (1 to 10) where fShowIndOffense starts. It is set to the
    ''' section that did not fit, so the next page resumes with it, and BeginPrint resets it to 1.
    ''' </summary>
    Private mWSStart As Integer = 1  'Next WS - which I sort of need to get by Page, now by sub-page. Names not updated to reflect
    ''' <summary>
    ''' Drives the page sequence before play-by-play in PrintPage: 1 prints the scoring summary and
    ''' drive charts, 2 the team stats, and 3 the individual stats, repeated until every section
    ''' fits.
    ''' </summary>
    Private mPage As Integer = 0 'Which page is printing currently. Used to track whether multiple pages
    Private mT As Integer = 1
    ''' <summary>
    ''' Height of one text row, one seventieth of the printable height. Every y position is mTMargin
    ''' plus mRowH times a row number.
    ''' </summary>
    Private mRowH As Single
    ''' <summary>
    ''' Base point size passed to the print helpers; headings add 1 or 2 to it.
    ''' </summary>
    Private mFont As Integer = 9
    ''' <summary>
    ''' Printable width after margins, recomputed at the start of each page. All column positions
    ''' are fractions or offsets of it.
    ''' </summary>
    Private mPrintWidth As Integer
    ''' <summary>
    ''' Row counter shared by every print routine. The header resets it to 0, each routine advances
    ''' it after printing, and page breaks are decided by comparing it with 68.
    ''' </summary>
    Private mThisRow As Integer
    ''' <summary>
    ''' Becomes True once the individual stats have all printed; from then on every page prints
    ''' play-by-play instead of box-score sections.
    ''' </summary>
    Private mPBP As Boolean = False
    ''' <summary>
    ''' Index into GAPBP of the play being printed. It persists between pages so play-by-play
    ''' continues where the previous page stopped, and the detail routines read the current play
    ''' through it rather than through their arguments.
    ''' </summary>
    Private mPBPCount As Integer
    ''' <summary>
    ''' X offsets of the play-by-play columns relative to mLMargin, indices 1 to 7, computed in
    ''' PrintPage.
    ''' </summary>
    Private mPBPCol(7) As Single
    ''' <summary>
    ''' Left and top offsets of the printable area, copied from the margins that PrintPage sets on
    ''' each page.
    ''' </summary>
    Private mLMargin As Integer
    Private mTMargin As Integer
    Private mCols(4) As Single

    '  Essentially consolidate the boxscore printing into one, rather than use this long sub. 
    '	Duplication is horrible as bugs hard to catch.
    ' This part simply does the 'common items' to prep so more code can be directly used from the larger system
    Function fprintPBP(ByRef e As PrintPageEventArgs) As Boolean
        ' Show 1st row = Quarter... detail
        ' Then play...
        Dim mDone As Boolean
        ' GAPBP is read from index 1 up to mMax. When mMax is 0 or less there is nothing to print
        ' and the function reports completion at once.
        Dim mMax As Integer = glGA(glGlobal.RTSGame).GAPBP.Count - 1
        Dim mOldTeam As Integer
        ' Skips one row below the header, so the first play on every page lands on row 4 because
        ' the header leaves mThisRow at 3. PrintPBPDetail relies on that value to detect a page's
        ' first play.
        mThisRow = mThisRow + 1
        Dim mPrintSide As Integer
        ' -1 matches no team index, so the first play printed on each page always gets a team
        ' heading.
        mOldTeam = -1
        If mMax > 0 Then
            Do
                ' Prints one play plus any extra rows it needs (penalty, fumble recovery,
                ' interception continuation), advancing mThisRow by as many rows as it used.
                PrintPBPDetail(glGA(glGlobal.RTSGame).GAPBP(mPBPCount), mOldTeam, e)
                mPrintSide = glGA(glGlobal.RTSGame).GAPBP(mPBPCount).Team
                ' A play with OSKR set records side -1, which forces a fresh team heading on the
                ' following play even when the same team has the ball.
                If glGA(glGlobal.RTSGame).GAPBP(mPBPCount).OSKR Then mPrintSide = -1
                mOldTeam = mPrintSide
                mPBPCount = mPBPCount + 1
            Loop Until mThisRow > 68 Or mPBPCount > mMax

            ' The loop stops once row 68 is passed, which leaves the last rows of the 70-row grid
            ' for a multi-row play. True means every play is printed; False makes PrintPage
            ' request another page that resumes from mPBPCount.
            If mPBPCount > mMax Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Prints one play-by-play entry: an optional bold team heading row, then the clock, quarter,
    ''' down and spot columns, the description, first-down marker and score on one row, followed by
    ''' optional penalty or fumble rows. The play is read from GAPBP at mPBPCount, and sOldTeam is
    ''' the side recorded for the previously printed play.
    ''' </summary>
    Sub PrintPBPDetail(mPBP As c_PBP, sOldTeam As Integer, ByRef e As PrintPageEventArgs)
        'Split out the PBP output to separate function (not inline) to allow use in email and other areas from main print logic and produce consistent formatting
        Dim mTeamName As String
        Dim mTeam As Integer
        Dim mYards As Integer
        Dim mPrint As String
        Dim sNewSeries As Integer = 400
        Dim mOTOts As Boolean  'A TB OT Detail of couple other attributes
        Dim bTemp As c_PBP
        ' bTemp is the play at mPBPCount, the same entry fprintPBP passes in.
        bTemp = glGA(glGlobal.RTSGame).GAPBP(mPBPCount)
        mTeam = bTemp.Team
        mYards = bTemp.Yards


        ' Looks back at the preceding play; the guard keeps that lookup at index 1 or above. A
        ' preceding play with code 14, 16, 15, 9 or 38 that was not a no-play sets mOTOts, which
        ' forces a team heading for this play.
        If mPBPCount > 1 Then
            If Not glGA(glGlobal.RTSGame).GAPBP(mPBPCount - 1).NoPlay Then
                If glGA(glGlobal.RTSGame).GAPBP(mPBPCount - 1).Play = 14 Then mOTOts = True
                If glGA(glGlobal.RTSGame).GAPBP(mPBPCount - 1).Play = 16 Then mOTOts = True
                If glGA(glGlobal.RTSGame).GAPBP(mPBPCount - 1).Play = 15 Then mOTOts = True
                If glGA(glGlobal.RTSGame).GAPBP(mPBPCount - 1).Play = 9 Then mOTOts = True
                If glGA(glGlobal.RTSGame).GAPBP(mPBPCount - 1).Play = 38 Then mOTOts = True
            End If
        End If

        ' True only for the first play on a page, because fprintPBP moves the row from 3 to 4 just
        ' before that play.
        Dim sContinue As Boolean = (mThisRow = 4)
        ' Prefix for the first-down marker; it stays R unless the play code is 2, which switches
        ' it to P.
        Dim sTeamPrefix As String = "R"
        ' A heading row prints when the side changes, at the top of each page, on the first
        ' overtime play, or after one of the plays detected above.
        If Not sOldTeam = mTeam Or sContinue Or bTemp.OT1stPlay Or mOTOts Then
            mTeamName = Trim(fGetYearName(glGA(glGlobal.RTSGame).TeamID(mTeam)))
            ' At the top of a page with no change of side the heading is marked (cont). The
            ' exception is a play whose clock equals the full quarter length in an odd-numbered
            ' quarter; for example, Qtr 3 with Time equal to GetQuarterLength(3) prints the plain
            ' name.
            If sContinue And sOldTeam = mTeam And Not (bTemp.Time = GetQuarterLength(bTemp.Qtr) And bTemp.Qtr Mod 2 = 1) Then
                mTeamName = mTeamName & " (cont)"
            End If
            ' The heading is bold at the left margin and takes a row of its own, so the play's
            ' columns print one row lower.
            PrintText(e, mTeamName, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
            mThisRow = mThisRow + 1
        End If
        ' From here mTeamName is reused as the description buffer rather than the team name.
        mTeamName = ""
        ' Fills the clock, quarter, down-and-distance and field-position columns on the current
        ' row before any description text is placed.
        PrintPBPDown(e)


        ' A positive Flea value adds a two-part handoff-and-lateral phrase before the play's own
        ' description.
        If bTemp.Flea > 0 Then
            mTeamName = mTeamName & fGetQB(glGA(glGlobal.RTSGame).GAPBP(mPBPCount)) & " handoff to "
            mTeamName = mTeamName & fGetFlea(glGA(glGlobal.RTSGame).GAPBP(mPBPCount)) & " who laterals it back."
        End If

        ' NoPlay1 replaces the whole description, including any prefix built above.
        If bTemp.NoPlay1 Then
            mTeamName = "Play Flagged Dead"
        Else
            ' A fumbled snap gets its own wording except on play codes 17, 7, 9, 38 and 10. Code 9
            ' handles its fumbled snap inside the Select below.
            If bTemp.FumbledSnap And Not bTemp.Play = 17 And Not bTemp.Play = 7 And Not bTemp.Play = 9 And Not bTemp.Play = 38 And Not bTemp.Play = 10 Then
                mTeamName = mTeamName & fGetQB(glGA(glGlobal.RTSGame).GAPBP(mPBPCount)) & " drops the snap."
            Else
                ' Each play code is routed to its own description builder, which receives the
                ' current play. Codes not listed leave the description as built so far.
                Select Case bTemp.Play
                    Case 14, 15, 27
                        mTeamName = mTeamName & fPBPKickoff(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 28
                        mTeamName = mTeamName & fPBPFakePuntPC(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 32
                        mTeamName = mTeamName & fPBPFakeFGPC(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 30
                        mTeamName = mTeamName & fPBPFakePuntRB(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 29
                        mTeamName = mTeamName & fPBPFakePuntPI(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 33
                        mTeamName = mTeamName & fPBPFakeFGPI(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 16
                        mTeamName = mTeamName & fPBPOSK(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 1
                        mTeamName = mTeamName & fPBPRun(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 11
                        mTeamName = mTeamName & fPBPEAR(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 10
                        mTeamName = mTeamName & fPBPFakePunt(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 21
                        mTeamName = mTeamName & fPBPFakeFG(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 36
                        mTeamName = mTeamName & fPBPFakeFGN(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 22
                        mTeamName = mTeamName & fPBPFGPunt(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 13
                        mTeamName = mTeamName & fPBPKneel(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 12
                        mTeamName = mTeamName & fPBPSneak(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 17
                        mTeamName = mTeamName & fPBPQBRun(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 6
                        mTeamName = mTeamName & fPBPQBScramble(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 2
                        mTeamName = mTeamName & fPBPComplete(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                        ' This is the only case that changes the first-down prefix.
                        sTeamPrefix = "P"
                    Case 5
                        mTeamName = mTeamName & fPBPSack(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 7
                        mTeamName = mTeamName & fPBPFG(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 3
                        mTeamName = mTeamName & fPBPIncomplete(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 23
                        mTeamName = mTeamName & fPBPQBPass(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 24
                        mTeamName = mTeamName & fPBPOLPass(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 25
                        mTeamName = mTeamName & fPBPPuntIS()
                    Case 4, 31, 35
                        mTeamName = mTeamName & fPBPIntercepted1(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                        ' Unless TB is set, the interception splits across two rows. The first
                        ' part is printed now at the description column, the row advances, and the
                        ' second part becomes the text printed later in this routine.
                        If Not bTemp.TB Then
                            mTeamName = mTeamName & "."
                            PrintText(e, mTeamName, mLMargin + mPBPCol(5), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            mThisRow = mThisRow + 1
                            mTeamName = fPBPIntercepted2(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                        End If
                    Case 9
                        ' Code 9 picks its builder on FumbledSnap, because the earlier
                        ' fumbled-snap check excludes this code.
                        If bTemp.FumbledSnap Then
                            mTeamName = mTeamName & fPBPFumblePunt(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                        Else
                            mTeamName = mTeamName & fPBPPunt(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                        End If
                    Case 38
                        mTeamName = mTeamName & fPBPPoochPunt(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 18
                        mTeamName = mTeamName & fPBPBlockedPunt(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 39
                        mTeamName = mTeamName & fPBPBlockedPoochPunt(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 8
                        mTeamName = mTeamName & fPBPXP(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Case 19
                        mTeamName = mTeamName & fPBPBlockedFG(glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                End Select
            End If
        End If

        Dim mDown As String = ""
        Dim mYL As String = ""
        If bTemp.FirstDown Then
            ' Negative values above -100 print the prefix and the positive number, while -100 or
            ' below print X and the amount past 100. For example, -3 gives R3 (or P3) and -103
            ' gives X3.
            If bTemp.FirstDownNo < 0 Then
                If bTemp.FirstDownNo > -100 Then
                    mDown = sTeamPrefix & Format(-bTemp.FirstDownNo, "")
                Else
                    mDown = "X" & Format(-(100 + bTemp.FirstDownNo), "")
                End If
            Else
                ' For values of 0 or more, Flag chooses between the team prefix and X, so 4 prints
                ' R4 or X4.
                If Not bTemp.Flag Then
                    mDown = sTeamPrefix & Format(bTemp.FirstDownNo, "")
                Else
                    mDown = "X" & Format(bTemp.FirstDownNo, "")
                End If
            End If
            ' The marker is right-aligned at the full printable width, on the same row as the
            ' play.
            PrintTextR(e, mDown, mLMargin + mPBPCol(7), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
        End If

        ' InjuryType 1 to 3 appends an injured note and 4 to 6 a shaken-up note; 0, negative
        ' values and values above 6 add nothing.
        If bTemp.InjuryType > 0 And bTemp.InjuryType < 7 Then
            If bTemp.InjuryType > 3 Then
                mTeamName = mTeamName & " (" & fGetInjPBP(glGA(glGlobal.RTSGame).GAPBP(mPBPCount)) & " Shaken Up) "
            Else
                mTeamName = mTeamName & " (" & fGetInjPBP(glGA(glGlobal.RTSGame).GAPBP(mPBPCount)) & " Injured) "
            End If
        End If
        ' A fumbled play prints its description now and hands the recovery details to
        ' PrintPBPFumble on the next row.
        If bTemp.Fumble Then
            ' Any positive lateral field gives the word FUMBLED. Otherwise FUMBLE is added only
            ' when neither the snap nor the handoff was fumbled and Flea is not positive.
            If bTemp.LateralKOR > 0 Or bTemp.LateralInt > 0 Or bTemp.LateralWR > 0 Then
                mTeamName = mTeamName & " FUMBLED"
            Else
                If Not bTemp.FumbledSnap And Not bTemp.FumbledHandOff And bTemp.Flea <= 0 Then mTeamName = mTeamName & " FUMBLE"
            End If
            PrintText(e, mTeamName, mLMargin + mPBPCol(5), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

            ' The score prints for scoring plays unless a flag was thrown, though penalties 10 and
            ' 4 still allow it. Unlike the non-fumble branch, this condition has no IntTD term.
            If bTemp.TD Or bTemp.SAF Or bTemp.ReturnTD Or bTemp.FumbleTD Or (bTemp.Play = 7 And bTemp.Good) Or (bTemp.Play = 8 And bTemp.Good) Or (bTemp.PT2 And bTemp.Good) Then
                If Not bTemp.Flag Or bTemp.PenNo = 10 Or bTemp.PenNo = 4 Then PrintPBPScore(e)
            End If
            ' Called after the score so the score stays on the play row; PrintPBPFumble advances
            ' to the next row itself.
            PrintPBPFumble(e)
        Else
            If bTemp.TD Or bTemp.IntTD Or bTemp.SAF Or bTemp.ReturnTD Or bTemp.FumbleTD Or (bTemp.Play = 7 And bTemp.Good) Or (bTemp.Play = 8 And bTemp.Good) Or (bTemp.PT2 And bTemp.Good) Then
                If Not bTemp.Flag Or bTemp.PenNo = 10 Or bTemp.PenNo = 4 Then PrintPBPScore(e)
            End If
            ' A positive Timeout names team Timeout-1, so 1 is TeamID(0) and 2 is TeamID(1). -3 is
            ' a generic injury timeout, and any other negative value names team -Timeout-1, so -1
            ' is TeamID(0) and -2 is TeamID(1).
            If bTemp.Timeout > 0 Then
                mTeamName = mTeamName & " TIMEOUT " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(bTemp.Timeout - 1))
            ElseIf bTemp.Timeout = -3 Then
                mTeamName = mTeamName & " INJURY TIMEOUT"
            ElseIf bTemp.Timeout < 0 Then
                mTeamName = mTeamName & " INJURY TIMEOUT " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(-bTemp.Timeout - 1))
            End If
            PrintText(e, mTeamName, mLMargin + mPBPCol(5), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
        End If
        ' The penalty line goes on a row of its own, because PrintPBPPen advances the row before
        ' printing.
        If bTemp.PenNo > 0 Then Call PrintPBPPen(e, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
        ' This final advance leaves mThisRow on the next free row for the following play.
        mThisRow = mThisRow + 1
        bTemp = Nothing
    End Sub

    ''' <summary>
    ''' Builds and prints the penalty line for the current play: the offending team, the penalty
    ''' name from PenNo, then either a declined or deferred note or the yardage and enforcement
    ''' spot.
    ''' </summary>
    Private Sub PrintPBPPen(ByRef e As PrintPageEventArgs, mPBP As c_PBP)
        Dim bTemp As c_PBP
        ' The play is re-read from mPBPCount; the mPBP argument is only forwarded to fPBPYL for
        ' the spot text.
        bTemp = glGA(glGlobal.RTSGame).GAPBP(mPBPCount)

        ' Advances first so the penalty sits on the row under the play's description.
        mThisRow = mThisRow + 1

        Dim mPrint As String = ""
        Dim mPenColor As Long
        Dim mPenMessage As String = ""

        mPenColor = &HC0FFFF
        mPrint = "PENALTY on " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(bTemp.PenTeam)) & ", "
        ' PenNo values outside 1 to 28 leave the penalty name empty, so the line shows only the
        ' team.
        Select Case bTemp.PenNo
            Case 1 : mPenMessage = "Encroachment"
            Case 2 : mPenMessage = "False start"
            Case 3, 4 : mPenMessage = "Holding"
            Case 5, 6 : mPenMessage = "Pass interference"
            Case 7 : mPenMessage = "12 men on field"
            Case 8 : mPenMessage = "Illegal receiver downfield"
            Case 9 : mPenMessage = "Roughing the passer"
            Case 10 : mPenMessage = "Intentional grounding"
            Case 11 : mPenMessage = "Face mask"
            Case 12 : mPenMessage = "Flagrant face mask"
            Case 13 : mPenMessage = "Running into kicker"
            Case 14 : mPenMessage = "Roughing the kicker"
            Case 15, 16 : mPenMessage = "Personal foul"
            Case 17 : mPenMessage = "Illegal block"
            Case 18 : mPenMessage = "Illegal man downfield"
            Case 19 : mPenMessage = "Offsetting penalties"
            Case 20 : mPenMessage = "Illegal forward pass"
            Case 21 : mPenMessage = "Delay of game"
            Case 22 : mPenMessage = "Kick did not go 10 yards"
            Case 23 : mPenMessage = "Personal Foul and Unsportsmanlike conduct"
            Case 24 : mPenMessage = "Roughing the Passer and Unsportsmanlike conduct"
            Case 25 : mPenMessage = "Kick Out of Bounds"
            Case 26 : mPenMessage = "Climbing on Teammate"
            Case 27 : mPenMessage = "Excessive Celebration, 15 yards"
            Case 28 : mPenMessage = "Illegal Contact"
        End Select

        ' Special case: an accepted PenNo 4 with a safety where YardLine plus PenLength is 0 is
        ' reported as enforced in the end zone, with no yardage. For example, YardLine 3 with
        ' PenLength -3 qualifies.
        If bTemp.Flag And bTemp.PenNo = 4 And bTemp.SAF And (bTemp.YardLine + bTemp.PenLength) = 0 Then
            mPenMessage = mPenMessage & " enforced in the end-zone. SAFETY"
            mPrint = mPrint & mPenMessage
        Else
            ' PenRet 1 and 2 add return wording; other values add nothing here.
            If bTemp.PenRet = 1 Then mPenMessage = mPenMessage & " on the return"
            If bTemp.PenRet = 2 Then mPenMessage = mPenMessage & " assessed from the end of the return"
            mPrint = mPrint & mPenMessage
            ' With Flag false no yardage is shown. A PenKO penalty reports where it will be
            ' enforced, and any other penalty reports Declined.
            If Not bTemp.Flag Then
                If bTemp.PenKO Then
                    ' In college overtime the penalty moves to the next possession. Otherwise the
                    ' KO2024 season rule selects the point-after wording instead of the kickoff
                    ' wording.
                    If bTemp.Qtr > 4 And glUserOpt.College Then
                        'OT rules move it to the next period
                        mPrint = mPrint & ". Enforced on the next possession"
                    Else
                        If glSeasonRules.KO2024 Then
                            mPrint = mPrint & ". Enforced on the point after try"
                        Else
                            mPrint = mPrint & ". Enforced on the kickoff"
                        End If
                    End If
                Else
                    mPrint = mPrint & ". Declined"
                End If
            Else
                ' PenLength prints as a magnitude, so both -15 and 15 read 15 yards.
                mPrint = mPrint & ", " & Format(System.Math.Abs(bTemp.PenLength), "") & " yards"
                mPrint = mPrint & ", enforced"
                ' The side flag passed to fPBPYL is True when exactly one of PenRet > 0 and
                ' FumbleLost holds, which flips the spot's reference side for returns and lost
                ' fumbles.
                If bTemp.PenRet > 0 Then
                    If bTemp.FumbleLost Then
                        mPrint = mPrint & fPBPYL(bTemp.PenEnforced, " at ", False, mPBP)
                    Else
                        mPrint = mPrint & fPBPYL(bTemp.PenEnforced, " at ", True, mPBP)
                    End If
                Else
                    If bTemp.FumbleLost Then
                        mPrint = mPrint & fPBPYL(bTemp.PenEnforced, " at ", True, mPBP)
                    Else
                        mPrint = mPrint & fPBPYL(bTemp.PenEnforced, " at ", False, mPBP)
                    End If
                End If
                ' For a no-play, intentional grounding (PenNo 10) under college rules reports the
                ' sack yardage. Otherwise No play is added, unless PenNo 10 also produced a
                ' safety. Plays that stand end with a period.
                If bTemp.NoPlay Then
                    'Sacks and penalty
                    If bTemp.PenNo = 10 And glUserOpt.College Then
                        mPrint = mPrint & ", Sacked for " & Format(System.Math.Abs(bTemp.Yards), "") & " yards."
                    Else
                        If Not (bTemp.PenNo = 10 And bTemp.SAF) Then mPrint = mPrint & ", No play."
                    End If
                Else
                    mPrint = mPrint & "."
                End If
            End If
        End If

        PrintText(e, mPrint, mLMargin + mPBPCol(5), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
        bTemp = Nothing
    End Sub

    ''' <summary>
    ''' Prints the recovery line for a fumbled play on the row below it: who recovered, where
    ''' (college rules only), and any return yardage, touchdown, safety or team timeout.
    ''' </summary>
    Sub PrintPBPFumble(ByRef e As PrintPageEventArgs)
        ' The row advances before the Slapped check, so a slapped fumble still uses a row even
        ' though nothing is printed on it.
        mThisRow = mThisRow + 1
        Dim mTeamName As String
        Dim mYards As Integer
        Dim mYL As Integer
        Dim mRecTo As String
        Dim mFumblePlay As Integer
        Dim mFumbleTo As Integer
        Dim bTemp As c_PBP
        bTemp = glGA(glGlobal.RTSGame).GAPBP(mPBPCount)
        If bTemp.Slapped Then Exit Sub
        mFumbleTo = bTemp.FumbleTeam     'Holds the recovering team until a lost fumble reverses it
        ' For example, FumbleTeam 0 with FumbleLost set gives team 1 as the recovering side.
        If bTemp.FumbleLost Then mFumbleTo = 1 - mFumbleTo
        mRecTo = " to "
        ' FumblePlayerRec 0 names only the team, and -1 means out of bounds and switches the later
        ' spot wording from to to at. Any other value names the recovering player and his team.
        If bTemp.FumblePlayerRec = 0 Then
            mTeamName = "Recovered by " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(mFumbleTo))
        ElseIf bTemp.FumblePlayerRec = -1 Then
            mTeamName = "Fumble went Out of Bounds"
            mRecTo = " at "
        Else
            mTeamName = "Recovered by " & fGetFumbR(glGA(glGlobal.RTSGame).GAPBP(mPBPCount)) & " (" & fGetYearName(glGA(glGlobal.RTSGame).TeamID(mFumbleTo)) & ")"
        End If

        ' Only college rules print the recovery spot. Kick, return and code 4 plays use the spot
        ' directly, except lost fumbles and fumbled punt snaps, which use 100 minus the spot plus
        ' the adjustment. Other plays use the spot when the offense recovers and 100 minus (spot
        ' plus adjustment) otherwise. For example, FumbleSpot 30 with adjustment 2 gives 32, 72 or
        ' 68.
        If glUserOpt.College Then
            Select Case bTemp.Play
                Case 4, 9, 14, 15, 16, 27, 38
                    If bTemp.Play = 9 And bTemp.FumbledSnap Then
                        mYL = 100 - bTemp.FumbleSpot + bTemp.FumbleYardsAdjust
                        mTeamName = mTeamName & fPBPYL(mYL, " at ", True, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    ElseIf Not bTemp.FumbleLost Then
                        mYL = bTemp.FumbleSpot + bTemp.FumbleYardsAdjust
                        mTeamName = mTeamName & fPBPYL(mYL, " at ", True, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Else
                        mYL = 100 - bTemp.FumbleSpot + bTemp.FumbleYardsAdjust
                        mTeamName = mTeamName & fPBPYL(mYL, " at ", False, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    End If
                Case Else
                    If mFumbleTo = bTemp.Team And Not bTemp.Play = 9 And Not bTemp.Play = 38 Then
                        mYL = bTemp.FumbleSpot + bTemp.FumbleYardsAdjust
                        mTeamName = mTeamName & fPBPYL(mYL, " at ", False, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    ElseIf Not mFumbleTo = bTemp.Team And (bTemp.Play = 14 Or bTemp.Play = 27 Or bTemp.Play = 15 Or bTemp.Play = 16 Or bTemp.Play = 4) Then
                        mYL = bTemp.FumbleSpot + bTemp.FumbleYardsAdjust
                        mTeamName = mTeamName & fPBPYL(mYL, " at ", True, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    Else
                        mYL = 100 - (bTemp.FumbleSpot + bTemp.FumbleYardsAdjust)
                        mTeamName = mTeamName & fPBPYL(mYL, " at ", True, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                    End If
            End Select
        End If

        ' A fumble touchdown adds the return yardage. Under college rules FumbleYardsAdjust is
        ' added when the fumble was lost and subtracted otherwise, so FumbleYds 20 with adjustment
        ' 3 gives 23 or 17.
        If bTemp.FumbleTD Then
            If glUserOpt.College Then
                If bTemp.FumbleLost Then
                    mYards = bTemp.FumbleYds + bTemp.FumbleYardsAdjust
                Else
                    mYards = bTemp.FumbleYds - bTemp.FumbleYardsAdjust
                End If
            Else
                mYards = bTemp.FumbleYds
            End If

            mTeamName = mTeamName & ", Returned for " & Format(mYards, "") & " yards. TOUCHDOWN"
        Else
            If glUserOpt.College Then
                If bTemp.FumbleLost Then
                    mYards = bTemp.FumbleYds + bTemp.FumbleYardsAdjust
                Else
                    If Not bTemp.FumblePlayerRec = bTemp.FumblePlayer Then
                        mYards = bTemp.FumbleYds - bTemp.FumbleYardsAdjust
                    Else
                        mYards = bTemp.FumbleYds - bTemp.FumbleYardsAdjust
                    End If
                End If
            Else
                mYards = bTemp.FumbleYds
            End If
            ' And binds tighter than Or, so this reads: non-zero yards, or a fumble out of bounds
            ' under non-college rules. Zero-yard recoveries and college out-of-bounds fumbles just
            ' end the sentence with a period.
            If mYards <> 0 Or (Not glUserOpt.College And bTemp.FumblePlayerRec = -1) And Not (glUserOpt.College And bTemp.FumblePlayerRec = -1) Then
                ' Only a named recovering player gets the word Returned.
                If bTemp.FumblePlayerRec > 0 Then mTeamName = mTeamName & ", Returned"
                Select Case bTemp.Play
                    ' The end spot repeats the recovery-spot grouping with FumbleYds in place of
                    ' the adjustment. For example, FumbleSpot 40 with FumbleYds 15 gives 55, or 75
                    ' (100 - 40 + 15) for a lost fumble on one of these plays.
                    Case 4, 9, 14, 15, 16, 27, 38
                        If bTemp.Play = 9 And bTemp.FumbledSnap Then
                            mYL = 100 - bTemp.FumbleSpot + bTemp.FumbleYds
                            mTeamName = mTeamName & fPBPYL(mYL, mRecTo, True, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                        ElseIf Not bTemp.FumbleLost Then
                            If glUserOpt.College Then
                                mYL = bTemp.FumbleSpot + bTemp.FumbleYds
                            Else
                                mYL = bTemp.FumbleSpot + bTemp.FumbleYds
                            End If
                            mTeamName = mTeamName & fPBPYL(mYL, mRecTo, True, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                        Else
                            If glUserOpt.College Then
                                mYL = 100 - bTemp.FumbleSpot + bTemp.FumbleYds
                            Else
                                mYL = 100 - bTemp.FumbleSpot + bTemp.FumbleYds
                            End If
                            mTeamName = mTeamName & fPBPYL(mYL, mRecTo, False, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                        End If
                        ' Out-of-bounds fumbles get no yardage phrase, and exactly one yard uses
                        ' the singular.
                        If Not bTemp.FumblePlayerRec = -1 Then
                            If mYards = 1 Then
                                mTeamName = mTeamName & " for " & Format(mYards, "") & " yard."
                            Else
                                mTeamName = mTeamName & " for " & Format(mYards, "") & " yards."
                            End If
                        End If
                    Case Else
                        If mFumbleTo = bTemp.Team And Not bTemp.Play = 9 And Not bTemp.Play = 38 Then
                            If glUserOpt.College Then
                                mYL = bTemp.FumbleSpot + bTemp.FumbleYds
                            Else
                                mYL = bTemp.FumbleSpot + bTemp.FumbleYds
                            End If
                            mTeamName = mTeamName & fPBPYL(mYL, mRecTo, False, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                        ElseIf Not mFumbleTo = bTemp.Team And (bTemp.Play = 14 Or bTemp.Play = 27 Or bTemp.Play = 15 Or bTemp.Play = 16 Or bTemp.Play = 4) Then
                            'Return on KO or personal foul, opp off goes forward
                            If glUserOpt.College Then
                                mYL = bTemp.FumbleSpot + bTemp.FumbleYds
                            Else
                                mYL = bTemp.FumbleSpot + bTemp.FumbleYds
                            End If
                            mTeamName = mTeamName & fPBPYL(mYL, mRecTo, True, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                        Else
                            If glUserOpt.College Then
                                mYL = 100 - bTemp.FumbleSpot + bTemp.FumbleYds
                            Else
                                mYL = 100 - bTemp.FumbleSpot + bTemp.FumbleYds
                            End If
                            mTeamName = mTeamName & fPBPYL(mYL, mRecTo, True, glGA(glGlobal.RTSGame).GAPBP(mPBPCount))
                        End If
                        If Not bTemp.FumblePlayerRec = -1 Then
                            If mYards = 1 Then
                                mTeamName = mTeamName & " for " & Format(mYards, "") & " yard."
                            Else
                                mTeamName = mTeamName & " for " & Format(mYards, "") & " yards."
                            End If
                        End If
                End Select
            Else
                ' Recovered for 0 yards 
                mTeamName = mTeamName & "."
            End If
        End If


        ' A safety and a team timeout are appended last. Only positive Timeout values are handled
        ' here, while the play line also handles negative ones.
        If bTemp.FumbleSaf Then mTeamName = mTeamName & " SAFETY"

        If bTemp.Timeout > 0 Then mTeamName = mTeamName & " TIMEOUT " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(bTemp.Timeout - 1))

        PrintText(e, mTeamName, mLMargin + mPBPCol(5), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
        bTemp = Nothing
    End Sub

    ''' <summary>
    ''' Fills the left-hand columns on the current row: clock, period, down-and-distance and field
    ''' position, each right-aligned at its mPBPCol offset.
    ''' </summary>
    Sub PrintPBPDown(ByRef e As PrintPageEventArgs)
        'Need to print the downs, etc.
        Dim mTime As String
        Dim mNewSeries As Boolean
        Dim bTemp As c_PBP
        bTemp = glGA(glGlobal.RTSGame).GAPBP(mPBPCount)

        ' Only codes 14, 27, 16, 15 and 8 set mNewSeries, which hides down-and-distance. The other
        ' listed codes fall through with no effect.
        Select Case bTemp.Play
            Case 14, 27
                mNewSeries = True
            Case 16
                mNewSeries = True
            Case 15
                mNewSeries = True
            Case 8
                mNewSeries = True
            Case 7 'FG
            Case 9 'Punt
            Case 18 'Blocked Punt
            Case 19 'Blocked fg
            Case 22 'Field goal Punt
            Case 38 'Pooch Punt
            Case 10 'Fake Punt
            Case 11, 12, 13, 17, 20, 21
        End Select

        ' Time is in seconds and is split into whole minutes and a two-digit remainder, so 754
        ' prints 12:34.
        mTime = Format(Int(bTemp.Time / 60), "#0")
        mTime = mTime & ":"
        mTime = mTime & Format(bTemp.Time - (Int(bTemp.Time / 60) * 60), "00")
        PrintTextR(e, mTime, mLMargin + mPBPCol(1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

        ' Any quarter above 4 prints OT instead of Q5 or higher.
        mTime = "Q" & Format(bTemp.Qtr, "")
        If bTemp.Qtr > 4 Then
            mTime = "OT"
        End If
        PrintTextR(e, mTime, mLMargin + mPBPCol(2), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
        If Not mNewSeries Then
            ' Down and distance are joined with &, as in 3&7. When the distance reaches the goal
            ' line (ToGo + YardLine = 100) it prints GL, so down 1 at YardLine 94 with ToGo 6
            ' gives 1&GL.
            mTime = Format(bTemp.Down, "") & "&"
            If bTemp.ToGo + bTemp.YardLine = 100 Then
                mTime = mTime & "GL"
            Else
                mTime = mTime & Format(bTemp.ToGo, "")
            End If
            PrintTextR(e, mTime, mLMargin + mPBPCol(3), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
        End If

        ' YardLine counts from the offense's own goal. Below 50 it shows the offense's short name
        ' and the yardline; above 50 it shows the defense's short name and 100 minus it, so 65
        ' prints the opponent and 35.
        If bTemp.YardLine = 50 Then
            mTime = "50"
        ElseIf bTemp.YardLine < 50 Then
            ' When both teams share a short name, Own and OPP replace the names so the two sides
            ' stay distinct.
            If fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(0)) = fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1)) Then
                mTime = "Own " & Format(bTemp.YardLine, "")
            Else
                mTime = fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(bTemp.Team)) & " " & Format(bTemp.YardLine, "")
            End If
        Else
            If fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(0)) = fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1)) Then
                mTime = "OPP " & Format(100 - bTemp.YardLine, "")
            Else
                mTime = fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1 - bTemp.Team)) & " " & Format((100 - bTemp.YardLine), "")
            End If
        End If

        PrintTextR(e, mTime, mLMargin + mPBPCol(4), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

        bTemp = Nothing
    End Sub

    Private Sub PrintPBPScore(ByRef e As PrintPageEventArgs)
        'Right hand side of the page score including formatting.  Mostly size right hand side of page
        Dim mScore As String
        Dim bTemp As c_PBP
        bTemp = glGA(glGlobal.RTSGame).GAPBP(mPBPCount)

        ' Scores are listed offense first from the play's after-play fields, and printed bold and
        ' right-aligned at mPBPCol(6) on the play row.
        mScore = Format(bTemp.OffScoreAfter, "") & " - " & Format(bTemp.DefScoreAfter, "")
        PrintTextR(e, mScore, mLMargin + mPBPCol(6), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

        bTemp = Nothing
    End Sub

    ''' <summary>
    ''' Prints both team names as column headings, then each individual stat section from mWSStart
    ''' through 10 until one does not fit. Returns True when every section has printed. On False,
    ''' mWSStart holds the section that failed, so the next page starts there.
    ''' </summary>
    Function fShowIndOffense(ByRef e As PrintPageEventArgs)
        mThisRow = mThisRow + 1
        PrintText(e, fGetYearName(glGA(glGlobal.RTSGame).TeamID(0)), mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        ' Team 1's column starts at the middle of the page; every section below uses the same left
        ' and right halves.
        PrintText(e, fGetYearName(glGA(glGlobal.RTSGame).TeamID(1)), mLMargin + mPrintWidth / 2, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

        Dim mWS As Integer

        For mWS = mWSStart To 10
            'there are 10 and odd col 5 is blank reminder. Need better way
            If Not mWS = 5 Then
                ' fPrintStatsStuff prints nothing when it returns False, so the failed section is
                ' repeated in full on the next page.
                If Not fPrintStatsStuff(mWS, e) Then
                    mWSStart = mWS
                    Return False
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Prints one stat section for both teams side by side, or returns False without printing when
    ''' its rows would not fit before row 68. For each team it collects the GAStats rows that belong
    ''' to that team and have the section's qualifying stat, sorts them through ClearSort, AddSort,
    ''' SortIt and glSortNo, and stores the order in mSort.
    ''' </summary>
    Function fPrintStatsStuff(ByVal sWS As Integer, ByRef e As PrintPageEventArgs) As Boolean

        'New function logic controls for splitting pages
        Dim mTeam As Integer
        Dim mLabel As String = ""
        ' mSort(team, row) holds GAStats indices in print order. Row 0 is unused, and the second
        ' dimension grows to the longer team list. A zero entry means that team has no player on
        ' that row.
        Dim mSort(1, 0) As Integer
        Dim mStats As String = ""
        Dim mCount As Integer
        Dim mRecNo As Integer
        Dim mPos As String
        Dim sTH As Integer = 1  'for multiple time
        Dim mPrintStats() As String = Split("", "*")
        For mTeam = 0 To 1 '<< Playoffs can have multi-teams
            ClearSort()
            Select Case sWS
                Case 1
                    mStats = "Att*Yds*Avg*LG*TD"
                    mLabel = "Rushing"
                    ' GAStats indices 0 and 1 are the two teams' totals rows (see PrintStatsLine),
                    ' so player rows start at 2. Data(1) is the row's team index, and the
                    ' section's main stat is also its sort key.
                    For mCount = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(mCount).Data(1) = mTeam And glGA(glGlobal.RTSGame).GAStats(mCount).Data(10) > 0 Then
                            AddSort(mCount, glGA(glGlobal.RTSGame).GAStats(mCount).Data(10), False)
                        End If
                    Next
                Case 2
                    mStats = "Att*Cm*Yds*Sk*Yds*TD*LG*IN*RT"
                    mLabel = "Passing"
                    For mCount = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(mCount).Data(1) = mTeam And glGA(glGlobal.RTSGame).GAStats(mCount).Data(2) > 0 Then
                            AddSort(mCount, glGA(glGlobal.RTSGame).GAStats(mCount).Data(2), False)
                        End If
                    Next
                Case 3
                    mStats = "Rec*Yds*Avg*LG*TD"
                    mLabel = "Receiving"
                    For mCount = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        ' Any non-zero Data(78) qualifies here, since the value itself is used as
                        ' the condition.
                        If glGA(glGlobal.RTSGame).GAStats(mCount).Data(1) = mTeam And glGA(glGlobal.RTSGame).GAStats(mCount).Data(78) Then
                            AddSort(mCount, glGA(glGlobal.RTSGame).GAStats(mCount).Data(78), False)
                        End If
                    Next
                Case 4
                    mStats = "Tkl*Int*Yds*TD*Sck*Stf*Hur*PD*FF"
                    mLabel = "Defense"
                    ' A defender qualifies when any of Data 20, 24, 29 to 31, 33 or 35 is
                    ' positive; the list is sorted on Data(33).
                    For mCount = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(mCount).Data(1) = mTeam Then
                            Dim bAdd As Boolean = False
                            For mK As Integer = 20 To 35
                                Select Case mK
                                    Case 20, 24, 29 To 31, 33, 35
                                        If glGA(glGlobal.RTSGame).GAStats(mCount).Data(mK) > 0 Then
                                            bAdd = True
                                            Exit For
                                        End If
                                    Case 32, 34
                                        'Interceptions and fumbles recovered
                                    Case Else

                                End Select
                            Next
                            If bAdd Then AddSort(mCount, glGA(glGlobal.RTSGame).GAStats(mCount).Data(33), False)
                        End If
                    Next

                Case 6
                    mStats = "No*Lost*Rec*ORec*Yds"
                    mLabel = "Fumbles"
                    For mCount = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(mCount).Data(1) = mTeam Then
                            Dim bAdd As Boolean = False
                            ' A player qualifies on any positive value in Data 15 to 19; the list
                            ' is sorted on Data(15).
                            For mK As Integer = 15 To 19    'fum, lost, release fum
                                If glGA(glGlobal.RTSGame).GAStats(mCount).Data(mK) > 0 Then
                                    bAdd = True
                                    Exit For
                                End If
                            Next
                            If bAdd Then AddSort(mCount, glGA(glGlobal.RTSGame).GAStats(mCount).Data(15), False)
                        End If
                    Next

                Case 7
                    mStats = "No*Yds*Avg*TB*In20*LG"
                    mLabel = "Punting"
                    For mCount = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(mCount).Data(1) = mTeam And glGA(glGlobal.RTSGame).GAStats(mCount).Data(68) Then
                            AddSort(mCount, glGA(glGlobal.RTSGame).GAStats(mCount).Data(68), False)
                        End If
                    Next

                    'PR: No, Yds, Avg, FC, LG, TD
                Case 8
                    mStats = "No*Yds*Avg*FC*LG*TD"
                    mLabel = "Punt Returns"
                    For mCount = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        ' A player qualifies when Data(63) is non-zero or Data(67) is positive;
                        ' the list is sorted on Data(63).
                        If glGA(glGlobal.RTSGame).GAStats(mCount).Data(1) = mTeam And (glGA(glGlobal.RTSGame).GAStats(mCount).Data(63) Or glGA(glGlobal.RTSGame).GAStats(mCount).Data(67) > 0) Then
                            AddSort(mCount, glGA(glGlobal.RTSGame).GAStats(mCount).Data(63), False)
                        End If
                    Next

                    'KR: No Yds Avg LG TD
                Case 9
                    mStats = "No*Yds*Avg*LG*TD"
                    mLabel = "Kickoff Returns"
                    For mCount = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(mCount).Data(1) = mTeam And glGA(glGlobal.RTSGame).GAStats(mCount).Data(59) > 0 Then
                            AddSort(mCount, glGA(glGlobal.RTSGame).GAStats(mCount).Data(59), False)
                        End If
                    Next
                Case 10
                    mStats = "FGA*FGM*LG*XPA*XPM"
                    mLabel = "Kicking"
                    For mCount = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        ' A player qualifies when Data(36) is non-zero or Data(48) is positive;
                        ' the list is sorted on Data(36).
                        If glGA(glGlobal.RTSGame).GAStats(mCount).Data(1) = mTeam And (glGA(glGlobal.RTSGame).GAStats(mCount).Data(36) Or glGA(glGlobal.RTSGame).GAStats(mCount).Data(48) > 0) Then
                            AddSort(mCount, glGA(glGlobal.RTSGame).GAStats(mCount).Data(36), False)
                        End If
                    Next

            End Select

            ' SortIt leaves the sorted GAStats indices in glSortNo from index 1. ReDim Preserve
            ' can only resize the last dimension, which is the one grown here.
            SortIt()
            If UBound(glSortNo) > UBound(mSort, 2) Then
                ReDim Preserve mSort(1, UBound(glSortNo))
            End If
            For mCount = 1 To UBound(glSortNo)
                mSort(mTeam, mCount) = glSortNo(mCount)
            Next

        Next

        Dim mRow As Integer

        '*Head*Stat*Stat rows - wss includes totals actually so +1 of that
        If UBound(mSort, 2) + 3 + mThisRow > 68 Then
            ' Rows needed are the heading, one per sorted row, the totals row and a spacer. For
            ' example, 4 sorted rows at mThisRow 62 give 69, so the section moves to the next
            ' page.
            Return False
        Else
            mThisRow = mThisRow + 1
            For mTeam = 0 To 1
                mPrintStats = Split(mStats, "*")
                ' Columns are right-aligned so the last one ends at the half's right edge: column
                ' n ends at half width minus (last index - n) times xDim. With mPrintWidth 700 and
                ' five headings, xDim is 35 and they end at 210, 245, 280, 315 and 350 into the
                ' half. Sections 2 and 4 have nine columns, so they use the narrower width/30.
                Dim xDim As Single = mPrintWidth / 20
                Dim xDimLine As Single = mPrintWidth / 30 * 5
                Select Case sWS
                    Case 2, 4
                        xDim = mPrintWidth / 30

                End Select
                PrintText(e, mLabel, mLMargin + mPrintWidth / 2 * mTeam, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                For mCount = 0 To UBound(mPrintStats)
                    Dim xLoc As Single = mLMargin + mPrintWidth / 2 * mTeam
                    xLoc = xLoc + (mPrintWidth / 2 - (UBound(mPrintStats) - mCount) * xDim)
                    PrintTextR(e, mPrintStats(mCount), xLoc, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                Next
            Next

            mThisRow = mThisRow + 1
            For mRow = 1 To UBound(mSort, 2)
                For mTeam = 0 To 1
                    ' Skips the slot when this team has fewer rows than the other.
                    If mSort(mTeam, mRow) > 0 Then
                        PrintStatsLine(sWS, mSort(mTeam, mRow), mTeam, e)
                    End If
                Next
                mThisRow = mThisRow + 1
            Next

            'Add team totals Row
            PrintStatsLine(sWS, 0, 0, e)
            ' Indices 0 and 1 are the totals rows for teams 0 and 1, printed bold on one shared
            ' row.
            PrintStatsLine(sWS, 1, 1, e)
            mThisRow = mThisRow + 1
            Return True
        End If

    End Function

    'Prints (sWS) specific row db, for team and sSort row. If sSort < 2 prints team totals
    Sub PrintStatsLine(sWS As Integer, sSort As Integer, sTeam As Integer, ByRef e As PrintPageEventArgs)
        Dim mCount As Integer
        Dim mPrint As String
        Dim mTot As Integer
        Dim mLname As String
        Dim mRecNo As Integer
        Dim mLine As String = ""
        Dim mVal As Single
        Dim xCOl As Single

        ' For player rows, Data(0) is the record in glUIDDB. A row whose record equals the team's
        ' Franchise prints as TEAM.
        If sSort < 2 Then
            mLname = "Totals"
        Else
            mRecNo = glGA(glGlobal.RTSGame).GAStats(sSort).Data(0)
            mLname = Trim(glUIDDB(mRecNo).cName) & " "
            mLname = mLname & Trim(glUIDDB(mRecNo).sName)
            If mRecNo = glTeamDB(glGA(glGlobal.RTSGame).TeamID(sTeam)).Franchise Then mLname = "TEAM"
        End If

        ' mLine lists the stat columns as two-digit codes: 94 to 99 are computed values, and any
        ' other code is the Data index to print. Section 1's 10 11 99 12 13 prints Data(10),
        ' Data(11), Data(11)/Data(10), Data(12) and Data(13).
        Select Case sWS
            Case 1
                mLine = "1011991213"
            Case 2
                mLine = "020304080906050798"
            Case 3
                mLine = "7879978081"
            Case 4
                'NOTE row 0 is empty so everything is offset by 1
                mLine = "332021222429303135"
            Case 6
                mLine = "1516179018"
            Case 7
                mLine = "686996737571"
            Case 8
                mLine = "636495676665"
            Case 9
                mLine = "5960946261"
            Case 10
                mLine = "3637504849"

        End Select

        ' The spacing matches fPrintStatsStuff, so the values line up under the headings printed
        ' there.
        Dim xDim As Single = mPrintWidth / 20
        Dim xDimLine As Single = mPrintWidth / 30 * 5
        Select Case sWS
            Case 2, 4
                xDim = mPrintWidth / 30
        End Select

        If sSort < 2 Then
            PrintText(e, mLname, mLMargin + mPrintWidth / 2 * sTeam, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        Else
            PrintText(e, mLname, mLMargin + mPrintWidth / 2 * sTeam, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
        End If

        ' There are two characters per column, so mTot is the last column index; a ten-character
        ' line gives columns 0 to 4.
        mTot = Len(mLine) / 2 - 1
        For mCount = 0 To mTot
            mPrint = "##0"
            ' The third column of sections 1, 3, 7, 8 and 9 carries one decimal, so 50 yards on 12
            ' carries prints 4.2.
            If sWS = 1 And mCount = 2 Then mPrint = "##0.0"
            If sWS = 2 And mCount = 8 Then mPrint = "##0.0"
            If sWS = 3 And mCount = 2 Then mPrint = "##0.0"
            If sWS = 5 And mCount = 2 Then mPrint = "##0.0"
            If sWS = 7 And mCount = 2 Then mPrint = "##0.0"
            If sWS = 8 And mCount = 2 Then mPrint = "##0.0"
            If sWS = 9 And mCount = 2 Then mPrint = "##0.0"
            Dim msData As Integer = Val(Mid(mLine, 1 + mCount * 2, 2))
            mVal = 0
            With glGA(glGlobal.RTSGame).GAStats(sSort)
                Select Case msData
                    ' Each average returns 0 when its divisor is 0, so a player with no attempts
                    ' shows 0 rather than failing.
                    Case 99 : If .Data(10) > 0 Then mVal = .Data(11) / .Data(10)
                    ' Code 98 is the passer rating from fGetQBRate, fed with Data 2, 3, 4, 7 and 6
                    ' in that order.
                    Case 98 : mVal = HTML_Basics.fGetQBRate(.Data(2), .Data(3), .Data(4), .Data(7), .Data(6))
                    Case 97 : If .Data(78) > 0 Then mVal = .Data(79) / .Data(78)
                    Case 96 : If .Data(68) > 0 Then mVal = .Data(69) / .Data(68)
                    Case 95 : If .Data(63) > 0 Then mVal = .Data(64) / .Data(63)
                    Case 94 : If .Data(59) > 0 Then mVal = .Data(60) / .Data(59)
                    Case Else : mVal = .Data(msData)
                End Select

            End With
            ' Section 2's rating column, marked for one decimal above, is switched back to whole
            ' numbers here.
            If mPrint = "##0.0" Then
                If sWS = 2 Then mPrint = "##0"
                mLname = Format(mVal, mPrint)
            Else
                mLname = Format(mVal, "")
            End If

            ' The defense section shows zeros as a dash.
            If sWS = 4 And mVal = 0 Then mLname = "-"
            'Line is formatted here
            xCOl = mLMargin + mPrintWidth / 2 * sTeam
            xCOl = xCOl + (mPrintWidth / 2 - (mTot - mCount) * xDim)
            ' Totals rows print bold and player rows print plain, at the same x positions.
            If sSort < 2 Then
                PrintTextR(e, mLname, xCOl, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
            Else
                PrintTextR(e, mLname, xCOl, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Prints the team statistics table: a centred title, both teams' short names as column heads,
    ''' then one row per glTables.TSRep entry. Each entry is a fixed-width record with the label in
    ''' characters 1 to 30, a GATeam row number in 31 to 33, a second GATeam row number in 34 to 36
    ''' and an option digit at 38.
    ''' </summary>
    Sub PrintMatchTeamStatsDB(ByRef e As PrintPageEventArgs)
        Dim mLine As String
        Dim mRowCount As Integer
        Dim mPos As Integer
        Dim mDec As Integer
        Dim mOpt As Integer
        Dim mOpt2 As Integer
        Dim mTeam As Integer
        Dim xTeam As Single
        Dim xWidth As Integer = 500
        PrintTextC(e, "Team Statistics", mLMargin + mPrintWidth / 2, mTMargin + mRowH * mThisRow, True, False, False, mFont + 2, mRowH)
        mThisRow = mThisRow + 1

        For mTeam = 0 To 1
            ' Values are right-aligned at these offsets: team 0 ends at half the width and team 1
            ' at three quarters.
            xTeam = mPrintWidth / 2 + (mTeam * mPrintWidth) / 4
            PrintTextR(e, fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(mTeam)), mLMargin + xTeam, mTMargin + mRowH * mThisRow, True, False, False, mFont + 2, mRowH)

        Next

        mThisRow = mThisRow + 1

        For mRowCount = 1 To UBound(glTables.TSRep)
            mLine = Trim(Left(glTables.TSRep(mRowCount), 30))  'Just store left
            mDec = Val(Mid(glTables.TSRep(mRowCount), 37, 1))
            mOpt = Val(Mid(glTables.TSRep(mRowCount), 38, 1))
            mPos = Val(Mid(glTables.TSRep(mRowCount), 31, 3))
            mOpt2 = Val(Mid(glTables.TSRep(mRowCount), 34, 3))
            PrintText(e, mLine, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            For mTeam = 0 To 1
                ' Row number 0 is a composite: GATeam rows 146 and 147 added together, then a dash
                ' and row 148.
                If mPos = 0 Then
                    mLine = Format(glGA(glGlobal.RTSGame).GATeam(146, mTeam) + glGA(glGlobal.RTSGame).GATeam(147, mTeam), "") & "-" & Format(glGA(glGlobal.RTSGame).GATeam(148, mTeam), "")
                Else
                    If mPos = 21 Then
                        'Time of possession printed as minutes:seconds
                        mLine = Format(Int(glGA(glGlobal.RTSGame).GATeam(mPos, mTeam) / 60), "#0")
                        mLine = mLine & ":"
                        mLine = mLine & Format(glGA(glGlobal.RTSGame).GATeam(mPos, mTeam) - (Int(glGA(glGlobal.RTSGame).GATeam(mPos, mTeam) / 60) * 60), "00")
                    Else
                        ' Option 1 treats the stored value as tenths, so 57 prints 5.7.
                        If mOpt = 1 Then
                            mLine = Format(glGA(glGlobal.RTSGame).GATeam(mPos, mTeam) / 10, "##0.0")
                        Else
                            mLine = Format(glGA(glGlobal.RTSGame).GATeam(mPos, mTeam), "")
                        End If
                        ' A second row number appends a dash and that row's value, giving pairs
                        ' such as 5-12.
                        If mOpt2 > 0 Then
                            mLine = mLine & "-" & Format(glGA(glGlobal.RTSGame).GATeam(mOpt2, mTeam), "")
                        End If
                    End If

                End If
                xTeam = mPrintWidth / 2 + (mTeam * mPrintWidth) / 4
                PrintTextR(e, mLine, mLMargin + xTeam, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            Next

            mThisRow = mThisRow + 1

        Next


    End Sub

    ''' <summary>
    ''' Prints the header rows at the top of every page. It resets mThisRow to 0 first and leaves it
    ''' at 3: matchup and date, venue and season round, then attendance.
    ''' </summary>
    Sub PrintBoxScoreHeader(ByRef e As PrintPageEventArgs)
        Dim mHead As String
        Dim mStadium As String
        Dim mSurface As Integer
        Dim mDome As Boolean

        ' Stadium details come from the college or the pro stadium table, according to the College
        ' option.
        If glUserOpt.College Then
            mStadium = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
            mSurface = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface
            mDome = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome
        Else
            mStadium = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
            mSurface = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface
            mDome = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome
        End If

        ' Qtr rows, name, score
        'Time, day, attendance

        mHead = fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(0), False, False)
        ' Neutral-site games read vs; all others read at.
        If glScheduleDB(glGA(glGlobal.RTSGame).id).Neutral Then
            mHead = mHead & " vs " & fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(1), False, False)
        Else
            mHead = mHead & " at " & fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(1), False, False)
        End If
        mThisRow = 0
        PrintText(e, mHead, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont + 2, mRowH)
        Dim mDate As Date = fGetScheduleDate(glGA(glGlobal.RTSGame).id)
        ' The date is taken from the schedule and printed as weekday, month name and day, with (N)
        ' added for night games.
        mHead = fGetDayName(mDate.DayOfWeek) & ", " & fGetMonthName(mDate.Month) & " " & Format(mDate.Day, "")
        If glScheduleDB(glGA(glGlobal.RTSGame).id).Night Then mHead = mHead & " (N)"
        PrintTextR(e, mHead, mLMargin + mPrintWidth, mTMargin + mRowH * mThisRow, True, False, False, mFont + 2, mRowH)

        mThisRow = mThisRow + 1
        ' The venue line is assembled from pieces: A plus t gives At Stadium when the game has no
        ' name, while a name gives the name followed by a and t, which reads as at Stadium.
        mHead = "A"
        If Not Trim(glScheduleDB(glGA(glGlobal.RTSGame).id).Name) = "" Then mHead = Trim(glScheduleDB(glGA(glGlobal.RTSGame).id).Name) & " a"
        mHead = mHead & "t " & Trim(mStadium)
        PrintText(e, mHead, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)


        ' Playoff games show the round, from fGetRound in tourney mode or from the Playoff_Round
        ' table otherwise; regular games show the week number.
        If glSeasonOpt.Playoff Then
            If glSeasonOpt.Tourney Then
                mHead = glGlobal.Year & " - " & fGetRound(glScheduleDB(glGA(glGlobal.RTSGame).id).Week)
            Else
                mHead = glGlobal.Year & " - " & Trim(glSeasonOpt.Playoff_Round(glScheduleDB(glGA(glGlobal.RTSGame).id).Week))
            End If
        Else
            mHead = glGlobal.Year & " - Week " & Format(glScheduleDB(glGA(glGlobal.RTSGame).id).Week, "")
        End If
        PrintTextR(e, mHead, (mLMargin + mPrintWidth), 0 + mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        mThisRow = mThisRow + 1
        mHead = "Attendance: " & Format(glGA(glGlobal.RTSGame).Attendance, "###,##0")
        ' Zero attendance prints an empty string, and the row is still counted.
        If glGA(glGlobal.RTSGame).Attendance = 0 Then
            mHead = ""
        End If
        PrintText(e, mHead, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

        mThisRow = mThisRow + 1
    End Sub

    ''' <summary>
    ''' Prints the upper part of page 1: an optional internet-game note, the line score, scoring
    ''' plays grouped by period, the MVP, unavailable and injured players, and the weather line. The
    ''' weather text is built first but printed last, after the surface is appended.
    ''' </summary>
    Sub PrintMatchScoringSummaryDB(ByRef e As PrintPageEventArgs)
        Dim mHead As String
        Dim mCount As Integer
        Dim mQ As Integer
        Dim mOT As Integer
        Dim mName As String
        Dim mWT As String = ""
        Dim mSurface As Integer
        Dim mDome As Boolean

        If glUserOpt.College Then
            mSurface = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface
            mDome = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome
        Else
            mSurface = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface
            mDome = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome
        End If

        ' Weather text is built only when the season uses weather. In a dome it reports inside and
        ' outside temperatures instead of sky, rain and snow.
        If glSeasonOpt.Weather Then
            Dim mtWT As c_Weather = glScheduleDB(glGA(glGlobal.RTSGame).id).Weather
            If Not mDome Then
                mWT = "Temp: " & Format(mtWT.Temp, "") & "°."
                Select Case mtWT.Cloud
                    Case 0 : mWT = mWT & " Clear Skies"
                    Case 1 : mWT = mWT & " Partly Cloudy"
                    Case 2 : mWT = mWT & " Cloudy"
                End Select

                ' Rain and snow levels below 2 add nothing to the text.
                Select Case mtWT.Rain
                    Case 2 : mWT = mWT & " with Drizzle"
                    Case 3 : mWT = mWT & " with Light Rain"
                    Case 4 : mWT = mWT & " with Steady Rain"
                    Case 5 : mWT = mWT & " with Rain"
                    Case 6 : mWT = mWT & " with Heavy Rain"
                    Case 7 : mWT = mWT & " with a Downpour"
                End Select

                Select Case mtWT.sNoW
                    Case 2 : mWT = mWT & " with Snow Flakes"
                    Case 3 : mWT = mWT & " with Light Snow"
                    Case 4 : mWT = mWT & " with Steady Snow"
                    Case 5 : mWT = mWT & " with Snow"
                    Case 6 : mWT = mWT & " with Heavy Snow"
                    Case 7 : mWT = mWT & " with a White Out"
                End Select
            Else
                mWT = "Temp: " & Format(mtWT.Temp, "") & "°"
                mWT = mWT & " in the Dome. Outside Temp " & Format(mtWT.OutTemp, "") & "°."
            End If

            ' Wind is shown only when the weather record's own Dome flag is off. Odd WindD values
            ' are slight crosswinds, 4 and 8 crosswinds, and 2 and 6 head or tail winds.
            If Not mtWT.Dome Then
                If mtWT.WindS = 0 Then
                    mWT = mWT & ". No Wind"
                Else
                    mWT = mWT & ". Wind " & Format(mtWT.WindS, "") & " mph"
                    Select Case mtWT.WindD
                        Case 1, 3, 5, 7 : mWT = mWT & " (Slight Crosswind)."
                        Case 4, 8 : mWT = mWT & " (Crosswind)."
                        Case 2, 6 : mWT = mWT & " (Head/Tailwind)."
                    End Select
                End If
            End If
            mtWT = Nothing
        End If

        ' Archived internet games add a line naming both players, and mThisRow advances for it.
        If glScheduleDB(glGA(glGlobal.RTSGame).id).Archived Then
            If glGA(glGlobal.RTSGame).Internet Then
                mHead = "Internet game played between "
                mHead = mHead & Trim(glGA(glGlobal.RTSGame).InternetCN(0)) & " " & Trim(glGA(glGlobal.RTSGame).InternetSN(0))
                mHead = mHead & " and " & Trim(glGA(glGlobal.RTSGame).InternetCN(1)) & " " & Trim(glGA(glGlobal.RTSGame).InternetSN(1)) & "."
                PrintTextC(e, mHead, mLMargin + mPrintWidth / 2, mTMargin, False, True, False, mFont, mRowH)
                mThisRow = mThisRow + 1
            End If
        End If
        mThisRow = mThisRow + 1
        mHead = "Team"
        PrintText(e, mHead, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        ' Line-score columns sit at 30% of the width plus 5% per column, so Total lands at 55%.
        ' The OT heading is skipped unless the game went to overtime.
        mHead = "1*2*3*4*OT*Total"
        Dim mHeaders() As String = Split(mHead, "*")
        For mCount = 0 To 5
            If Not (mCount = 4 And Not glGA(glGlobal.RTSGame).OT) Then
                PrintTextC(e, mHeaders(mCount), mLMargin + mPrintWidth * (0.3 + 0.05 * mCount), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            End If
        Next
        Dim mTm As Integer
        For mTm = 0 To 1
            mThisRow = mThisRow + 1
            PrintText(e, fGetYearName(glGA(glGlobal.RTSGame).TeamID(mTm)), mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
            ' CInt(True) is -1 in VB, so an overtime game loops 1 to 5 and fills the OT column,
            ' while other games loop 1 to 4. Pts(0, team) holds the total.
            For mQ = 1 To 4 - CInt(glGA(glGlobal.RTSGame).OT)
                PrintTextC(e, Format(glGA(glGlobal.RTSGame).Pts(mQ, mTm), ""), mLMargin + mPrintWidth * (0.3 + 0.05 * (mQ - 1)), mTMargin + mRowH * mThisRow, False, False, False, 10, mRowH)
            Next
            PrintTextC(e, Format(glGA(glGlobal.RTSGame).Pts(0, mTm), ""), mLMargin + mPrintWidth * 0.55, mTMargin + mRowH * mThisRow, True, False, False, mFont + 1, mRowH)
        Next

        mThisRow = mThisRow + 2

        mHead = "Scoring Plays"
        PrintText(e, mHead, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        'Note glGA(glGlobal.RTSGame).TeamID(0) is home. Not a reversal.
        PrintTextC(e, fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(0)), mLMargin + mPrintWidth * 0.9, mTMargin + mRowH * mThisRow, True, False, True, mFont, mRowH)
        PrintTextC(e, fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1)), mLMargin + mPrintWidth * 0.95, mTMargin + mRowH * mThisRow, True, False, True, mFont, mRowH)

        mThisRow = mThisRow + 1

        Dim mPer As String
        Dim mTemp As Integer
        ' Scoring lines start at index 1. mTemp starts at 0, so a period heading prints before the
        ' first score and again whenever the quarter number rises.
        For mCount = 1 To glGA(glGlobal.RTSGame).GAScoreline.Count - 1
            If glGA(glGlobal.RTSGame).GAScoreline(mCount).Qtr > mTemp Then
                'Qtr check
                mTemp = glGA(glGlobal.RTSGame).GAScoreline(mCount).Qtr
                mPer = fGetTH(mTemp) & " Quarter"
                If mTemp > 4 Then mPer = "Overtime"
                PrintText(e, mPer, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                mThisRow = mThisRow + 1
            End If
            With glGA(glGlobal.RTSGame).GAScoreline(mCount)

                mName = .Desc

                'Strip and print details of down/yardage
                If InStr(LCase(mName), "safety") = 0 And InStr(LCase(mName), "blocked") = 0 And InStr(LCase(mName), "return") = 0 Then
                    ' Descriptions without safety, blocked or return in them get drive details
                    ' appended. With Plays 8, Yds 75 and DTime 272 the text ends ( 8-75, 4:32 ).
                    ' In college overtime the time is dropped and the comma replaced, giving (
                    ' 8-75).
                    If .Plays > 0 Or InStr(mName, "kickoff return") <> 0 Then
                        If .Plays > 0 Then
                            mName = mName & " ( " & Format(.Plays, "") & "-" & Format(.Yds, "") & ", "
                        Else
                            If Not (glUserOpt.College And .Qtr > 4) Then mName = mName & " ( " 'Hack to print only leading parentheses for the htm page
                        End If
                        If Not (glUserOpt.College And .Qtr > 4) Then
                            mName = mName & Format(Int(.DTime / 60), "#0")
                            mName = mName & ":"
                            mName = mName & Format(.DTime - (Int(.DTime / 60) * 60), "00") & " )"
                        Else
                            mName = Replace(mName, ", ", ")")
                        End If
                    End If
                End If

                ' Each score row holds the team's short name, the clock at 12.5% of the width, the
                ' description at 17.5%, and each team's running score centred under its name at
                ' 90% and 95%.
                PrintText(e, fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(.Team)), mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                mPer = Format(Int(.QTime / 60), "#0")
                mPer = mPer & ":"
                mPer = mPer & Format(.QTime - (Int(.QTime / 60) * 60), "00")
                PrintText(e, mPer, mLMargin + mPrintWidth * 0.125, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintText(e, mName, mLMargin + mPrintWidth * 0.175, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                PrintTextC(e, Format(.Score(0), ""), mLMargin + mPrintWidth * 0.9, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextC(e, Format(.Score(1), ""), mLMargin + mPrintWidth * 0.95, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
            End With
        Next
        mThisRow = mThisRow + 1
        ' The MVP section prints only when the schedule names one, and its second line only when
        ' the MVP and archive strings are not empty.
        If glScheduleDB(glGA(glGlobal.RTSGame).id).MVP > 0 Then
            mHead = "MVP: " & fGetPlayerNameY(glScheduleDB(glGA(glGlobal.RTSGame).id).MVP)
            mHead = mHead & " " & Trim(glUIDDB(glScheduleDB(glGA(glGlobal.RTSGame).id).MVP).Pos)
            mHead = mHead & " (" & Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(glGA(glGlobal.RTSGame).MVP.MVPTeam)).AKA) & ")"
            PrintText(e, mHead, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

            mHead = Display_Schedule.fGetMVPString(glGA(glGlobal.RTSGame).id)
            mHead = mHead & Display_BoxScore.fGetGAArchiveScore()
            If Not mHead = "" Then
                mThisRow = mThisRow + 1
                PrintText(e, mHead, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            End If
        End If

        mHead = "Unavailable"
        mThisRow = mThisRow + 1
        PrintText(e, mHead, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        mThisRow = mThisRow + 1
        ' PrintUN lists pre-game absences and PrintUnNew lists in-game injuries, each printing one
        ' row per team.
        PrintUN(0, e)
        PrintUN(1, e)


        mHead = "In-Game Injuries"
        PrintText(e, mHead, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        mThisRow = mThisRow + 1

        PrintUnNew(0, e)
        PrintUnNew(1, e)

        ' The surface is added only for codes 1 and 2, and the finished weather line prints bold.
        If glSeasonOpt.Weather Then
            Select Case mSurface
                Case 1 : mWT = mWT & " Played on Grass."
                Case 2 : mWT = mWT & " Played on Turf."
            End Select
            PrintText(e, mWT, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        End If
        mThisRow = mThisRow + 1

    End Sub

    ''' <summary>
    ''' Prints one team's in-game injury row. Inj_Game packs 7-character records holding a 4-digit
    ''' player number, a 2-digit position code and a 1-digit flag; only flag 1 entries are listed.
    ''' Names and positions come from glUIDDB, using the first offensive slot held for this team, or
    ''' otherwise the first defensive one.
    ''' </summary>
    Sub PrintUnNew(iT As Integer, ByRef e As PrintPageEventArgs)
        Dim mHead As String = ""
        Dim tTemp As c_GA

        tTemp = glGA(glGlobal.RTSGame)
        Dim mPosNo As Integer
        Dim mPos As String
        Dim mPlayerNo As Integer
        Dim mAbs As Integer
        Dim mFirst As Boolean = False

        mHead = fGetYearNameS(tTemp.TeamID(iT)) & ": "
        ' For example, a 21-character string holds three records, starting at characters 1, 8 and
        ' 15.
        For mCount As Integer = 1 To CInt(Len(tTemp.Inj_Game(iT)) / 7)
            mPlayerNo = Val(Mid(tTemp.Inj_Game(iT), 1 + ((mCount - 1) * 7), 4))
            mPosNo = Val(Mid(tTemp.Inj_Game(iT), 5 + ((mCount - 1) * 7), 2))
            mAbs = Val(Mid(tTemp.Inj_Game(iT), 7 + ((mCount - 1) * 7), 1))

            If mAbs = 1 Then
                Dim mOff As Integer = 0
                Dim mPos2 As String = ""
                For mK As Integer = 0 To 5
                    If glUIDDB(mPlayerNo).CrossOT(mK) = tTemp.TeamID(iT) Then
                        mOff = glUIDDB(mPlayerNo).CrossOP(mK)
                        mPos2 = Trim(glUIDDB(mPlayerNo).Name) & " (" & Display_TeamAV.fGetPosStringO(mOff) & ")"
                        Exit For
                    End If
                Next
                ' A player with no matching offensive slot, so mOff is still 0, is looked up among
                ' the defensive slots instead.
                If mOff = 0 Then
                    For mK As Integer = 0 To 5
                        If glUIDDB(mPlayerNo).CrossDT(mK) = tTemp.TeamID(iT) Then
                            mOff = glUIDDB(mPlayerNo).CrossDP(mK)
                            mPos2 = Trim(glUIDDB(mPlayerNo).Name) & " (" & Display_TeamAV.fGetPosStringD(mOff) & ")"
                            Exit For
                        End If
                    Next
                End If
                ' mFirst marks that an entry was added; it adds separators between names and
                ' decides whether None is printed.
                If mFirst Then mPos2 = ", " & mPos2
                mHead = mHead & mPos2
                mFirst = True
            End If
        Next
        If Not mFirst Then
            mHead = mHead & "None"
        End If

        ' The separator added for team 0 is removed again by the trim-and-strip below, so both
        ' rows print without a trailing comma.
        If iT = 0 Then
            mHead = mHead & ", "
        End If
        tTemp = Nothing

        mHead = Trim(mHead)
        If Not mHead = "" Then
            If Right(mHead, 1) = "," Then
                mHead = Left(mHead, Len(mHead) - 1)
            End If
            If Not Trim(mHead) = "" Then
                PrintText(e, mHead, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                mThisRow = mThisRow + 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prints one team's pre-game unavailable row from Inj_PreGame, which packs 4-digit player
    ''' numbers. The numbers are first collected into mPlayerLst from index 1, then each one is
    ''' named with its offensive or defensive position for this team and joined with commas. An
    ''' empty string prints None.
    ''' </summary>
    Sub PrintUN(iT As Integer, ByRef e As PrintPageEventArgs)
        Dim mPlayers(100) As Integer
        Dim mPos(3) As String
        Dim mHead As String = ""
        Dim tTemp As c_GA

        tTemp = glGA(glGlobal.RTSGame)
        Dim mOff As Integer
        Dim mCount As Integer
        Dim mFirst As Boolean = False


        Dim mPlayerNo As Integer
        Dim mPlayerLst() As Integer
        Dim mLstCount As Integer = 0
        ReDim mPlayerLst(0)

        mHead = fGetYearNameS(tTemp.TeamID(iT)) & ":"
        ' For example, an 8-character string yields two player numbers, read from characters 1 and
        ' 5.
        For mCount = 1 To CInt(Len(tTemp.Inj_PreGame(iT)) / 4)
            mPlayerNo = Val(Mid(tTemp.Inj_PreGame(iT), 1 + ((mCount - 1) * 4), 4))
            mLstCount = mLstCount + 1
            ReDim Preserve mPlayerLst(mLstCount)
            mPlayerLst(mLstCount) = mPlayerNo
        Next

        If mLstCount = 0 Then
            mHead = mHead & "None"
        Else
            For mCount = 1 To mLstCount
                mOff = 0
                Dim mPos2 As String = ""
                For mK As Integer = 0 To 5
                    If glUIDDB(mPlayerLst(mCount)).CrossOT(mK) = tTemp.TeamID(iT) Then
                        mOff = glUIDDB(mPlayerLst(mCount)).CrossOP(mK)
                        mPos2 = Trim(glUIDDB(mPlayerLst(mCount)).Name) & " (" & Display_TeamAV.fGetPosStringO(mOff) & ")"
                        Exit For
                    End If
                Next
                If mOff = 0 Then
                    For mK As Integer = 0 To 5
                        If glUIDDB(mPlayerLst(mCount)).CrossDT(mK) = tTemp.TeamID(iT) Then
                            mOff = glUIDDB(mPlayerLst(mCount)).CrossDP(mK)
                            mPos2 = Trim(glUIDDB(mPlayerLst(mCount)).Name) & " (" & Display_TeamAV.fGetPosStringD(mOff) & ")"
                            Exit For
                        End If
                    Next
                End If
                If mCount > 1 Then mPos2 = ", " & mPos2
                mHead = mHead & mPos2
            Next

        End If
        tTemp = Nothing

        If Not Trim(mHead) = "" Then
            PrintText(e, mHead, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            mThisRow = mThisRow + 1
        End If

    End Sub

    ''' <summary>
    ''' Prints the drive chart for both teams side by side, then time of possession by quarter.
    ''' Drives are first grouped by team in mSort, then each team's drives print in order in its own
    ''' half. Running totals kept in mPrint (1 time, 2 start-yardline sum, 3 plays, 4 yards) print
    ''' on a totals row below the longer list.
    ''' </summary>
    Sub PrintMatchDriveChartsDB(ByRef e As PrintPageEventArgs)
        Dim mTeamPoss(1) As Integer
        Dim xwidth As Integer
        Dim mPos As Integer
        Dim mCount As Integer
        Dim mName As String
        Dim mTeam As Integer
        Dim mTemp As Integer
        Dim mPrint(4, 1) As Integer
        Dim mSort(,) As Integer
        Dim mRowCt As Integer
        Dim mTeamQt(1) As Integer
        Dim Ph_Names() As String
        Dim mPBPCo(1) As Integer
        Dim tDr As c_BigDrive

        ' Drive Charts - start
        ' Start, time, drive, yds, #of, result.
        mName = "Drive Charts"
        PrintTextC(e, mName, mLMargin + mPrintWidth / 2, mTMargin + mRowH * mThisRow, True, False, False, mFont + 2, mRowH)
        mThisRow = mThisRow + 1
        mRowCt = mThisRow

        For mTeam = 0 To 1
            mThisRow = mRowCt
            mName = Trim(fGetYearName(glGA(glGlobal.RTSGame).TeamID(mTeam)))
            ' Team 0 uses the left half and team 1 the right; each name is centred a quarter of
            ' the width into its half.
            xwidth = (mTeam * mPrintWidth) / 2
            PrintTextC(e, mName, mLMargin + xwidth + mPrintWidth / 4, mTMargin + mRowH * mThisRow, True, False, False, mFont + 1, mRowH)
            mThisRow = mThisRow + 1
        Next

        mName = "Start*Time*Drive*# of*Yards"
        Ph_Names = Split(mName, "*")
        ' Each half has six columns, one twelfth of the width each, centred starting half a column
        ' in.
        Dim xInc As Single = mPrintWidth / 12
        For mTeam = 0 To 1
            xwidth = (mTeam * mPrintWidth) / 2 + xInc / 2
            For mCount = 0 To 4
                PrintTextC(e, Ph_Names(mCount), mLMargin + xwidth + (mCount * xInc), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
            Next
        Next

        mThisRow = mThisRow + 1

        mName = "Time*Poss*Began*Plays*Gained*Result"
        Ph_Names = Split(mName, "*")
        For mTeam = 0 To 1
            xwidth = (mTeam * mPrintWidth) / 2 + xInc / 2
            For mCount = 0 To 5
                PrintTextC(e, Ph_Names(mCount), mLMargin + xwidth + (mCount * xInc), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
            Next
        Next

        mRowCt = mThisRow

        ' Holds up to 1000 drive indices per team; GADrive is read from index 1.
        ReDim mSort(1, 1000)  'Table of drive numbers per team

        For mCount = 1 To glGA(glGlobal.RTSGame).GADrive.Count - 1
            tDr = glGA(glGlobal.RTSGame).GADrive(mCount)
            mPBPCo(tDr.Team) = mPBPCo(tDr.Team) + 1
            mSort(tDr.Team, mPBPCo(tDr.Team)) = mCount
            tDr = Nothing
        Next
        ' The counters are reset so the print loop can reuse them as per-team row numbers.
        mPBPCo(0) = 0
        mPBPCo(1) = 0

        ' Row n holds each team's nth drive, so the two lists print independently: team 1's third
        ' drive goes on row mRowCt + 3 no matter how many drives team 0 has.
        For mCount = 1 To UBound(mSort, 2)  'Loops thru all drives, both teams
            For mTeam = 0 To 1  'Tests mteam as column
                If mSort(mTeam, mCount) > 0 Then
                    tDr = glGA(glGlobal.RTSGame).GADrive(mSort(mTeam, mCount))
                    mPBPCo(tDr.Team) = mPBPCo(tDr.Team) + 1
                    If tDr.Team = 1 Then
                        xwidth = (mPrintWidth) / 2 + xInc / 2
                        mThisRow = mRowCt + mPBPCo(1)
                    Else
                        xwidth = xInc / 2
                        mThisRow = mRowCt + mPBPCo(0)
                    End If
                    ' College overtime drives print no start clock and no possession time.
                    If Not (glUserOpt.College And tDr.Qtr > 4) Then
                        mName = Format(Int(tDr.StartTime / 60), "#0")
                        mName = mName & ":"
                        mName = mName & Format(tDr.StartTime - (Int(tDr.StartTime / 60) * 60), "00")
                    Else
                        mName = ""
                    End If
                    PrintTextC(e, mName, mLMargin + xwidth + (0 * xInc), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                    mTemp = tDr.TimePoss
                    mTeamQt(tDr.Team) = mTeamQt(tDr.Team) + 1
                    mPrint(1, tDr.Team) = mPrint(1, tDr.Team) + mTemp
                    mPrint(3, tDr.Team) = mPrint(3, tDr.Team) + tDr.NoOfPlays
                    mPrint(4, tDr.Team) = mPrint(4, tDr.Team) + tDr.YardsGained

                    ' Only drives with a positive start yardline count toward the average start,
                    ' and only they print start, plays and yards.
                    If tDr.DriveBegan > 0 Then
                        mPrint(2, tDr.Team) = mPrint(2, tDr.Team) + tDr.DriveBegan
                        mTeamPoss(tDr.Team) = mTeamPoss(tDr.Team) + 1
                    End If

                    ' Time poss, then start drive yardline
                    If Not (glUserOpt.College And tDr.Qtr > 4) Then
                        mName = Format(Int(mTemp / 60), "#0")
                        mName = mName & ":"
                        mName = mName & Format(mTemp - (Int(mTemp / 60) * 60), "00")
                    Else
                        mName = ""
                    End If
                    PrintTextC(e, mName, mLMargin + xwidth + (1 * xInc), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                    If tDr.DriveBegan > 0 Then
                        mName = fGetDriveYL(tDr.Team, tDr.DriveBegan)
                        PrintTextC(e, mName, mLMargin + xwidth + (2 * xInc), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    End If

                    If tDr.DriveBegan > 0 Then
                        PrintTextC(e, Format(tDr.NoOfPlays, ""), mLMargin + xwidth + (3 * xInc), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        PrintTextC(e, Format(tDr.YardsGained, ""), mLMargin + xwidth + (4 * xInc), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    End If

                    ' Result indexes this list offset by one: -1 gives TurnoverTD, 0 a blank, 1
                    ' Touchdown and 2 Field Goal.
                    mName = "TurnoverTD* *Touchdown*Field Goal*Missed FG*Interception*Fumble*Punt*End of Half*End of Game*Safety*Downs*Ret-Fumble*End of Reg.*End of Game*Blocked Punt*Blocked FG*OSK Lost*Return-TD"
                    Ph_Names = Split(mName, "*")
                    PrintTextC(e, Ph_Names(tDr.Result + 1), mLMargin + xwidth + (5 * xInc), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    tDr = Nothing
                End If
            Next

        Next

        ' Team totals for both
        mThisRow = mRowCt + mPBPCo(0) + 1
        ' The totals row goes one row below the longer of the two lists.
        mCount = mPBPCo(0) + 1
        If mPBPCo(1) > mPBPCo(0) Then
            mThisRow = mRowCt + mPBPCo(1) + 1
            mCount = mPBPCo(1) + 1
        End If
        For mTeam = 0 To 1
            If mTeam = 1 Then
                xwidth = (mPrintWidth) / 2 + xInc / 2
            Else
                xwidth = xInc / 2
            End If

            mName = Format(Int(mPrint(1, mTeam) / 60), "#0")
            mName = mName & ":"
            mName = mName & Format(mPrint(1, mTeam) - (Int(mPrint(1, mTeam) / 60) * 60), "00")
            PrintTextC(e, mName, mLMargin + xwidth + (1 * xInc), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
            If mTeamPoss(mTeam) <> 0 Then
                ' The average start is the summed yardlines divided by the counted drives, stored
                ' back as an Integer. For example, drives starting at 20, 25 and 35 average 26.67,
                ' which is stored as 27.
                mPrint(2, mTeam) = mPrint(2, mTeam) / mTeamPoss(mTeam)
                If mPrint(2, mTeam) > 0 Then
                    mName = fGetDriveYL(mTeam, mPrint(2, mTeam))
                    PrintTextC(e, mName, mLMargin + xwidth + (2 * xInc), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                End If

            End If

            PrintTextC(e, Format(mPrint(3, mTeam), ""), mLMargin + xwidth + (3 * xInc), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
            PrintTextC(e, Format(mPrint(4, mTeam), ""), mLMargin + xwidth + (4 * xInc), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        Next

        ' Time of possession by quarter with totals
        mThisRow = mThisRow + 2
        mName = "Time of Possession by Quarter"
        PrintText(e, mName, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        ' Columns sit at 30% of the width plus 7.5% each, so Total lands at 67.5%.
        mName = "1st*2nd*3rd*4th*OT*Total"
        Ph_Names = Split(mName, "*")
        For mCount = 0 To 5
            PrintTextC(e, Ph_Names(mCount), mLMargin + mPrintWidth * (0.3 + 0.075 * mCount), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
        Next

        For mTeam = 0 To 1
            mThisRow = mThisRow + 1
            PrintText(e, fGetYearName(glGA(glGlobal.RTSGame).TeamID(mTeam)), mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
            For mCount = 1 To 5
                ' GATeam rows 2 to 6 hold each period's possession seconds, 1st through OT, and
                ' row 21 the total. Periods with zero are left blank.
                If glGA(glGlobal.RTSGame).GATeam(1 + mCount, mTeam) > 0 Then
                    mName = Format(Int(glGA(glGlobal.RTSGame).GATeam(1 + mCount, mTeam) / 60), "#0")
                    mName = mName & ":"
                    mName = mName & Format(glGA(glGlobal.RTSGame).GATeam(1 + mCount, mTeam) - (Int(glGA(glGlobal.RTSGame).GATeam(1 + mCount, mTeam) / 60) * 60), "00")
                    PrintTextC(e, mName, mLMargin + mPrintWidth * (0.3 + 0.075 * (mCount - 1)), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                End If
            Next
            mName = Format(Int(glGA(glGlobal.RTSGame).GATeam(21, mTeam) / 60), "#0")
            mName = mName & ":"
            mName = mName & Format(glGA(glGlobal.RTSGame).GATeam(21, mTeam) - (Int(glGA(glGlobal.RTSGame).GATeam(21, mTeam) / 60) * 60), "00")
            PrintTextC(e, mName, mLMargin + mPrintWidth * 0.675, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        Next

    End Sub

    ''' <summary>
    ''' PrintDocument subclass whose events drive the box-score print: BeginPrint resets the shared
    ''' module state, and PrintPage lays out one page and decides whether another follows.
    ''' </summary>
    Class c_PrintBoxscore
        Inherits PrintDocument

        ''' <summary>
        ''' Runs before the first page. It resets the module fields so printing starts at page 1 of
        ''' the box score, with play-by-play off and the first play and first stat section selected,
        ''' and sends output to the printer named in the user options.
        ''' </summary>
        Private Sub PrintBoxscore_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles Me.BeginPrint
            PrinterSettings.PrinterName = glUserOpt.DefaultPrinter
            mPBPCount = 1
            mPBP = False
            mT = 1
            mPage = 1
            mWSStart = 1

        End Sub
        ''' <summary>
        ''' Rebuilds glPrintList with every installed printer name from index 1, leaving index 0
        ''' empty.
        ''' </summary>
        Sub GetPrintList()
            ReDim glPrintList(0)
            For Each X As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                ReDim Preserve glPrintList(UBound(glPrintList) + 1)
                glPrintList(UBound(glPrintList)) = X
            Next
        End Sub

        ''' <summary>
        ''' Lays out one page: computes margins, width and row height, prints the header, then the
        ''' section chosen by mPage and mPBP. Pages run in order: scoring summary and drives, team
        ''' stats, individual stats (repeated until every section fits), then play-by-play until
        ''' every play is printed.
        ''' </summary>
        Private Sub PrintBoxscore_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Me.PrintPage
            Dim mHeight As Integer
            Dim mMRight As Integer
            Dim mMBottom As Integer
            Dim mMLeft As Single
            Dim mMTop As Single
            Dim mMoreRows As Boolean
            With DefaultPageSettings.PaperSize
                mPrintWidth = .Width
                mHeight = .Height
            End With
            mMLeft = DefaultPageSettings.HardMarginX
            mMTop = DefaultPageSettings.HardMarginY

            ' Aims for 40 hundredths of an inch from the paper edge by subtracting the printer's
            ' hard margin; if that goes negative, the hard margin itself is used. For example,
            ' HardMarginX 15 gives Left 25. Right and bottom copy left and top.
            With DefaultPageSettings.Margins
                .Left = 40 - mMLeft
                If .Left < 0 Then .Left = mMLeft
                .Right = .Left
                .Top = 40 - mMTop
                If .Top < 0 Then .Top = mMTop
                .Bottom = .Top
                ' Set class variables as do arithmetic
                mLMargin = .Left
                mMRight = .Right
                mTMargin = .Top
                mMBottom = .Bottom

                ' The width loses both margins and twice the hard margin: paper 850 with margins
                ' of 25 and a hard margin of 15 leaves 770.
                mPrintWidth = mPrintWidth - (.Left + .Right + mMLeft * 2)
                mHeight = mHeight - (.Top + .Bottom + mMTop * 2)
            End With

            'mPBPCol(1) is time, qtr, down and position
            mPBPCol(1) = mPrintWidth * 0.05
            ' Offsets build left to right. With width 770, time ends at 38.5, quarter at 61.6,
            ' down at 100.1 and spot at 157.85, and the description starts at 161.7; the score
            ' ends at 731.5 and the first-down marker at 770.
            mPBPCol(2) = mPBPCol(1) + mPrintWidth * 0.03
            mPBPCol(3) = mPBPCol(2) + mPrintWidth * 0.05
            mPBPCol(4) = mPBPCol(3) + mPrintWidth * 0.075
            mPBPCol(5) = mPBPCol(4) + mPrintWidth * 0.005
            mPBPCol(6) = mPrintWidth - mPrintWidth * 0.05
            mPBPCol(7) = mPrintWidth
            mRowH = mHeight / 70 '70 lines
            ' Every page starts at row 0, and the header then fills the first three rows.
            mThisRow = 0
            Dim mMoreToPrint As Boolean = False
            Call Print_Boxscore.PrintBoxScoreHeader(e)
            If mPBP Then
                mMoreToPrint = fprintPBP(e)
            Else
                ' Pages 1 and 2 each fit on one page and move on. Page 3 repeats while
                ' fShowIndOffense returns False, then switches to play-by-play.
                If mPage = 1 Then
                    PrintMatchScoringSummaryDB(e)
                    PrintMatchDriveChartsDB(e)
                    mPage = mPage + 1
                    mMoreToPrint = False
                ElseIf mPage = 2 Then
                    PrintMatchTeamStatsDB(e)
                    mPage = 3
                    mMoreToPrint = False
                ElseIf mPage = 3 Then
                    mMoreToPrint = Print_Boxscore.fShowIndOffense(e)
                    If mMoreToPrint Then
                        mMoreToPrint = False
                        mPBP = True
                    End If
                End If
            End If

            ' The section functions return True when finished, and pages 1 and 2 set False to go
            ' on. HasMorePages is the negation, so printing stops only after the last play-by-play
            ' page, or right after the individual stats when the game has no plays.
            e.HasMorePages = Not mMoreToPrint
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Module
