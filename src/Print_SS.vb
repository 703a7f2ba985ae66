''' <summary>
''' Prints a one-page season summary by drawing text straight onto a PrintDocument page. The class's
''' BeginPrint handler picks the printer, and its PrintPage handler computes the margins, the
''' printable width and a row height of one seventy-fourth of the printable height, then calls
''' PrintSS. PrintSS prints a title. It then prints either the selected team's schedule and team
''' statistics, or a league-wide block: the playoff schedule, the college poll or the standings.
''' After that it prints a series of player stat reports, and for each one it fills glReport before
''' GetSSReport and then PrintSSTeamPlRepDB. Every routine shares the module fields for margins,
''' width, row height and the running row counter mThisRow. Each places text at the left margin plus
''' a fraction of the printable width, and at the top margin plus mThisRow times the row height,
''' advancing mThisRow as it goes.
''' </summary>
Module Print_SS

    ''' <summary>
    ''' PrintDocument subclass whose PrintPage handler writes the module's layout fields, so the
    ''' module routines only give sensible positions when called from inside that handler.
    ''' </summary>
    Public Class c_PrintSS
        Inherits Drawing.Printing.PrintDocument

        Private Sub PrintBoxscore_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles MyBase.BeginPrint
            ' The printer comes from the user options when the job starts, before any page is
            ' generated.
            PrinterSettings.PrinterName = glUserOpt.DefaultPrinter
        End Sub

        Private Sub PrintBoxscore_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles MyBase.PrintPage
            'Get the print page defaults
            Dim mPrintHeight As Integer
            ' The full paper size is read first; the width goes straight into the module field and
            ' is reduced to the printable width further down.
            With DefaultPageSettings.PaperSize
                mPrintWidth = .Width
                mPrintHeight = .Height
            End With

            Dim HardMarginX As Single = DefaultPageSettings.HardMarginX
            Dim HardMarginY As Single = DefaultPageSettings.HardMarginY
            With DefaultPageSettings.Margins
                ' Aims for a margin of 40 from the paper edge by subtracting the hard margin; if
                ' the hard margin is over 40 the result is negative, and the hard margin itself is
                ' used instead (hard margin 50 gives -10, then 50).
                .Left = 40 - HardMarginX
                If .Left < 0 Then .Left = HardMarginX
                .Right = .Left
                .Top = 40 - HardMarginY
                If .Top < 0 Then .Top = HardMarginY
                .Bottom = .Top
                mLMargin = .Left
                Dim mRMargin As Integer = .Right
                mTMargin = .Top
                Dim mBMargin As Integer = .Bottom
                ' Printable width removes both margins and the hard margin on each side; e.g.
                ' width 850, hard margin 25, margins 15 gives 850 - (30 + 50) = 770.
                mPrintWidth = mPrintWidth - (.Left + .Right + HardMarginX * 2)
                mPrintHeight = mPrintHeight - (.Top + .Bottom + HardMarginY * 2)
            End With

            glGlobal.FontOverRide = False 'Font changeable

            'Calculate the row to start printing at 
            mRowH = mPrintHeight / 74

            ' Row counting restarts at the top for each page; with the row height above, a
            ' printable height of 1020 gives rows of about 13.8 units, 74 to the page.
            mThisRow = 0

            Dim Standard_Layout As Boolean = False

            ' PrintSS draws the whole summary from the fields set above, so the summary is always
            ' exactly one page, as the next line reports.
            PrintSS(e)

            e.HasMorePages = False
        End Sub
    End Class


    ''' <summary>
    ''' Base font size; the page title uses this plus 3.
    ''' </summary>
    Dim mFont As Integer = 8
    Dim mTeam As Integer = 0

    ''' <summary>
    ''' Row height and printable width are recomputed by PrintPage for every page and read by every
    ''' drawing routine.
    ''' </summary>
    Dim mRowH As Single, mPrintWidth As Integer
    ''' <summary>
    ''' Running row index; a line's vertical position is mTMargin + mRowH * mThisRow, so adding 1
    ''' moves one line down and adding 2 leaves a blank line.
    ''' </summary>
    Dim mThisRow As Integer
    Dim mLMargin As Integer, mTMargin As Integer

    ''' <summary>
    ''' Builds the page: a title row, a left-hand block chosen by whether a team is selected, then
    ''' ten player reports that are arranged in two columns to the right of that block.
    ''' </summary>
    Public Sub PrintSS(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim sText As String = ""
        If glGlobal.Team > 0 Then
            sText = fGetYearName(glGlobal.Team) & " Season Summary " & HTML_SS.fGetStatTitle()
        Else
            sText = "Season Summary"
        End If
        ' The title is right-aligned against the right edge of the printable area and the year
        ' left-aligned on the same row, both three points larger than body text.
        PrintTextR(e, sText, mLMargin + mPrintWidth, mTMargin + mRowH * mThisRow, True, False, False, mFont + 3, mRowH)
        PrintText(e, glGlobal.Year, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont + 3, mRowH)
        mThisRow = mThisRow + 2


        ' With a team selected, its own schedule and team totals fill the left side; otherwise the
        ' league block is chosen in order: full playoff schedule, then college poll, then
        ' standings.
        If glGlobal.Team > 0 Then
            PrintSSSchedule(e, False)
            PrintSSTStats(e)
        Else
            If glSeasonOpt.Playoff Then
                PrintSSSchedule(e, True)
            ElseIf glUserOpt.College And glSeasonOpt.CollegePoll Then
                PrintSSWeekPoll(e, 0, True)
            Else
                PrintSSStandings(e)
            End If
        End If

        ' The player reports start at row 2 whatever the left block used, because they are drawn
        ' from 0.28 of the width rightward and sit beside it rather than below it.
        mThisRow = 2
        'Get the report for Passing
        glReport = New c_Report
        ' Each report follows the same sequence: a new c_Report whose ID picks the glRepSSP entry
        ' (title, headers, stat fields, formats), whose Filter is the team (0 for league-wide),
        ' and whose sort comes from that entry. GetSSReport is then called, and PrintSSTeamPlRepDB
        ' reads its sorted result from glSortNo.
        glReport.ID = 1 : glReport.Filter = glGlobal.Team : glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()
        PrintSSTeamPlRepDB(e)
        mThisRow = mThisRow + 1

        ' Remembers the row where the first column continues, so the second column of reports can
        ' start level with the receiving report.
        Dim StartCol As Integer = mThisRow
        'Get the report for Receiving
        glReport = New c_Report
        glReport.ID = 4 : glReport.Filter = glGlobal.Team : glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()
        PrintSSTeamPlRepDB(e)
        mThisRow = mThisRow + 1

        'Get the report for Rushing
        glReport = New c_Report
        glReport.ID = 2 : glReport.Filter = glGlobal.Team : glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()
        PrintSSTeamPlRepDB(e)
        mThisRow = mThisRow + 1

        'Get the report for Kick Returns
        glReport = New c_Report
        glReport.ID = 3 : glReport.Filter = glGlobal.Team : glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()
        PrintSSTeamPlRepDB(e)
        mThisRow = mThisRow + 1

        'Get the report for Defense
        glReport = New c_Report
        ' Defense ends the first column; no blank row follows because the row counter is reset
        ' next.
        glReport.ID = 6 : glReport.Filter = glGlobal.Team : glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()
        PrintSSTeamPlRepDB(e)

        'Get the report for Punting
        mThisRow = StartCol
        ' Back to the saved row; reports 5, 7, 8, 9 and 10 are shifted right by 0.37 of the width
        ' inside PrintSSTeamPlRepDB, so they form the second column.
        glReport = New c_Report
        glReport.ID = 5 : glReport.Filter = glGlobal.Team : glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()
        PrintSSTeamPlRepDB(e)
        mThisRow = mThisRow + 1

        'Get the report for Field Goal
        glReport = New c_Report
        glReport.ID = 8 : glReport.Filter = glGlobal.Team : glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()
        PrintSSTeamPlRepDB(e)
        mThisRow = mThisRow + 1

        'Get the report for Team/QB
        glReport = New c_Report
        glReport.ID = 10 : glReport.Filter = glGlobal.Team : glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()
        PrintSSTeamPlRepDB(e)
        mThisRow = mThisRow + 1

        'Get the report for Fumbles
        glReport = New c_Report
        glReport.ID = 9 : glReport.Filter = glGlobal.Team : glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()
        PrintSSTeamPlRepDB(e)
        mThisRow = mThisRow + 1

        'Get the report for Sacks
        glReport = New c_Report
        glReport.ID = 7 : glReport.Filter = glGlobal.Team : glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()
        PrintSSTeamPlRepDB(e)
    End Sub

    ''' <summary>
    ''' Prints a ranked list of up to 40 teams with wins, losses and a poll value, reading the rank
    ''' order from glPoll and the values from glCollPoll.
    ''' </summary>
    Sub PrintSSWeekPoll(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal sWeek As Integer, Optional ByVal sReset As Boolean = False)

        '40 Team poll

        Dim I As Integer, A As String
        Dim NoDisp As Integer


        'PollP Dimension: FT, # Wk (1-20)
        'Used to calculate polls -- which teams have high average ranking
        'Column 0 holds average, total computed prior to end of season, it's own
        'column is not used for anything
        'Rows: 1 - # of Teams, holds current rank of team
        'Columns: 0 - # of weeks (1-20)

        Dim PollP(glSeasonOpt.FreeTeams, 20) As Single
        Dim PollV(glSeasonOpt.FreeTeams) As Integer

        '40 Team poll
        PrintText(e, "Top 40 Rankings", mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        mThisRow = mThisRow + 2

        ' Header labels are right-aligned at the same width fractions (0.01, 0.17, 0.2, 0.25) used
        ' for the data cells below, so the columns line up.
        PrintTextR(e, "#", mLMargin + mPrintWidth * 0.01, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        PrintTextR(e, "W", mLMargin + mPrintWidth * 0.17, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        PrintTextR(e, "L", mLMargin + mPrintWidth * 0.2, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        PrintTextR(e, "PTS", mLMargin + mPrintWidth * 0.25, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        mThisRow = mThisRow + 1

        '40 Team poll
        NoDisp = 40
        ' The list length is capped at the upper bound of glCollPoll; with a bound of 25 only
        ' ranks 1 to 25 are read.
        If UBound(glCollPoll) < 40 Then NoDisp = UBound(glCollPoll)
        For I = 1 To NoDisp
            ' glPoll(I) gives the team at rank I. A team whose column-0 value is not positive is
            ' skipped without using a row, but the printed rank is still I, so numbering can have
            ' gaps.
            If glCollPoll(glPoll(I), 0) > 0 Then
                Dim DB As c_StandingsDB : DB = glStandingsDB(glPoll(I))
                A = fGetYearName(DB.id)

                PrintTextR(e, Format(I, ""), mLMargin + mPrintWidth * 0.01, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintText(e, A, mLMargin + mPrintWidth * 0.02, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                PrintTextR(e, Format(DB.W, ""), mLMargin + mPrintWidth * 0.17, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(DB.L, ""), mLMargin + mPrintWidth * 0.2, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                ' The poll value is scaled by 1000 and printed with no decimals; e.g. 0.875 prints
                ' as 875.
                PrintTextR(e, Format(glCollPoll(glPoll(I), 0) * 1000, "####"), mLMargin + mPrintWidth * 0.25, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                mThisRow = mThisRow + 1
                DB = Nothing
            End If
        Next I


    End Sub


    ''' <summary>
    ''' Prints the report selected by glReport: a title, one header label per stat column, up to N
    ''' sorted player rows and, when a team is selected, a team row and an opponents row built from
    ''' team totals.
    ''' </summary>
    Sub PrintSSTeamPlRepDB(ByRef e As System.Drawing.Printing.PrintPageEventArgs)

        Dim I, B As Integer, D As Integer, N As Integer
        Dim P() As String, DBRep As Long
        Dim II, L, SC As Integer, V As Single, G As Integer, PrefixSpace As String = ""
        'Used to determine how much to the right the stats should be printed
        Dim StartW As Single = mPrintWidth * 0.28, CellW As Single = 0
        Dim LineName As String, PrintGroup As Boolean = False
        Dim TempName As String, LenG As Single = mPrintWidth * 0.12
        Dim Title As String = ""

        Select Case glReport.ID
            Case 5, 7, 8, 9, 10
                ' These reports form the second column: the names get a two-space indent and
                ' everything moves right by 0.37 of the width.
                PrefixSpace = "  "
                StartW = StartW + mPrintWidth * 0.37
        End Select
        Select Case glReport.ID
            Case 1 'Player Passing
                ' CellW shares the remaining width among the columns. For passing, with width 770,
                ' that is (770 - 215.6 - 92.4) / 10 = 46.2. First-column reports with fewer
                ' columns also subtract 0.37 of the width so they end before the second column
                ' starts; e.g. (770 - 284.9 - 215.6 - 92.4) / 5 = 35.42.
                CellW = (mPrintWidth - StartW - LenG) / 10
            Case 2, 3, 6 'Rushing, Kick Returns, Defense
                CellW = (mPrintWidth - mPrintWidth * 0.37 - StartW - LenG) / 5
            Case 4 'Player Receiving
                CellW = (mPrintWidth - mPrintWidth * 0.37 - StartW - LenG) / 7
            Case 5, 7, 8, 9 'Punt, Fumbles, Field Goal
                CellW = (mPrintWidth - StartW - LenG) / 5
            Case 10
                CellW = (mPrintWidth - StartW - LenG) / 6
        End Select

        PrintText(e, PrefixSpace & UCase(glRepSSP(glReport.ID).Title), mLMargin + StartW, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

        ' Header labels are separated by "*", and there must be at least one per stat column. The
        ' column count is the length of the Stats string divided by 3, because each column is a
        ' three-digit field number.
        P = Split(glRepSSP(glReport.ID).Header(1), "*")
        For G = 1 To Len(glRepSSP(glReport.ID).Stats) / 3
            PrintTextR(e, P(G - 1), mLMargin + StartW + LenG + CellW * G, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        Next
        mThisRow = mThisRow + 1

        ' All sorted entries are considered for one team; league-wide only the first 10, and never
        ' more than glSortNo holds. Counting starts at 1.
        N = UBound(glSortNo)
        If glGlobal.Team = 0 Then N = 10
        If N > UBound(glSortNo) Then N = UBound(glSortNo)

        TempName = ""
        For II = 1 To N
            D = glSortNo(II)
            ' In team mode, entries whose Data(1) is not the selected team are skipped and take no
            ' row, though they still count toward N.
            If glPStats(D).Data(1) = glGlobal.Team Or glGlobal.Team = 0 Then

                If glGlobal.Team > 0 Then
                    ' In college mode, the entry whose Data(0) equals the team's franchise value
                    ' is labelled TEAM instead of a player name.
                    If glPStats(D).Data(0) = glTeamDB(glGlobal.Team).Franchise And glUserOpt.College Then
                        TempName = "TEAM"
                    Else
                        TempName = Trim$(glUIDDB(glPStats(D).Data(0)).Name) & fGetPYear(glPStats(D).Data(0), False)
                    End If
                Else
                    TempName = Trim$(glUIDDB(glPStats(D).Data(0)).Name) & fGetPYear(glPStats(D).Data(0), False)
                End If

                'Next check if duplicate assign # for keeping on same project
                If glGlobal.Team = 0 Then
                    ' League-wide rows append the fGetTeamP text in parentheses. CountChar is the
                    ' number of hyphens plus 1: with no hyphen the text is shown as is, with one
                    ' hyphen "(2TM)" is shown instead, and with two or more nothing is appended.
                    Dim TName As String = " (" & fGetTeamP(glPStats(D).Data(0)) & ")"
                    Dim CountChar As Integer = 1
                    For G = 1 To Len(TName)
                        If Mid(TName, G, 1) = "-" Then
                            CountChar = CountChar + 1
                        End If
                    Next
                    Select Case CountChar
                        Case 1
                            TempName = TempName & TName
                        Case 2
                            TempName = TempName & " (" & Format(CountChar, "") & "TM)"
                    End Select
                End If

                PrintText(e, PrefixSpace & TempName, mLMargin + StartW, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                For G = 1 To Len(glRepSSP(glReport.ID).Stats) / 3
                    ' Column G takes characters 3G-2 to 3G of Stats as the field index and digit G
                    ' of DP as the format; e.g. Stats "012045" gives field 45 for column 2.
                    L = Val(Mid$(glRepSSP(glReport.ID).Stats, 1 + (G - 1) * 3, 3))
                    SC = Val(Mid$(glRepSSP(glReport.ID).DP, G, 1))
                    V = glPStats(D).Data(L)

                    ' Format 0 prints an integer with separators and 1 prints one decimal. Format
                    ' 5 prints a ratio times 100 with one decimal (0.625 prints 62.5). Formats 2,
                    ' 3 and 4 print "value/other", where the other value is the field at L-1, L+1
                    ' or L-5.
                    Select Case SC
                        Case 1
                            TempName = Format(V, "#,###,###0.0")
                        Case 5
                            TempName = Format(V * 100, "#,###,###0.0")
                        Case 0
                            TempName = Format(V, "#,###,###0")
                        Case 2
                            TempName = Format(V, "#,###,###0") & "/" & Format(glPStats(D).Data(L - 1), "#,###,###0")
                        Case 3
                            TempName = Format(V, "#,###,###0") & "/" & Format(glPStats(D).Data(L + 1), "#,###,###0")
                        Case 4
                            TempName = Format(V, "#,###,###0") & "/" & Format(glPStats(D).Data(L - 5), "#,###,###0")
                    End Select

                    PrintTextR(e, TempName, mLMargin + StartW + LenG + CellW * G, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                Next
                mThisRow = mThisRow + 1
            End If
        Next II


        ' The team totals use the TStats field list instead of Stats. The first row reads
        ' glTStatsO under the team nickname, and the second reads glTStatsD under "Opponents".
        If glGlobal.Team > 0 Then
            PrintGroup = False
            For II = 1 To 2
                Select Case II
                    Case 1
                        PrintGroup = True
                        PrintText(e, PrefixSpace & Trim$(glTeamDB(glGlobal.Team).Nickname), mLMargin + StartW, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    Case 2
                        PrintText(e, PrefixSpace & "Opponents", mLMargin + StartW, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                End Select
                For G = 1 To Len(glRepSSP(glReport.ID).Stats) / 3
                    L = Val(Mid$(glRepSSP(glReport.ID).TStats, 1 + (G - 1) * 3, 3))
                    SC = Val(Mid$(glRepSSP(glReport.ID).DP, G, 1))
                    ' DBRep picks up the companion field for formats 2 to 4 using the same offsets
                    ' as the player rows, so the team rows match the player columns.
                    If II = 1 Then 'Offense
                        V = glTStatsO(L, glGlobal.Team)
                        Select Case SC
                            Case 2
                                DBRep = glTStatsO(L - 1, glGlobal.Team)
                            Case 3
                                DBRep = glTStatsO(L + 1, glGlobal.Team)
                            Case 4
                                DBRep = glTStatsO(L - 5, glGlobal.Team)
                        End Select
                    Else 'Defense
                        V = glTStatsD(L, glGlobal.Team)
                        Select Case SC
                            Case 2
                                DBRep = glTStatsD(L - 1, glGlobal.Team)
                            Case 3
                                DBRep = glTStatsD(L + 1, glGlobal.Team)
                            Case 4
                                DBRep = glTStatsD(L - 5, glGlobal.Team)
                        End Select
                    End If
                    Select Case SC
                        Case 1
                            TempName = Format(V, "#,###,###0.0")
                        Case 0
                            TempName = Format(V, "#,###,###0")
                        Case 2, 3, 4
                            TempName = Format(V, "#,###,###0") & "/" & Format(DBRep, "#,###,###0")
                        Case 5
                            TempName = Format(V * 100, "#,###,###0.0")
                    End Select
                    PrintTextR(e, TempName, mLMargin + StartW + LenG + CellW * G, mTMargin + mRowH * mThisRow, PrintGroup, False, False, mFont, mRowH)
                Next 'G
                mThisRow = mThisRow + 1
            Next II
        End If

    End Sub

    ''' <summary>
    ''' Prints conferences, then their divisions, then the teams in each division with W, L, T and
    ''' percentage columns, all on the left side of the page.
    ''' </summary>
    Sub PrintSSStandings(ByRef e As System.Drawing.Printing.PrintPageEventArgs)

        'Had to limit the size of the list
        If glTeamDB.Count - 1 + (glDivDB.Count - 1) * 2 > 60 Then Exit Sub

        ' The check above skips the whole block when teams plus two rows per division exceed 60;
        ' e.g. 32 teams and 8 divisions give 31 + 14 = 45 and print.
        PrintText(e, "Standings", mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        mThisRow = mThisRow + 2

        Dim C, D, G, I As Integer
        Dim A As String

        ' These collections are walked from index 1, so slot 0 is never printed.
        For C = 1 To glConfDB.Count - 1
            A = Trim(glConfDB(C).Name)
            PrintText(e, A, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
            mThisRow = mThisRow + 2

            For G = 1 To glDivDB.Count - 1
                ' A division prints under the conference whose index matches its Conf value.
                If glDivDB(G).Conf = C Then

                    A = Trim(glDivDB(G).sName)
                    PrintText(e, A, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

                    PrintTextR(e, "W", mLMargin + mPrintWidth * 0.15, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    PrintTextR(e, "L", mLMargin + mPrintWidth * 0.17, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    PrintTextR(e, "T", mLMargin + mPrintWidth * 0.19, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    PrintTextR(e, "PCT", mLMargin + mPrintWidth * 0.23, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    mThisRow = mThisRow + 1

                    ' glLS is scanned once per division, and matching teams print in glLS order;
                    ' the W/L/T/PCT values come from glStandingsDB.
                    For I = 1 To glLS.Count - 1
                        If glLS(I).Conf = C And glLS(I).Div = G Then
                            Dim DB As c_StandingsDB : DB = glStandingsDB(glLS(I).id)
                            PrintText(e, fGetYearName(DB.id), mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                            PrintTextR(e, Format(DB.W, ""), mLMargin + mPrintWidth * 0.15, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            PrintTextR(e, Format(DB.L, ""), mLMargin + mPrintWidth * 0.17, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            PrintTextR(e, Format(DB.t, ""), mLMargin + mPrintWidth * 0.19, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            ' The percentage prints with three decimals and no leading zero below
                            ' 1: 0.75 prints .750 and 1 prints 1.000.
                            PrintTextR(e, Format(DB.Pct, "#.000"), mLMargin + mPrintWidth * 0.23, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            mThisRow = mThisRow + 1
                            DB = Nothing
                        End If
                    Next
                    ' A blank row separates one division from the next.
                    mThisRow = mThisRow + 1
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Prints a two-column table of team and opponent totals, driven by the fixed-width rows of
    ''' glTables.TSRepTeam.
    ''' </summary>
    Sub PrintSSTStats(ByRef e As System.Drawing.Printing.PrintPageEventArgs)

        mThisRow = mThisRow + 1 '21
        PrintText(e, "Team Statistics", mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        mThisRow = mThisRow + 1 '22
        PrintTextR(e, Trim$(glTeamDB(glGlobal.Team).Nickname), mLMargin + mPrintWidth * 0.2, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        PrintTextR(e, "OPP", mLMargin + mPrintWidth * 0.26, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

        ' Outside the playoffs, a team with no games gets only the headings above and no stat
        ' rows.
        If Not glSeasonOpt.Playoff Then If glStandingsDB(glGlobal.Team).Games = 0 Then Exit Sub

        Dim Name, SName As String, Z, Divisor, Offset, Comp, StatNo As Integer
        Dim V, VO2 As Single
        Dim j, Disp, II As Integer
        ' Each TSRepTeam row is fixed width. Characters 1-30 hold the label, 31-33 the stat field,
        ' 34-36 the companion field, 37 the display flag, 38 the format digit (read into Offset)
        ' and 39 the companion format digit (read into Divisor).
        For Z = 1 To UBound(glTables.TSRepTeam)
            'POffen -- Pstats:DataArray
            'Display Name
            'Data Source -- Offense/Defense
            'Decimals - Numeric/Percent
            'Divisior -- Pstats - Divisor/2nd Column for Comp % Stats w/Att#
            'Comp % Stats on TStats/Opp
            Name = Trim$(Left$(glTables.TSRepTeam(Z), 30))
            Disp = Val(Mid$(glTables.TSRepTeam(Z), 37, 1))
            Offset = Val(Mid$(glTables.TSRepTeam(Z), 38, 1))
            Divisor = Val(Mid$(glTables.TSRepTeam(Z), 39, 1))
            StatNo = Val((Mid$(glTables.TSRepTeam(Z), 31, 3)))
            Comp = Val(Mid$(glTables.TSRepTeam(Z), 34, 3))
            ' A display flag of 0 indents the label two spaces.
            If Disp = 0 Then Name = "  " & Name
            mThisRow = mThisRow + 1
            PrintText(e, Name, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            ' Pass 0 reads glTStatsO into the column at 0.2 of the width, and pass 1 reads
            ' glTStatsD into the column at 0.26.
            For j = 0 To 1
                If j = 0 Then
                    V = glTStatsO(StatNo, glGlobal.Team)
                    VO2 = glTStatsO(Comp, glGlobal.Team)
                Else
                    V = glTStatsD(StatNo, glGlobal.Team)
                    VO2 = glTStatsD(Comp, glGlobal.Team)
                End If
                ' Field 119 is split by 60 into a whole part and a two-digit remainder; e.g. 1865
                ' prints 31:05.
                If StatNo = 119 Then
                    Name = Format(Int(V / 60), "#0")
                    Name = Name & ":" & Format(V - Int(V / 60) * 60, "00")
                Else
                    ' Format 1 prints one decimal (25.3 prints "25.3"); format 2 is a ratio printed
                    ' times 100.
                    If Offset = 1 Then
                        Name = Format(V, "##0.0")
                    ElseIf Offset = 2 Then
                        Name = Format(V * 100, "##0.0")
                    Else
                        Name = Format(V, "")
                    End If
                    ' A nonzero companion field adds "-" and its value, shown with one decimal when the
                    ' divisor digit is 1.
                    If Comp > 0 Then
                        If Divisor = 1 Then
                            Name = Name & "-" & Format(VO2, "##0.0")
                        Else
                            Name = Name & "-" & Format(VO2, "")
                        End If
                    End If
                End If
                PrintTextR(e, Name, mLMargin + mPrintWidth * (0.2 + j * 0.06), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            Next
        Next Z
    End Sub

    ''' <summary>
    ''' Prints games from glScheduleDB. With sFull false only the selected team's games print, from
    ''' that team's side; with it true every game prints with both teams.
    ''' </summary>
    Sub PrintSSSchedule(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal sFull As Boolean)

        Dim G As Integer, I As Integer, N As Integer
        Dim D As Integer, U As Integer, II As Integer = 1, PrintStatW As Single = 0
        Dim PrintStat As String = ""
        Dim LastWeek As Integer

        'Chop off the top if tourney
        If glSeasonOpt.Tourney Then
            ' For a tournament with more than 66 games, LastWeek is the week of the game 66 places
            ' from the end, and printing starts at the first game in a later week. With 100 games
            ' that is the week of game 34, so at most 66 games print.
            If glScheduleDB.Count - 1 > 66 Then
                LastWeek = glScheduleDB(glScheduleDB.Count - 1 - 66).Week
                For D = 1 To glScheduleDB.Count - 1
                    If glScheduleDB(D).Week > LastWeek Then
                        II = D
                        Exit For
                    End If
                Next
            End If
        ElseIf glSeasonOpt.Playoff Then
            ' In playoffs without a tournament, printing starts at the first game in or after
            ' StartWeek; if none qualifies it starts at game 1.
            For D = 1 To glScheduleDB.Count - 1
                If glScheduleDB(D).Week >= glSeasonOpt.StartWeek Then
                    II = D : Exit For
                End If
            Next
        End If

        With glScheduleDB

            ' Regular season only: a record line such as "Record (10-6)", with "-1" added when
            ' there are ties, followed by the Wk/Result/Opponent header row.
            If Not glSeasonOpt.Playoff Then
                PrintStat = "Record " & "(" & Format$(glStandingsDB(glGlobal.Team).W, "") & "-" & Format$(glStandingsDB(glGlobal.Team).L, "")
                If glStandingsDB(glGlobal.Team).t > 0 Then
                    PrintStat = PrintStat & "-" & Format$(glStandingsDB(glGlobal.Team).t, "")
                End If

                PrintStat = PrintStat & ")"
                PrintText(e, PrintStat, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                mThisRow = mThisRow + 1

                PrintTextC(e, "Wk", mLMargin + mPrintWidth * 0.01, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                PrintText(e, "Result", mLMargin + mPrintWidth * 0.04, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                PrintText(e, "Opponent", mLMargin + mPrintWidth * 0.13, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
            End If


            Dim RC As Integer
            Dim AA, BB, CC As String
            Dim B1, B2 As Integer

            LastWeek = 0
            For D = II To glScheduleDB.Count - 1
                ' A game is listed when the selected team plays in it or sFull is set, and only
                ' when at least one team slot is filled.
                If ((.Item(D).t(0) = glGlobal.Team Or .Item(D).t(1) = glGlobal.Team Or (sFull)) And (.Item(D).t(0) > 0 Or .Item(D).t(1) > 0)) Then


                    With .Item(D)
                        ' RC indexes "WLT": it starts as a loss, becomes a tie when the two scores
                        ' are equal, and becomes a win below when the perspective side scores
                        ' more.
                        RC = 2 : If .SBQ(0, 0) = .SBQ(0, 1) Then RC = 3 'Tie (if both teams forfeit don't show both teams as won)


                        ' When the selected team is t(0), or for the full listing, the first score
                        ' is its own and t(1) is the opponent, shown as "at" except in playoff
                        ' week 5, which shows "vs". Otherwise the scores are swapped and t(0) is
                        ' shown as "vs".
                        If .t(0) = glGlobal.Team Or sFull Then
                            AA = Format$(.SBQ(0, 0), "") : BB = Format$(.SBQ(0, 1), "")
                            If .SBQ(0, 0) > .SBQ(0, 1) Then RC = 1 'Win
                            If .Week = 5 And glSeasonOpt.Playoff Then
                                If .t(1) = 0 Then
                                    CC = "vs N/A"
                                Else
                                    CC = "vs " & Trim$(glTeamDB(.t(1)).AKA)
                                End If
                            Else
                                If .t(1) = 0 Then
                                    CC = "vs N/A"
                                Else
                                    CC = "at " & Trim$(glTeamDB(.t(1)).AKA)
                                End If
                            End If
                        Else
                            AA = Format$(.SBQ(0, 1), "") : BB = Format$(.SBQ(0, 0), "")
                            If .SBQ(0, 1) > .SBQ(0, 0) Then RC = 1 'Win
                            If .t(0) = 0 Then
                                CC = "vs N/A"
                            Else
                                CC = "vs " & Trim$(glTeamDB(.t(0)).AKA)
                            End If
                        End If


                        ' In team mode every playoff game gets its round heading. In full mode a
                        ' heading prints only when the week differs from N, the last week that got
                        ' one. A blank row precedes every heading except the first; names come
                        ' from fGetRound for tournaments, otherwise from Playoff_Round.
                        If glSeasonOpt.Playoff Then
                            If Not sFull Or (sFull And Not (N = .Week)) Then

                                If glSeasonOpt.Tourney Then
                                    PrintStat = fGetRound(.Week)
                                Else
                                    PrintStat = Trim$(glSeasonOpt.Playoff_Round(.Week))
                                End If
                                If N <> 0 Then
                                    mThisRow = mThisRow + 1
                                End If
                                PrintText(e, PrintStat, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                                mThisRow = mThisRow + 1
                                N = .Week
                            End If
                            If Not sFull Then
                                PrintText(e, CC, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                                If .Archived Then
                                    PrintStat = Mid$("WLT", RC, 1)
                                    PrintStat = PrintStat & " " & Format$(AA, "") & "-" & Format$(BB, "")
                                    If .OT Then PrintStat = PrintStat & " OT"
                                    PrintText(e, PrintStat, mLMargin + mPrintWidth * 0.18, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                                End If
                            Else
                                ' Full playoff rows show t(0) at the left, "vs" or "at" centred at
                                ' 0.11 depending on whether the last heading week is 5, t(1) at
                                ' 0.12, and the score right-aligned at 0.27 once the game is
                                ' archived.
                                If .t(0) > 0 Then PrintText(e, fGetYearName(.t(0)), mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                                If N = 5 Then
                                    PrintTextC(e, "vs", mLMargin + mPrintWidth * 0.11, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                                Else
                                    PrintTextC(e, "at", mLMargin + mPrintWidth * 0.11, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                                End If
                                If .t(1) > 0 Then PrintText(e, fGetYearName(.t(1)), mLMargin + mPrintWidth * 0.12, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                                If .Archived Then
                                    PrintStat = Format$(.SBQ(0, 0), "") & "-" & Format$(.SBQ(0, 1), "")
                                    If .OT Then
                                        PrintStat = PrintStat & " OT"
                                        PrintTextR(e, PrintStat, mLMargin + mPrintWidth * 0.27, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                                    End If

                                    PrintTextR(e, PrintStat, mLMargin + mPrintWidth * 0.27, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                                End If
                            End If
                        Else
                            ' Regular-season rows use the header's columns: week centred at 0.01,
                            ' result at 0.04, opponent at 0.13. The result appears only for
                            ' archived games, e.g. "W 24-17 OT".
                            PrintTextC(e, Format(.Week, ""), mLMargin + mPrintWidth * 0.01, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            PrintText(e, CC, mLMargin + mPrintWidth * 0.13, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            If .Archived Then
                                PrintStat = Mid$("WLT", RC, 1)
                                PrintStat = PrintStat & " " & Format$(AA, "") & "-" & Format$(BB, "")
                                If .OT Then PrintStat = PrintStat & " OT"
                                PrintText(e, PrintStat, mLMargin + mPrintWidth * 0.04, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            End If
                        End If
                        ' Each listed game uses one row, whichever layout printed it.
                        mThisRow = mThisRow + 1
                    End With
                End If
            Next

        End With
    End Sub
End Module
