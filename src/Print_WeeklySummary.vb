' Draws a printed weekly summary page. The page has a heading, then, on non-playoff weeks, either
' a college poll or conference standings down the left side, then the week's MVPs, then up to
' sixteen game boxes in two columns to the right. c_PrintWeeklySummary's PrintPage handler
' measures the page and sets the module-level layout fields (margins, width, row height, font,
' week). It then calls fPrintWeeklySummary, which runs the section printers in order. Every item
' is placed at mTMargin plus mThisRow times mRowH, so each printer advances or resets mThisRow as
' it goes. mStartGame persists between PrintPage calls so a week with more than sixteen archived
' games continues on further pages.
Imports System.Linq

Module Print_WeeklySummary
    ''' <summary>
    ''' Height of one layout row; PrintPage sets it to the printable height divided by 84.
    ''' </summary>
    Private mRowH As Single
    ''' <summary>
    ''' Printable width after margins; every horizontal position is a fraction of it, e.g. 0.26 of
    ''' the width for the first games column.
    ''' </summary>
    Private mPrintWidth As Integer
    Private mThisRow As Integer
    Private mLMargin As Integer
    Private mTMargin As Integer
    ''' <summary>
    ''' Base font size; PrintPage sets it to 8, headings use mFont + 4 and stat-leader lines mFont -
    ''' 1.
    ''' </summary>
    Private mFont As Integer = 6
    ''' <summary>
    ''' Week being printed, refreshed from glGlobal.Team on every page; it indexes glWeekDB and is
    ''' matched against each schedule entry's Week.
    ''' </summary>
    Private mWeek As Integer = 1
    ''' <summary>
    ''' Schedule index where fPrintGames starts. 0 marks a fresh job and PrintPage turns it into 1.
    ''' fPrintGames moves it past the sixteenth game when another page is needed and back to 0 when
    ''' the week is finished.
    ''' </summary>
    Private mStartGame As Integer = 0

    ''' <summary>
    ''' Prints one whole page and returns True once the week's games are finished, False when more
    ''' pages are needed. The heading, left table and MVPs are drawn again on every page; only the
    ''' games shift via mStartGame.
    ''' </summary>
    Public Function fPrintWeeklySummary(ByRef e As Printing.PrintPageEventArgs)
        Dim sRnd As String
        ' Playoff weeks take the round name, from fGetRound in tourney mode or from the
        ' Playoff_Round table otherwise; other weeks print e.g. "Week 3 - Summary".
        If glSeasonOpt.Playoff = True Then
            If glSeasonOpt.Tourney = True Then
                'tourney
                sRnd = Library_SAT.fGetRound(mWeek)
            Else
                sRnd = glSeasonOpt.Playoff_Round(mWeek)
            End If
        Else
            sRnd = "Week " & Format(mWeek, "") & " - Summary"
        End If

        ' The round title is right-aligned against the right edge while the year sits at the left
        ' margin on the same row, both four points above the base font.
        PrintTextR(e, sRnd, mLMargin + mPrintWidth, mTMargin + (mRowH * mThisRow), True, False, False, mFont + 4, mRowH)
        PrintText(e, glGlobal.Year, mLMargin, mTMargin + (mRowH * mThisRow), True, False, False, mFont + 4, mRowH)
        mThisRow += 2

        ' Playoff weeks get no poll or standings, so the MVPs follow the heading directly.
        If glSeasonOpt.Playoff Then
        Else
            If glUserOpt.College And glSeasonOpt.CollegePoll Then
                PrintSSWeekPoll(e)
            Else
                PrintSSWeekStandings(e)
            End If
        End If

        PrintMVP(e)

        ' fPrintGames sets mThisRow absolutely for each game, so the games columns do not depend
        ' on how far the left-side sections ran down the page.
        Return fPrintGames(e)

    End Function

    ''' <summary>
    ''' Prints up to three MVP entries centred at 0.12 of the width. A category is skipped unless
    ''' its Data(0) is above zero; Data(0) indexes glUIDDB for the first and last name, and Data(1)
    ''' goes to fGetYearNameS for the part in parentheses. Each category takes a label row, a name
    ''' row and a blank row.
    ''' </summary>
    Sub PrintMVP(ByRef e As Printing.PrintPageEventArgs)
        mThisRow += 1
        PrintTextC(e, "Week MVPs", mLMargin + (mPrintWidth * 0.12), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
        mThisRow += 1
        Dim sNow As String
        Dim sYr As String = ""
        If glWeekDB(mWeek).MVP.MVPO.Data(0) > 0 Then
            PrintTextC(e, "Offense", mLMargin + (mPrintWidth * 0.12), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
            mThisRow += 1
            sNow = glUIDDB(glWeekDB(mWeek).MVP.MVPO.Data(0)).cName & " " & glUIDDB(glWeekDB(mWeek).MVP.MVPO.Data(0)).sName
            sNow &= " (" & Library_SAT.fGetYearNameS(CInt(glWeekDB(mWeek).MVP.MVPO.Data(1))) & ")"
            PrintTextC(e, sNow, mLMargin + (mPrintWidth * 0.12), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
            mThisRow += 2
        End If

        If glWeekDB(mWeek).MVP.MVPD.Data(0) > 0 Then
            PrintTextC(e, "Defense", mLMargin + (mPrintWidth * 0.12), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
            mThisRow += 1
            sNow = glUIDDB(glWeekDB(mWeek).MVP.MVPD.Data(0)).cName & " " & glUIDDB(glWeekDB(mWeek).MVP.MVPD.Data(0)).sName
            sNow &= " (" & Library_SAT.fGetYearNameS(CInt(glWeekDB(mWeek).MVP.MVPD.Data(1))) & ")"
            PrintTextC(e, sNow, mLMargin + (mPrintWidth * 0.12), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
            mThisRow += 2
        End If

        If glWeekDB(mWeek).MVP.MVPST.Data(0) > 0 Then
            PrintTextC(e, "Special Teams", mLMargin + (mPrintWidth * 0.12), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
            mThisRow += 1
            sNow = glUIDDB(glWeekDB(mWeek).MVP.MVPST.Data(0)).cName & " " & glUIDDB(glWeekDB(mWeek).MVP.MVPST.Data(0)).sName
            sNow &= " (" & Library_SAT.fGetYearNameS(CInt(glWeekDB(mWeek).MVP.MVPST.Data(1))) & ")"
            PrintTextC(e, sNow, mLMargin + (mPrintWidth * 0.12), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
            ' The special-teams entry advances only one row, since nothing else in this column
            ' follows it.
            mThisRow += 1
        End If
    End Sub

    ''' <summary>
    ''' Walks the schedule from mStartGame, loading and drawing each archived game of mWeek whose
    ''' load succeeds, at most sixteen per page.
    ''' </summary>
    Public Function fPrintGames(ByRef e As Printing.PrintPageEventArgs) As Boolean
        Dim iGm As Integer
        Dim bAny As Boolean

        Dim iGmCnt As Integer
        Dim bNew As Boolean

        For iGm = mStartGame To glScheduleDB.Count - 1
            bNew = False
            ' Entries of other weeks, unarchived entries and failed loads are passed over without
            ' counting, so iGmCnt counts drawn games only.
            If glScheduleDB(iGm).Week = mWeek Then
                bAny = False
                If glScheduleDB(iGm).Archived = True Then
                    If File_Load_Save.fLoad_GA(iGm, True, 0) = True Then
                        iGmCnt += 1
                        ' Games 1-8 fill the left games column and 9-16 the right one, each in a
                        ' 10-row block starting at row 2. Game 3 starts at row 22, as does game 11
                        ' in the second column. Block 8 starts at row 72, and ShowGame's nine rows
                        ' end at row 80, inside the page's 84 rows.
                        If iGmCnt < 9 Then
                            mThisRow = 2 + ((iGmCnt - 1) * 10)
                        Else
                            mThisRow = 2 + ((iGmCnt - 9) * 10)
                        End If
                        Dim iAdd As Single

                        ' Column offsets of 0.26 and 0.63 of the width keep the games clear of the
                        ' left tables, whose widest column ends at 0.25.
                        iAdd = mPrintWidth * 0.26
                        If iGmCnt > 8 Then iAdd = mPrintWidth * 0.63

                        ' ShowGame and the leader functions read glGA(glGlobal.RTSGame), so they
                        ' rely on the successful fLoad_GA call just above.
                        ShowGame(e, iAdd)
                    End If
                End If
            End If
            ' Leaving here keeps iGm on the index of the sixteenth drawn game; if the loop runs
            ' out instead, iGm ends at glScheduleDB.Count and the check below is false.
            If iGmCnt = 16 Then
                Exit For
            End If
        Next

        If iGm < glScheduleDB.Count - 1 Then
            ' Another page is requested when any later schedule entry is an archived game of the
            ' same week. mStartGame then makes the next PrintPage resume after the 16th game.
            For iNext As Integer = iGm + 1 To glScheduleDB.Count - 1
                If glScheduleDB(iNext).Week = mWeek And glScheduleDB(iNext).Archived = True Then
                    mStartGame = iGm + 1
                    Return False
                End If
            Next
        End If

        ' Resetting to 0 lets the next print job start over, since PrintPage turns 0 into 1.
        mStartGame = 0
        Return True

    End Function

    ''' <summary>
    ''' Draws one game block at the current mThisRow, shifted right by iAdd, over nine rows: date,
    ''' stadium, MVP, one line per team with quarter scores and total, and two stat-leader lines per
    ''' team. The MVP line does not advance the row itself; the team loop's first increment moves
    ''' past it, so a game without an MVP leaves that row blank.
    ''' </summary>
    Sub ShowGame(ByRef e As Printing.PrintPageEventArgs, ByVal iAdd As Single)
        Dim sNow As String
        Dim sTxt As String
        Dim txt(1) As String

        PrintTextC(e, Library_AllProjects.fGetScheduleDate(glGA(glGlobal.RTSGame).id), mLMargin + iAdd + (mPrintWidth * 0.19), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
        ' College and pro stadiums are kept in separate tables, both indexed by the schedule
        ' entry's Stadium.
        If glUserOpt.College = True Then
            sNow = "At " & glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
        Else
            sNow = "At " & glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
        End If
        mThisRow += 1
        PrintTextC(e, sNow, mLMargin + iAdd + (mPrintWidth * 0.19), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
        mThisRow += 1

        With glGA(glGlobal.RTSGame)
            If glScheduleDB(.id).MVP > 0 Then
                sNow = "MVP: " & fGetYearPlayer(glScheduleDB(.id).MVP, False, False)
                sNow &= " " & Trim(glUIDDB(glScheduleDB(.id).MVP).Pos)
                sNow &= " (" & Trim(glTeamDB(.TeamID(.MVP.MVPTeam)).sName) & ")"
                PrintTextC(e, sNow, mLMargin + iAdd + (mPrintWidth * 0.19), mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
            End If

            For j As Integer = 0 To 1
                mThisRow += 1
                sNow = Trim(fGetYearName(.TeamID(j)))
                sTxt = Trim(Library_SAT.fGetYearNameS(.TeamID(j)))
                Dim iW, iL, iT As Integer

                iW = 0 : iL = 0 : iT = 0
                ' Records are added only outside playoffs, by scanning Standings positions 1 to
                ' glTeamDB.Count - 1 for this team. If none is found or all counts are zero,
                ' nothing is appended. Otherwise 5 wins, 2 losses and 1 tie give "(5-2-1)", and
                ' with no tie "(5-2)", joined directly to the name.
                If glSeasonOpt.Playoff = False Then
                    For i As Integer = 1 To glTeamDB.Count - 1
                        If glWeekDB(mWeek).Standings(i).Team = .TeamID(j) Then
                            iW = glWeekDB(mWeek).Standings(i).Win
                            iL = glWeekDB(mWeek).Standings(i).Loss
                            iT = glWeekDB(mWeek).Standings(i).Tie
                            Exit For
                        End If
                    Next
                    If iW + iL + iT > 0 Then
                        sNow &= "(" & Format(iW, "") & "-" & Format(iL, "")
                        If iT > 0 Then sNow &= "-" & Format(iT, "")
                        sNow &= ")"
                    End If
                End If

                PrintText(e, sNow, mLMargin + iAdd, mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                ' With OT as a Boolean, True counts as -1, so the bound becomes 5 and a fifth
                ' column appears. Columns sit at 0.165 + 0.03 * i of the width past iAdd: 0.195
                ' for the first quarter, 0.285 for the fourth, 0.315 for the extra one.
                For i As Integer = 1 To 4 + (-1 * .OT)
                    PrintTextC(e, Format(.Pts(i, j), ""), mLMargin + iAdd + (mPrintWidth * 0.165) + (mPrintWidth * 0.03 * i), mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                Next
                ' The total Pts(0, j) is right-aligned at 0.35 of the width, past the last score
                ' column.
                PrintTextR(e, Format(.Pts(0, j), ""), mLMargin + iAdd + (mPrintWidth * 0.35), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
            Next

            ' Each team gets one line with its short name and passing leader, then one with
            ' rushing and receiving leaders, in a font one point below the base.
            mThisRow += 1
            sTxt = Trim(Library_SAT.fGetYearNameS(.TeamID(0)))
            sNow = sTxt & ": " & fGetPassing(0)
            PrintText(e, sNow, mLMargin + iAdd, mTMargin + (mRowH * mThisRow), False, True, False, mFont - 1, mRowH)
            mThisRow += 1
            sNow = fGetRushing(0) & "; " & fGetReceiving(0)
            PrintText(e, sNow, mLMargin + iAdd, mTMargin + (mRowH * mThisRow), False, True, False, mFont - 1, mRowH)

            mThisRow += 1
            sTxt = Trim(Library_SAT.fGetYearNameS(.TeamID(1)))
            sNow = sTxt & ": " & fGetPassing(1)
            PrintText(e, sNow, mLMargin + iAdd, mTMargin + (mRowH * mThisRow), False, True, False, mFont - 1, mRowH)
            mThisRow += 1
            sNow = fGetRushing(1) & "; " & fGetReceiving(1)
            PrintText(e, sNow, mLMargin + iAdd, mTMargin + (mRowH * mThisRow), False, True, False, mFont - 1, mRowH)


        End With
    End Sub

    ''' <summary>
    ''' Returns the rushing leader line for side sT, which is matched against column 1 of each stats
    ''' row. The line comes from the row the sort puts first on column 10: the name, then columns 10
    ''' and 11, plus column 13 and "TD" when above zero. For example, 18, 95 and 1 give "Name
    ''' 18-95-1TD". Rows 0 and 1 of GAStats are never considered, and a side with no rows yields an
    ''' empty string.
    ''' </summary>
    Public Function fGetRushing(ByVal sT As Integer) As String

        fGetRushing = ""
        ' ClearSort empties the Library_Sort list first; fGetPassing, fGetRushing and
        ' fGetReceiving all fill that same list and read glSortNo, so each call must finish before
        ' the next.
        Library_Sort.ClearSort()

        Dim bFnd As Boolean

        With glGA(glGlobal.RTSGame)
            For i As Integer = 2 To .GAStats.Count - 1
                If .GAStats(i).Data(1) = sT Then
                    Library_Sort.AddSort(i, .GAStats(i).Data(10), False)
                    bFnd = True
                End If
            Next
            If bFnd = True Then
                Library_Sort.SortIt()

                ' glSortNo(1) holds the GAStats index that SortIt placed first; the player name is
                ' glUIDDB at that row's column 0.
                fGetRushing = Trim(glUIDDB(.GAStats(glSortNo(1)).Data(0)).Name)
                fGetRushing &= " " & Format(.GAStats(glSortNo(1)).Data(10), "")

                fGetRushing &= "-" & Format(.GAStats(glSortNo(1)).Data(11), "")
                If .GAStats(glSortNo(1)).Data(13) > 0 Then fGetRushing &= "-" & Format(.GAStats(glSortNo(1)).Data(13), "") & "TD"
            End If
        End With

    End Function

    ''' <summary>
    ''' Same pattern as fGetRushing, sorted on column 78 and printing columns 78 and 79, then column
    ''' 81 with "TD" when above zero; e.g. 6, 88 and 0 give "Name 6-88".
    ''' </summary>
    Public Function fGetReceiving(ByVal sT As Integer) As String

        fGetReceiving = ""
        Library_Sort.ClearSort()

        Dim bFnd As Boolean

        With glGA(glGlobal.RTSGame)
            For i As Integer = 2 To .GAStats.Count - 1
                If .GAStats(i).Data(1) = sT Then
                    Library_Sort.AddSort(i, .GAStats(i).Data(78), False)
                    bFnd = True
                End If
            Next
            If bFnd = True Then
                Library_Sort.SortIt()

                fGetReceiving = Trim(glUIDDB(.GAStats(glSortNo(1)).Data(0)).Name)
                fGetReceiving &= " " & Format(.GAStats(glSortNo(1)).Data(78), "")

                fGetReceiving &= "-" & Format(.GAStats(glSortNo(1)).Data(79), "")
                If .GAStats(glSortNo(1)).Data(81) > 0 Then fGetReceiving &= "-" & Format(.GAStats(glSortNo(1)).Data(81), "") & "TD"
            End If
        End With

    End Function

    ''' <summary>
    ''' Sorted on column 2 but prints column 3 before it, then column 4, then ", n TD" and ", n Int"
    ''' for columns 6 and 7 when above zero. For example, 20, 31, 250, 2 and 0 give "Name 20-31-250,
    ''' 2 TD".
    ''' </summary>
    Public Function fGetPassing(ByVal sT As Integer) As String

        fGetPassing = ""
        Library_Sort.ClearSort()

        Dim bFnd As Boolean

        With glGA(glGlobal.RTSGame)
            For i As Integer = 2 To .GAStats.Count - 1
                If .GAStats(i).Data(1) = sT Then
                    Library_Sort.AddSort(i, .GAStats(i).Data(2), False)
                    bFnd = True
                End If
            Next
            If bFnd = True Then
                Library_Sort.SortIt()

                fGetPassing = Trim(glUIDDB(.GAStats(glSortNo(1)).Data(0)).Name)
                fGetPassing &= " " & Format(.GAStats(glSortNo(1)).Data(3), "")

                fGetPassing &= "-" & Format(.GAStats(glSortNo(1)).Data(2), "")
                fGetPassing &= "-" & Format(.GAStats(glSortNo(1)).Data(4), "")
                If .GAStats(glSortNo(1)).Data(6) > 0 Then fGetPassing &= ", " & Format(.GAStats(glSortNo(1)).Data(6), "") & " TD"
                If .GAStats(glSortNo(1)).Data(7) > 0 Then fGetPassing &= ", " & Format(.GAStats(glSortNo(1)).Data(7), "") & " Int"
            End If
        End With

    End Function

    ''' <summary>
    ''' Orders the week's Poll by descending CollPoll score, then prints up to 40 ranked teams with
    ''' wins, losses and points. The sort writes into glWeekDB(mWeek).Poll, so the stored order
    ''' stays changed after printing.
    ''' </summary>
    Public Sub PrintSSWeekPoll(ByRef e As Printing.PrintPageEventArgs)
        Dim iRnk As Integer
        Dim sNow As String
        Dim iAm As Integer
        '/Sets/Builds Poll
        Dim bDone As Boolean = False
        Dim iHold As Integer
        ' Bubble sort over positions 1 to FreeTeams. An adjacent pair swaps when the lower slot
        ' has the higher score, and full passes repeat until one makes no swap; positions past
        ' FreeTeams keep their order.
        Do
            bDone = True
            For i As Integer = 1 To glSeasonOpt.FreeTeams - 1
                If glWeekDB(mWeek).CollPoll(glWeekDB(mWeek).Poll(i), 0) < glWeekDB(mWeek).CollPoll(glWeekDB(mWeek).Poll(i + 1), 0) Then
                    iHold = glWeekDB(mWeek).Poll(i)
                    glWeekDB(mWeek).Poll(i) = glWeekDB(mWeek).Poll(i + 1)
                    glWeekDB(mWeek).Poll(i + 1) = iHold
                    bDone = False
                End If
            Next
        Loop Until bDone = True
        PrintText(e, "Top 40 Rankings", mLMargin, mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)

        mThisRow += 2
        PrintTextR(e, "#", mLMargin + (mPrintWidth * 0.01), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
        PrintTextR(e, "W", mLMargin + (mPrintWidth * 0.17), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
        PrintTextR(e, "L", mLMargin + (mPrintWidth * 0.2), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
        PrintTextR(e, "PTS", mLMargin + (mPrintWidth * 0.25), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
        mThisRow += 1
        ' The list stops at 40 or at the upper bound of Poll if smaller. Teams whose score is not
        ' above zero take no row, but the printed rank stays their position in Poll.
        iAm = 40
        If UBound(glWeekDB(mWeek).Poll) < 40 Then iAm = UBound(glWeekDB(mWeek).Poll)
        For iRnk = 1 To iAm
            If glWeekDB(mWeek).CollPoll(glWeekDB(mWeek).Poll(iRnk), 0) > 0 Then
                ' Wins and losses come from glStandingsDB at the team's index, not from the week's
                ' standings.
                With glStandingsDB(glWeekDB(mWeek).Poll(iRnk))
                    sNow = fGetYearName(.id)
                    PrintTextC(e, Format(iRnk, ""), mLMargin + (mPrintWidth * 0.01), mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                    PrintText(e, sNow, mLMargin + (mPrintWidth * 0.02), mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                    PrintTextR(e, Format(.W, ""), mLMargin + (mPrintWidth * 0.17), mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                    PrintTextR(e, Format(.L, ""), mLMargin + (mPrintWidth * 0.2), mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                    ' Points are CollPoll times 1000 in "####" format, e.g. a score of 0.75 prints
                    ' as 750.
                    PrintTextR(e, Format(glWeekDB(mWeek).CollPoll(glWeekDB(mWeek).Poll(iRnk), 0) * 1000, "####"), mLMargin + (mPrintWidth * 0.25), mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                    mThisRow += 1
                End With
            End If
        Next

    End Sub

    ''' <summary>
    ''' Prints each conference name, then each of its divisions with a W/L/T/PCT header and the
    ''' division's teams, in the order they appear in the week's Standings. It always starts at row
    ''' 2.
    ''' </summary>
    Public Sub PrintSSWeekStandings(ByRef e As Printing.PrintPageEventArgs)
        mThisRow = 2
        PrintText(e, "Standings", mLMargin, mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
        mThisRow += 2
        Dim sNow As String
        Dim iC, iD, iT As Integer
        For iC = 1 To glConfDB.Count - 1
            sNow = Trim(glConfDB(iC).Name)
            PrintText(e, sNow, mLMargin, mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
            mThisRow += 2
            ' Divisions are matched by their Conf field and teams by glTeamDB(.Team).Div. Each
            ' division rescans the whole standings list, and a division without teams still prints
            ' its header.
            For iD = 1 To glDivDB.Count - 1
                If glDivDB(iD).Conf = iC Then
                    sNow = Trim(glDivDB(iD).Name)
                    PrintText(e, sNow, mLMargin, mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
                    PrintTextR(e, "W", mLMargin + (mPrintWidth * 0.155), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
                    PrintTextR(e, "L", mLMargin + (mPrintWidth * 0.18), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
                    PrintTextR(e, "T", mLMargin + (mPrintWidth * 0.2), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
                    PrintTextR(e, "PCT", mLMargin + (mPrintWidth * 0.25), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
                    mThisRow += 1
                    For iT = 1 To glWeekDB(mWeek).Standings.Count - 1
                        With glWeekDB(mWeek).Standings(iT)
                            If glTeamDB(.Team).Div = iD Then
                                sNow = fGetYearName(.Team)
                                PrintText(e, sNow, mLMargin, mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                                PrintTextR(e, Format(.Win, ""), mLMargin + (mPrintWidth * 0.155), mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                                PrintTextR(e, Format(.Loss, ""), mLMargin + (mPrintWidth * 0.18), mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                                PrintTextR(e, Format(.Tie, ""), mLMargin + (mPrintWidth * 0.2), mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                                ' "#.000" shows 0.75 as ".750" and a perfect record as "1.000".
                                PrintTextR(e, Format(.Pct, "#.000"), mLMargin + (mPrintWidth * 0.25), mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
                                mThisRow += 1
                            End If
                        End With
                    Next
                    ' A blank row follows each division; each conference name takes two rows.
                    mThisRow += 1
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Prints a round heading for mWeek, from fGetRound in tourney mode or the trimmed
    ''' Playoff_Round entry otherwise. It then prints each schedule entry of that week: team names
    ''' whose index is above zero and, for archived games, the score from SBQ(0, 0) and SBQ(0, 1).
    ''' </summary>
    Public Sub PrintSSWeekSchedule(ByRef e As Printing.PrintPageEventArgs)
        Dim iGame, iWho As Integer
        Dim sNow, sTxt As String
        If glSeasonOpt.Tourney = True Then
            sNow = Library_SAT.fGetRound(mWeek)
        Else
            sNow = Trim(glSeasonOpt.Playoff_Round(mWeek))
        End If

        PrintTextR(e, sNow, mLMargin, mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
        mThisRow += 1

        For iGame = 1 To glScheduleDB.Count - 1
            If glScheduleDB(iGame).Week = mWeek Then
                With glScheduleDB(iGame)
                    If .t(0) > 0 Then PrintText(e, fGetYearName(.t(0)), mLMargin + (mPrintWidth * 0.04), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
                    If iWho = 5 Then
                        PrintTextC(e, "vs", mLMargin + (mPrintWidth * 0.075), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
                    Else
                        PrintTextC(e, "at", mLMargin + (mPrintWidth * 0.075), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
                    End If
                    If .t(1) > 0 Then PrintText(e, fGetYearName(.t(1)), mLMargin + (mPrintWidth * 0.07), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
                    If .Archived = True Then
                        sTxt = Format(.SBQ(0, 0), "") & "-" & Format(.SBQ(0, 1), "")
                        If .OT = True Then
                            sTxt &= " OT"
                            PrintText(e, sTxt, mLMargin + (mPrintWidth * 0.04), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
                        End If
                        PrintText(e, sTxt, mLMargin + (mPrintWidth * 0.04), mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)
                    End If
                End With
            End If
        Next

    End Sub

    ''' <summary>
    ''' A PrintDocument whose BeginPrint picks the printer from glUserOpt.DefaultPrinter and whose
    ''' PrintPage lays out and draws one summary page per call.
    ''' </summary>
    Public Class c_PrintWeeklySummary
        Inherits Printing.PrintDocument

        Public Sub New()
            MyBase.New()
        End Sub

        Private Sub PrintWeeklySummary_BeginPrint(ByVal sender As Object, ByVal e As Drawing.Printing.PrintEventArgs) Handles Me.BeginPrint
            Me.PrinterSettings.PrinterName = glUserOpt.DefaultPrinter
        End Sub

        ''' <summary>
        ''' Recomputes the layout for every page before drawing, so page size or margin changes
        ''' between pages are picked up.
        ''' </summary>
        Private Sub PrintWeeklySummary_PrintPage(ByVal sender As Object, ByVal e As Drawing.Printing.PrintPageEventArgs) Handles Me.PrintPage
            Dim iP As System.Drawing.Printing.PaperSize = Me.DefaultPageSettings.PaperSize
            Dim iH As Integer

            mPrintWidth = iP.Width
            iH = iP.Height
            iP = Nothing

            Dim xMargin, yMargin As Single
            xMargin = Me.DefaultPageSettings.HardMarginX
            yMargin = Me.DefaultPageSettings.HardMarginY

            Dim iM As System.Drawing.Printing.Margins = Me.DefaultPageSettings.Margins
            ' Each margin aims for 40 hundredths of an inch from the paper edge, less the hard
            ' margin; if that is negative, the hard margin itself is used. A hard margin of 25
            ' gives 15; one of 50 gives 50. Right and bottom mirror left and top.
            iM.Left = 40 - xMargin
            If iM.Left < 0 Then iM.Left = xMargin
            iM.Right = iM.Left

            iM.Top = 40 - yMargin
            If iM.Top < 0 Then iM.Top = yMargin
            iM.Bottom = iM.Top

            mLMargin = iM.Left
            Dim mRMargin As Integer = iM.Right
            mTMargin = iM.Top
            Dim mBMargin As Integer = iM.Bottom

            ' Width drops both margins and twice the hard margin: an 850-wide page with hard
            ' margin 25 leaves 850 - (15 + 15 + 50) = 770.
            mPrintWidth = mPrintWidth - (iM.Left + iM.Right + xMargin * 2)
            iH = iH - (iM.Top + iM.Bottom + yMargin * 2)
            iM = Nothing

            ' The week comes from glGlobal.Team on each page.
            mWeek = glGlobal.Team
            ' The page is divided into 84 rows; 1100 high with the same margins leaves 1020 / 84,
            ' about 12.1 per row, enough for the games columns that reach row 80.
            mRowH = iH / 84
            mThisRow = 0
            mFont = 8

            ' A fresh job starts at schedule index 1, so index 0 is never printed; on later pages
            ' mStartGame keeps the value fPrintGames left.
            If mStartGame = 0 Then mStartGame = 1

            ' FontOverRide is on only while this page is being drawn.
            glGlobal.FontOverRide = True

            Dim bDone As Boolean = False
            bDone = fPrintWeeklySummary(e)

            glGlobal.FontOverRide = False

            ' Pages keep coming while fPrintGames finds further archived games of the week past
            ' the current page.
            e.HasMorePages = Not (bDone)

        End Sub
    End Class

End Module
