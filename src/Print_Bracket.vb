' Lays out the season's games as printed pages with two columns of rows, grouped under round
' headings. The print loop raises BeginPrint once, which resets mNextGame, and then raises
' PrintPage for each page. PrintPage recomputes margins, printable width and row height into
' module fields and calls fPrintBracket. fPrintBracket reads those fields, draws one page, and
' leaves mNextGame and mMorePages set for the next call. fShowStandings and fPrintDiv draw
' conference and division standings tables using the same row cursor, mThisRow. fPrintDiv declines
' a division that would not fit, and fShowStandings saves the point to resume from in mStartDiv.
Imports System.Drawing.Printing

Module Print_Bracket

''' <summary>
''' Prints the season's games by round, continuing on further pages when they do not fit.
''' BeginPrint picks the printer and PrintPage sets up the page geometry for the module routines.
''' </summary>
Public Class c_PrintBracket
    Inherits PrintDocument

    Private Sub PrintBracket_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles Me.BeginPrint
        PrinterSettings.PrinterName = glUserOpt.DefaultPrinter
        ' Resets the resume point so that each new print job starts at the first game, because
        ' mNextGame is module state and keeps its value between pages and between jobs.
        mNextGame = 1
    End Sub

    Private Sub PrintBracket_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Me.PrintPage
        Dim PrintHeight As Integer
        Dim RightMargin As Integer
        Dim BottomMargin As Integer
        Dim HMargin As Single, VMargin As Single
        Dim M As Margins

        ' PaperSize is in hundredths of an inch, so letter paper gives a width of 850 and a height
        ' of 1100.
        With DefaultPageSettings.PaperSize
            mPrintWidth = .Width
            PrintHeight = .Height
        End With

        HMargin = DefaultPageSettings.HardMarginX 'Printer Margins
        VMargin = DefaultPageSettings.HardMarginY
        M = DefaultPageSettings.Margins

        ' M is the page settings' own Margins object, so these assignments also change
        ' DefaultPageSettings. Each margin is 40 less the hard margin: a hard margin of 15 gives
        ' 25. When the hard margin is over 40, the margin becomes the hard margin itself.
        M.Left = (40 - HMargin)
        If M.Left < 0 Then M.Left = HMargin
        M.Right = M.Left
        M.Top = (40 - VMargin)
        If M.Top < 0 Then M.Top = VMargin
        M.Bottom = M.Top
        mLMargin = M.Left
        RightMargin = M.Right
        mTMargin = M.Top
        BottomMargin = M.Bottom

        ' The printable size removes both margins and both hard margins. For example, a width of
        ' 850 with margins of 25 and a hard margin of 15 gives 850 - (25 + 25 + 30) = 770.
        mPrintWidth = mPrintWidth - (M.Left + M.Right + HMargin * 2)
        PrintHeight = PrintHeight - (M.Top + M.Bottom + VMargin * 2)

        If mStartConf = 0 Then
            mStartConf = 1
            mStartDiv = 1
        End If

        ' Splits the page into the 76 rows that fPrintBracket checks against; a printable height
        ' of 1020 gives rows of about 13.4.
        mRowH = PrintHeight / 76    'Total Height

        mThisRow = 0
        ' Sets the body font size to 10 points on every page, and fPrintBracket draws the title
        ' two points larger.
        mFont = 10
        Dim OnPage As Boolean = False

        fPrintBracket(e)

        ' A further page is requested when fPrintBracket ran out of rows.
        e.HasMorePages = mMorePages
    End Sub

End Class

''' <summary>
''' Row height in page units, shared by every y position computed below.
''' </summary>
Private mRowH As Single
Private mFont As Integer = 6
Private mPrintWidth As Integer
''' <summary>
''' mThisRow is the row cursor on the current page, counted from the top margin, so a row's y
''' position is mTMargin + mRowH * mThisRow.
''' </summary>
Private mThisRow As Integer, mLMargin As Integer, mTMargin As Integer
Private mWeek As Integer = 1
Private mStartConf As Integer = 0
Private mStartDiv As Integer = 0
''' <summary>
''' Index into glScheduleDB of the first game the next page prints; it is set where a page runs out
''' and reset by BeginPrint.
''' </summary>
Private mNextGame As Integer = 1
''' <summary>
''' Set by fPrintBracket when games remain, and read by PrintPage to request another page.
''' </summary>
Private mMorePages As Boolean = False

''' <summary>
''' Draws one page: a title on row 0, then games from row 2 down the left half of the page and then
''' down the right half.
''' </summary>
Sub fPrintBracket(ByRef e As PrintPageEventArgs)
    Dim str As String, sConf As Integer
    Dim i As Integer, s1 As String, s2 As String, vs_at As String, t As c_ScheduleDB, Col As Integer
    Dim Score As String, Winner As Integer, lastweek As Integer
    Dim Conf As Integer, Div As Integer
    mThisRow = 0
    str = Trim$(glGlobal.Year) & " Games " & fGetStatTitle()
    PrintText(e, str, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont + 2, mRowH)
    mThisRow = mThisRow + 2
    Col = 0
    ' lastweek starts at 0 on each page, so the first game on a page gets its round heading again
    ' if its week is nonzero.
    lastweek = 0
    mMorePages = False
    ' Items run from mNextGame (1 on the first page) to Count - 1, so index 0 is never printed.
    For i = mNextGame To glScheduleDB.Count - 1
        s1 = "" : s2 = "" : vs_at = "at" : Score = "" : Winner = 0
        t = glScheduleDB.Item(i)
        ' Entries where neither team id is above zero are skipped and use no rows. An entry with
        ' only one team prints with the other name left blank.
        If t.t(0) > 0 Or t.t(1) > 0 Then
            If t.t(0) > 0 Then s1 = fGetYearName(t.t(0))
            If t.t(1) > 0 Then s2 = fGetYearName((t.t(1)))
            If t.Neutral = True Then vs_at = "vs"
            ' Only archived games show a score, written as SBQ(0, 0) then SBQ(0, 1), for example
            ' "24 - 17 (OT)".
            If t.Archived = True Then
                If t.SBQ(0, 1) > t.SBQ(0, 0) Then Winner = 1
                Score = t.SBQ(0, 0) & " - " & t.SBQ(0, 1)
                If t.OT = True Then Score = Score & " (OT)"
            End If
            ' Moves to the right column, or to a new page, when the next rows would pass row 76.
            Dim Need As Integer = 1
            ' A new round takes three rows: a blank row, the heading row and the game row.
            If t.Week <> lastweek Then Need = 3
            ' This check runs before any heading is printed, so a heading is never left at the
            ' foot of a column without its first game.
            If mThisRow + Need > 76 Then
                If Col = 0 Then
                    Col = 1
                    mThisRow = 2
                Else
                    ' Saving i rather than i + 1 makes the next page start with the game that did
                    ' not fit.
                    mNextGame = i
                    mMorePages = True
                    Exit Sub
                End If
            End If
            If t.Week = lastweek Then
                'ok
            Else
                lastweek = t.Week
                ' Besides the switch when the left column is full, the right column is taken at
                ' the start of week 2 if the left column is past row 50. The right column
                ' restarts at row 2, under the title.
                If Col = 0 And t.Week = 2 Then
                    If mThisRow > 50 Then
                        Col = 1
                        mThisRow = 2
                    End If
                End If
                ' The round name comes from fGetRound in tournament mode, and otherwise from
                ' Playoff_Round indexed by week.
                Dim NewStr As String = ""
                If glSeasonOpt.Tourney = True Then
                    NewStr = fGetRound(t.Week)
                Else
                    NewStr = Trim$(glSeasonOpt.Playoff_Round(t.Week))
                End If
                mThisRow = mThisRow + 1
                ' The right column starts half the printable width in, which is 385 past the left
                ' margin for a width of 770.
                PrintText(e, NewStr, mLMargin + (Col * mPrintWidth) / 2.0, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
            End If
            PrintText(e, s1 & " " & vs_at & " " & s2, mLMargin + (Col * mPrintWidth) / 2.0, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            ' Scores sit a quarter of the width to the right of the column's start, at 192.5 and
            ' 577.5 for a width of 770.
            PrintText(e, Score, mLMargin + (mPrintWidth / 4.0) + (Col * mPrintWidth) / 2.0, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            mThisRow = mThisRow + 1
        End If
    Next
End Sub

''' <summary>
''' Prints a conference name and then each of its divisions from mStartDiv onward. It returns False
''' as soon as a division does not fit, so the caller can start a new page; that division is saved
''' in mStartDiv and printed first next time.
''' </summary>
Function fShowStandings(ByVal sConf As Integer, ByRef e As PrintPageEventArgs) As Boolean
    Dim i As Integer
    Dim j As Integer
    Dim k As Integer
    Dim str As String
    Dim DidPrint As Boolean
    str = Trim$(glConfDB(sConf).Name)
    PrintText(e, str, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
    mThisRow = mThisRow + 1
    For i = mStartDiv To glDivDB.Count - 1                'i = first team to print (divisions in this conference)
        If glDivDB.Item(i).Conf = sConf Then
            ' DidPrint is reset for every division in the conference, so the blank row added after
            ' the loop depends only on the last division that matched.
            DidPrint = False

            If fPrintDiv(sConf, i, e) = False Then
                mStartDiv = i
                Return False
            End If

            If glGlobal.ShowTB = True Then
                For k = 1 To UBound(glLSM, 2)
                    ' A glLSM column belongs to a division when the first two characters of its
                    ' row-0 code equal the conference number and the last two equal the division
                    ' number. Its row-1 text is printed italic, one point smaller.
                    If Val(Left$(glLSM(0, k), 2)) = sConf And Val(Right$(glLSM(0, k), 2)) = i Then
                        PrintText(e, glLSM(1, k), mLMargin, mTMargin + mRowH * mThisRow, False, True, False, mFont - 1, mRowH)
                        mThisRow = mThisRow + 1
                        DidPrint = True
                    End If
                Next
            End If
        End If
    Next
    If DidPrint = False Then mThisRow = mThisRow + 1
    Return True
End Function


Function fPrintDiv(ByVal sConf As Integer, ByVal sDiv As Integer, ByRef e As PrintPageEventArgs) As Boolean
    Dim str As String, k As Integer, i As Integer
    Dim t As c_TB, s() As String
    Dim Count As Integer = 0
    ' Counts the rows the division needs before printing anything: one per matching team in glLS,
    ' plus, when ShowTB is on, one per matching glLSM entry that fShowStandings prints afterwards.
    For k = 1 To UBound(glLS)
        t = glLS(k)
        If t.Conf = sConf And t.Div = sDiv Then Count += 1
    Next
    If glGlobal.ShowTB = True Then
        For k = 1 To UBound(glLSM, 2)
            If Val(Left$(glLSM(0, k), 2)) = sConf And Val(Right$(glLSM(0, k), 2)) = sDiv Then Count += 1
        Next
    End If
    ' The extra 2 covers the row advance and the shared name-and-heading row. For example, at row
    ' 30 with 7 teams and 2 extra lines, 30 + 9 + 2 = 41 exceeds 40, so nothing is printed.
    If mThisRow + Count + 2 > 40 Then Return False

    mThisRow = mThisRow + 1
    str = Trim$(glDivDB.Item(sDiv).Name)
    PrintText(e, str, mLMargin, mTMargin + mRowH * (mThisRow), True, False, False, mFont, mRowH)

    Dim StartX As Single, EndX As Single
    Dim ColW As Single, ColH As Single
    ' Team names take the first fifth of the width, and the rest is split into twelve columns;
    ' value i aligns on StartX + ColW * i. A width of 770 gives a StartX of 154 and a ColW of
    ' about 51.3.
    StartX = mPrintWidth * 0.2
    ColW = mPrintWidth * 0.8 / 12.0
    ColH = mRowH
    str = "W*L*T*PCT*PF*PA*Home*Road*Conf*Div*Streak"
    If glGlobalOpt.ShowRealStatsSchedule = True Then
        str = "W*L*T*PCT*PF*PA*W*L*T*PF*PA"
    End If
    s = Split(str, "*")
    For i = 0 To UBound(s)
        ' Numeric headings are right-aligned like their values, while record and streak headings
        ' are centred over centred text. In real-stats mode every heading is right-aligned.
        If i < 6 Or str = "W*L*T*PCT*PF*PA*W*L*T*PF*PA" Then
            PrintTextR(e, s(i), mLMargin + StartX + ColW * (i + 1), mTMargin + mRowH * (mThisRow), True, False, False, mFont, mRowH)
        Else
            PrintTextC(e, s(i), mLMargin + StartX + ColW * (i + 1), mTMargin + mRowH * (mThisRow), True, False, False, mFont, mRowH)
        End If
    Next

    mThisRow = mThisRow + 1

    ' glLS is walked from index 1 in its stored order, and each entry's figures come from
    ' glStandingsDB by its ID.
    For k = 1 To UBound(glLS)
        t = glLS(k)
        If t.Conf = sConf And t.Div = sDiv Then

            With glStandingsDB.Item(t.ID)
                str = fGetYearName(.ID)
                PrintText(e, str, mLMargin, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.W, ""), mLMargin + StartX + ColW * 1, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.L, ""), mLMargin + StartX + ColW * 2, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.T, ""), mLMargin + StartX + ColW * 3, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)
                ' The "#.000" format drops the leading zero, so 0.5 prints as .500.
                PrintTextR(e, Format(.Pct, "#.000"), mLMargin + StartX + ColW * 4, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.PF, ""), mLMargin + StartX + ColW * 5, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.PA, ""), mLMargin + StartX + ColW * 6, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)

                If glGlobalOpt.ShowRealStatsSchedule = True Then
                    PrintTextR(e, Format(glTeamDB(.ID).StatsO(37), ""), mLMargin + StartX + ColW * 7, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)
                    PrintTextR(e, Format(glTeamDB(.ID).StatsO(38), ""), mLMargin + StartX + ColW * 8, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)
                    PrintTextR(e, Format(glTeamDB(.ID).StatsO(39), ""), mLMargin + StartX + ColW * 9, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)

                    PrintTextR(e, Format(glTeamDB(.ID).StatsO(0), ""), mLMargin + StartX + ColW * 10, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)
                    PrintTextR(e, Format(glTeamDB(.ID).StatsO(1), ""), mLMargin + StartX + ColW * 11, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)
                End If
                If glGlobalOpt.ShowRealStatsSchedule = False Then
                    ' A tie count appears only when it is above zero: 5 wins and 3 losses print as
                    ' 5-3, and one tie more prints as 5-3-1.
                    str = Format(.HW, "") & "-" & Format(.HL, "")
                    If .HT > 0 Then str = str & "-" & Format(.HT, "")
                    PrintTextC(e, str, mLMargin + StartX + ColW * 7, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)

                    str = Format(.RW, "") & "-" & Format(.RL, "")
                    If .RT > 0 Then str = str & "-" & Format(.RT, "")
                    PrintTextC(e, str, mLMargin + StartX + ColW * 8, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)

                    str = Format(.CW(1), "") & "-" & Format(.cl(1), "")
                    If .CT(1) > 0 Then str = str & "-" & Format(.CT(1), "")
                    PrintTextC(e, str, mLMargin + StartX + ColW * 9, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)

                    str = Format(.dw, "") & "-" & Format(.DL, "")
                    If .DT > 0 Then str = str & "-" & Format(.DT, "")
                    PrintTextC(e, str, mLMargin + StartX + ColW * 10, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)

                    ' A negative streak is a losing run, so -3 prints as Lost 3, and zero prints
                    ' as a dash.
                    If .Streak < 0 Then str = "Lost " & Format(0 - .Streak, "") Else If .Streak = 0 Then str = "-" Else str = "Won " & Format(.Streak, "")
                    PrintTextC(e, str, mLMargin + StartX + ColW * 11, mTMargin + mRowH * (mThisRow), False, False, False, mFont, mRowH)
                End If

                mThisRow = mThisRow + 1

            End With
        End If
    Next
    Return True
End Function


End Module
