''' <summary>
''' Prints a newspaper-style boxscore for the game held in glGA(glGlobal.RTSGame), on one page or on
''' two. A PrintDocument subclass handles each PrintPage event: it computes the margins, the
''' printable width and an 80-row grid into module fields, then calls PrintNewsPaper. PrintNewsPaper
''' draws the header and weather, then on the first pass the write-up, unavailable players, MVP,
''' line score, scoring plays and team statistics, followed by individual rushing, passing and
''' receiving lines. Every drawing sub positions text at mTMargin + mRowH * mThisRow and advances
''' mThisRow itself, so the order of calls fixes the vertical layout. mStart carries state between
''' pages, so the individual statistics can move to a second page.
''' </summary>
Module Print_BoxscoreSummary
    ''' <summary>
    ''' Page layout shared by PrintPage and every drawing sub below. mRowH is one row's height and
    ''' mPrintWidth is the width left inside the margins, both in the PaperSize units of hundredths
    ''' of an inch.
    ''' </summary>
    Private mRowH As Single
    Private mPrintWidth As Integer
    ''' <summary>
    ''' Body font size. Headings pass mFont + 1 or mFont + 2.
    ''' </summary>
    Private mFont As Integer = 8
    ''' <summary>
    ''' Zero-based row cursor measured down from mTMargin. Each sub that prints a line moves it
    ''' forward itself, so later sections land below earlier ones.
    ''' </summary>
    Private mThisRow As Integer
    Private mLMargin As Integer
    Private mTMargin As Integer
    ''' <summary>
    ''' 0 while the first page is drawn. 1 means the team section ran past row 63 and the individual
    ''' statistics still have to print on a following page. It lives at module level so its value
    ''' survives from one PrintPage event to the next.
    ''' </summary>
    Private mStart As Integer = 0

    ''' <summary>
    ''' Print document whose page handler rebuilds the grid before each page and asks for another
    ''' page only while mStart is 1.
    ''' </summary>
    Public Class c_PrintBoxscoreSummary
        Inherits System.Drawing.Printing.PrintDocument

        ''' <summary>
        ''' Runs once per print job, before the first page, and sends the job to the printer chosen
        ''' in the user options.
        ''' </summary>
        Private Sub PrintBoxscoreSummary_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles Me.BeginPrint
            Me.PrinterSettings.PrinterName = glUserOpt.DefaultPrinter
        End Sub
        ''' <summary>
        ''' Recomputes the layout fields on every page, because PrintNewsPaper and its helpers read
        ''' them from module scope rather than taking them as parameters.
        ''' </summary>
        Private Sub PrintBoxscoreSummary_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Me.PrintPage
            Dim mHeight, mRMargin, mBmargin As Integer
            Dim xPaper, yPaper As Single

            Dim ps As System.Drawing.Printing.PaperSize = Me.DefaultPageSettings.PaperSize
            ' Starts from the full paper size; margins and hard margins are subtracted below.
            mPrintWidth = ps.Width
            mHeight = ps.Height
            ps = Nothing
            xPaper = Me.DefaultPageSettings.HardMarginX
            yPaper = Me.DefaultPageSettings.HardMarginY

            Dim mm As System.Drawing.Printing.Margins = Me.DefaultPageSettings.Margins
            ' Aims for a 40-unit (0.4 inch) inset from the paper edge, counting the printer's hard
            ' margin. With HardMarginX = 25, Left = 15 and the inset is 15 + 25 = 40. With a hard
            ' margin of 50, 40 - 50 is negative, so Left becomes 50 and the inset becomes 100.
            mm.Left = (40 - xPaper)
            If mm.Left < 0 Then mm.Left = (xPaper)
            mm.Right = (mm.Left)
            mm.Top = (40 - yPaper)
            If mm.Top < 0 Then mm.Top = yPaper
            mm.Bottom = mm.Top
            mLMargin = mm.Left : mRMargin = mm.Right : mTMargin = mm.Top : mBmargin = mm.Bottom
            ' Both sides lose margin plus hard margin. For Letter width 850 with a hard margin of
            ' 25: 850 - (15 + 15 + 50) = 770.
            mPrintWidth = mPrintWidth - (mm.Left + mm.Right + (2 * xPaper))
            mHeight = mHeight - (mm.Top + mm.Bottom + (2 * yPaper))
            mm = Nothing
            ' Divides the usable height into 80 equal rows. For Letter height 1100 with no hard
            ' margin: 1100 - 80 = 1020, so each row is 12.75 units.
            mRowH = (mHeight / 80)
            ' The cursor starts at the top for every page. PrintNewspaperHeader also resets it to
            ' 0.
            mThisRow = 0
            Dim mFinished As Boolean = False
            ' The flag is raised only while this page is being drawn and is lowered again once
            ' drawing returns.
            glGlobal.FontOverRide = True
            Print_BoxscoreSummary.PrintNewsPaper(e)
            glGlobal.FontOverRide = False
            ' Another page is requested only when PrintNewsPaper left mStart at 1, which means the
            ' team section overflowed and the individual statistics were deferred. On that next
            ' pass PrintNewsPaper prints them and sets mStart back to 0, so the job ends.
            e.HasMorePages = (Print_BoxscoreSummary.mStart = 1)

        End Sub
    End Class
    ''' <summary>
    ''' Draws the top rows of the page starting at row 0: the matchup and date, the game name with
    ''' the stadium and season label, and attendance when it is known. On return the cursor sits on
    ''' the first free row, either 2 or 3.
    ''' </summary>
    Public Sub PrintNewspaperHeader(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim mStadium As String
        Dim mSurface As Integer
        Dim mDome As Boolean
        Dim tString As String
        'Stadium
        If glUserOpt.College Then
            ' The stadium comes from the college or the pro stadium table depending on
            ' glUserOpt.College. Both tables are indexed by the schedule entry's Stadium field.
            mStadium = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
            mSurface = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface
            mDome = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome
        Else
            mStadium = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
            mSurface = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface
            mDome = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome
        End If
        'Visitor
        tString = fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(0), False, False)
        'Home
        If glScheduleDB(glGA(glGlobal.RTSGame).id).Neutral Then
            ' TeamID(0) is listed first and TeamID(1) second. A neutral-site game joins them with
            ' "vs", any other game with "at".
            tString = tString & " vs " & fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(1), False, False)
        Else
            tString = tString & " at " & fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(1), False, False)
        End If
        ' The header always restarts at row 0, so a second page redraws it in the same place
        ' before the deferred statistics.
        mThisRow = 0
        ' The matchup uses mFont + 2, larger than every other line in the module.
        PrintText(e, tString, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, (mFont + 2), mRowH)

        Dim mDate As Date = fGetScheduleDate(glGA(glGlobal.RTSGame).id)
        ' Builds the date from the schedule as day name, month name and day number. Format(x, "")
        ' prints the day without padding.
        Dim tDate As String = fGetDayName(mDate.DayOfWeek) & ", " & fGetMonthName(mDate.Month) & " " & Format(mDate.Day, "")
        ' Night games get " (N)" appended to the date.
        If glScheduleDB(glGA(glGlobal.RTSGame).id).Night Then tDate = tDate & " (N)"
        ' The x coordinate passed is the right edge of the printable area, so the date shares row
        ' 0 with the matchup on the opposite side.
        PrintTextR(e, tDate, mLMargin + mPrintWidth, mTMargin + mRowH * mThisRow, True, False, False, mFont + 2, mRowH)

        mThisRow = mThisRow + 1
        tString = "A"
        ' The text is assembled so that both cases read correctly once "t " is added on the next
        ' line. With no game name it becomes "At Stadium". With a name it becomes "Name at
        ' Stadium".
        If Trim(glScheduleDB(glGA(glGlobal.RTSGame).id).Name) <> "" Then tString = Trim(glScheduleDB(glGA(glGlobal.RTSGame).id).Name) & " a"
        tString = tString & "t " & Trim(mStadium)
        PrintText(e, tString, mLMargin, mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)

        If glSeasonOpt.Playoff Then
            If glSeasonOpt.Tourney Then
                ' In playoffs the Week field selects the round label. Tourney seasons get the
                ' label from fGetRound; other playoffs look it up in Playoff_Round by the same
                ' week. Regular-season games print "Week n".
                tString = glGlobal.Year & " - " & fGetRound(glScheduleDB(glGA(glGlobal.RTSGame).id).Week)
            Else
                tString = glGlobal.Year & " - " & Trim(glSeasonOpt.Playoff_Round(glScheduleDB(glGA(glGlobal.RTSGame).id).Week))
            End If
        Else
            tString = glGlobal.Year & " - Week " & Format(glScheduleDB(glGA(glGlobal.RTSGame).id).Week, "")
        End If
        PrintTextR(e, tString, mLMargin + mPrintWidth, mTMargin + (mRowH * mThisRow), True, False, False, mFont, mRowH)

        mThisRow = mThisRow + 1
        ' "###,##0" adds thousands separators and keeps at least one digit, so 45213 prints as
        ' "45,213".
        tString = "Attendance: " & Format(glGA(glGlobal.RTSGame).Attendance, "###,##0")
        ' A zero attendance prints nothing and uses no row, so everything below moves up one line.
        If glGA(glGlobal.RTSGame).Attendance > 0 Then
            PrintText(e, tString, mLMargin, mTMargin + (mRowH * mThisRow), False, False, False, mFont, mRowH)
            mThisRow = mThisRow + 1
        End If

    End Sub
    ''' <summary>
    ''' Lays out a whole page through the shared row cursor. It always draws the header and, when
    ''' weather is enabled, a weather line. With mStart = 0 it draws the first-page sections. It
    ''' then either defers the individual statistics by setting mStart to 1 when the cursor is past
    ''' row 63, or prints them and clears mStart.
    ''' </summary>
    Public Sub PrintNewsPaper(ByRef e As System.Drawing.Printing.PrintPageEventArgs)

        Dim tString As String = ""
        Dim scr As Integer
        Dim dt As String
        Dim ft, lqrt, mqrt As Integer
        Dim mDome As Boolean

        Dim tqtr As String = ""
        Dim tPeri() As String
        Dim tWeather As String = ""
        Dim peri(1) As String

        ' Must run first: it resets mThisRow to 0, and everything below prints relative to where
        ' the header leaves the cursor.
        PrintNewspaperHeader(e)
        'Check for Dome
        If glUserOpt.College Then
            ' The stadium's Dome flag chooses between the outdoor sky, rain and snow description
            ' and the indoor temperature text.
            mDome = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome
        Else
            mDome = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome
        End If

        'WEATHER
        If glSeasonOpt.Weather Then
            ' The weather text is built from the schedule entry's weather record. For example,
            ' Cloud 1, Rain 3, wind 12 with WindD 4 gives "Temp: 45°. Partly Cloudy with Light
            ' Rain. Wind 12 mph (Crosswind)."
            With glScheduleDB(glGA(glGlobal.RTSGame).id).Weather
                If mDome = False Then
                    ' Temperature and outside temperature are printed unformatted, followed by a
                    ' degree sign.
                    tWeather = "Temp: " & Format(.Temp, "") & "°."
                    ' Cloud codes 0 to 2 each add a phrase. Rain and snow codes 2 to 7 add a
                    ' phrase and any other value adds nothing, so codes 0 and 1 leave the sky
                    ' description unqualified.
                    Select Case .Cloud
                        Case 0
                            tWeather = tWeather & " Clear Skies"
                        Case 1
                            tWeather = tWeather & " Partly Cloudy"
                        Case 2
                            tWeather = tWeather & " Cloudy"
                    End Select
                    Select Case .Rain
                        Case 2
                            tWeather = tWeather & " with Drizzle"
                        Case 3
                            tWeather = tWeather & " with Light Rain"
                        Case 4
                            tWeather = tWeather & " with Steady Rain"
                        Case 5
                            tWeather = tWeather & " with Rain"
                        Case 6
                            tWeather = tWeather & " with Heavy Rain"
                        Case 7
                            tWeather = tWeather & " with a Downpour"
                    End Select
                    Select Case .sNoW
                        Case 2
                            tWeather = tWeather & " with Snow Flakes"
                        Case 3
                            tWeather = tWeather & " with Light Snow"
                        Case 4
                            tWeather = tWeather & " with Steady Snow"
                        Case 5
                            tWeather = tWeather & " with Snow"
                        Case 6
                            tWeather = tWeather & " with Heavy Snow"
                        Case 7
                            tWeather = tWeather & " with a White Out"
                    End Select
                Else
                    ' The indoor text reports the inside temperature and the outside temperature
                    ' and skips sky, rain and snow.
                    tWeather = "Temp: " & Format(.Temp, "") & "°"
                    tWeather = tWeather & " in the Dome. Outside Temp " & Format(.OutTemp, "") & "°."
                End If
                ' The wind clause is gated by the weather record's own Dome flag, not by mDome,
                ' which comes from the stadium table.
                If .Dome = False Then
                    If .WindS = 0 Then
                        tWeather = tWeather & ". No Wind"
                    Else
                        tWeather = tWeather & ". Wind " & Format(.WindS, "") & " mph"
                        ' Odd directions count as a slight crosswind, 4 and 8 as a crosswind, and
                        ' 2 and 6 as head or tail wind. Any other code adds no direction and no
                        ' closing period.
                        Select Case .WindD
                            Case 1, 3, 5, 7
                                tWeather = tWeather & " (Slight Crosswind)."
                            Case 4, 8
                                tWeather = tWeather & " (Crosswind)."
                            Case 2, 6
                                tWeather = tWeather & " (Head/Tailwind)."
                        End Select
                    End If
                End If
            End With
        End If

        If glSeasonOpt.Weather Then
            ' The weather line takes one row, and only when the weather option is on.
            PrintText(e, tWeather, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            mThisRow = mThisRow + 1
        End If
        With glGA(glGlobal.RTSGame)


            ' The first-page sections print only on the first pass. On a continuation page mStart
            ' is 1 and control goes straight to the individual statistics.
            If mStart = 0 Then

                ' Each of these helpers advances mThisRow itself, so their order is also their
                ' vertical order.
                PrintSummary(e)

                'Unavailable
                PrintUnNP(e)

                ' Leaves a blank row before the MVP lines, or before the line score when there is
                ' no MVP.
                mThisRow = mThisRow + 1
                'MVP
                If glScheduleDB(.id).MVP > 0 Then
                    ' An MVP value above 0 is treated as a player id and is used to look up the
                    ' name and, in glUIDDB, the position.
                    tString = "MVP: " & fGetPlayerNameY(glScheduleDB(.id).MVP)
                    tString = tString & " " & Trim(glUIDDB(glScheduleDB(.id).MVP).Pos)
                    ' MVPTeam selects which entry of TeamID supplies the short team name.
                    tString = tString & " (" & fGetYearNameS(.TeamID(.MVP.MVPTeam)) & ")"
                    PrintText(e, tString, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                    ' The second MVP row joins the MVP description to the archived-score text,
                    ' without a separator added here.
                    tString = fGetMVPString(.id)
                    tString = tString & fGetGAArchiveScore()
                    mThisRow = mThisRow + 1
                    PrintText(e, tString, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                End If

                ' The line score starts two rows down: a header row with period labels, then one
                ' row per team.
                mThisRow = mThisRow + 2
                tString = "Team"
                PrintText(e, tString, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

                ' Period columns are centred at 0.25W, 0.30W, 0.35W, 0.40W and 0.45W of the print
                ' width W, each 5% of the width apart after a 20% offset.
                tString = "1st*2nd*3rd*4th*OT"
                tPeri = Split(tString, "*")
                For scr = 0 To 4
                    ' The OT label is drawn only when the game went to overtime.
                    If Not (scr = 4 And .OT = False) Then
                        PrintTextC(e, tPeri(scr), mLMargin + (mPrintWidth * 0.2) + ((scr + 1) * mPrintWidth * 0.05), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    End If
                Next
                Dim tIndex As Integer
                For scr = 0 To 1
                    mThisRow = mThisRow + 1
                    PrintText(e, fGetYearName(.TeamID(scr)), mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    ' CInt(True) is -1 in Visual Basic, so the upper bound is 5 with overtime and
                    ' 4 without. Pts(1..n, side) hold per-period points and Pts(0, side) holds the
                    ' total.
                    For tIndex = 1 To 4 - CInt(.OT)
                        PrintTextC(e, Format(.Pts(tIndex, scr), ""), mLMargin + (mPrintWidth * 0.2) + (tIndex * mPrintWidth * 0.05), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    Next
                    ' The total goes in the next slot after the last period: (5 - CInt(.OT)) is 6
                    ' with overtime, at 0.50W, and 5 without, at 0.45W, the column the OT label
                    ' would otherwise use.
                    PrintTextC(e, "-- " & Format(.Pts(0, scr), ""), mLMargin + (mPrintWidth * 0.2) + ((5 - CInt(.OT)) * mPrintWidth * 0.05), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                Next

                'Score Line Info
                ft = 0
                ' Index 0 is the first team and index 1 the second. GAScoreline(...).Team picks
                ' one of these prefixes.
                peri(0) = fGetYearNameS(.TeamID(0)) & " "
                peri(1) = fGetYearNameS(.TeamID(1)) & " "
                ' Scoring plays are read from index 1 upward, and index 0 is not printed. ft holds
                ' the highest quarter seen so far, so a heading prints only when Qtr rises above
                ' it, which groups plays only when the entries are in quarter order.
                For scr = 1 To (.GAScoreline.Count - 1)
                    If .GAScoreline(scr).Qtr > ft Then
                        ft = .GAScoreline(scr).Qtr
                        tqtr = fGetTH(ft) & " Quarter"
                        ' Every Qtr value above 4 is labelled "Overtime". The first four use
                        ' fGetTH with " Quarter" appended.
                        If ft > 4 Then tqtr = "Overtime"
                        mThisRow = mThisRow + 2
                        PrintText(e, tqtr, mLMargin, mTMargin + mRowH * mThisRow, True, False, True, mFont, mRowH)
                    End If
                    ' Each play prints as "Team - description m:ss", one row per play.
                    tString = peri(.GAScoreline(scr).Team) & "- "
                    tString = tString & .GAScoreline(scr).Desc
                    ' QTime is in seconds and becomes minutes plus two-digit seconds. For example,
                    ' 437 gives Int(7.28) = 7 and 437 - 420 = 17, printed as "7:17".
                    dt = Format(Int(.GAScoreline(scr).QTime / 60), "#0")
                    dt = dt & ":"
                    dt = dt & Format(.GAScoreline(scr).QTime - (Int(.GAScoreline(scr).QTime / 60) * 60), "00")
                    tString = tString & " " & dt
                    mThisRow = mThisRow + 1
                    PrintText(e, tString, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                Next

                ' The team statistics table starts after a blank row.
                mThisRow = mThisRow + 2
                'Team Stats
                Dim mStatSpace, mStatPoint As Single
                ' The value columns are right-aligned. The first team ends at 0.4W and the second
                ' at 0.4W + W/6. With W = 770 they end at 308 and at about 436.
                mStatSpace = mPrintWidth * (4 / 10)
                mStatPoint = mPrintWidth / 6

                PrintText(e, "TEAM STATISTICS", mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                PrintTextR(e, fGetYearNameS(.TeamID(0)), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                PrintTextR(e, fGetYearNameS(.TeamID(1)), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                ' Each stat row prints a label at the left margin and then the first and second
                ' team's values from GATeam(index, side). Pairs and triples of indexes are joined
                ' with "-" in the order written.
                PrintText(e, "First Downs", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(22, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(22, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "   Rushing", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(12, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(12, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "   Passing", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(13, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(13, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "   Penalty", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(14, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(14, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Offensive plays - yards", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                ' The two values are shown as GATeam(29) then GATeam(28), so the first number
                ' printed comes from the higher index.
                PrintTextR(e, Format(.GATeam(29, 0), "") & "-" & Format(.GATeam(28, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(29, 1), "") & "-" & Format(.GATeam(28, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Rushes - yards", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(43, 0), "") & "-" & Format(.GATeam(44, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(43, 1), "") & "-" & Format(.GATeam(44, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Passes", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(34, 0), "") & "-" & Format(.GATeam(35, 0), "") & "-" & Format(.GATeam(40, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(34, 1), "") & "-" & Format(.GATeam(35, 1), "") & "-" & Format(.GATeam(40, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Gross passing yards", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(36, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(36, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Sacked - yards lost", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(41, 0), "") & "-" & Format(.GATeam(42, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(41, 1), "") & "-" & Format(.GATeam(42, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Net passing yards", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(31, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(31, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Interceptions - yards", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(93, 0), "") & "-" & Format(.GATeam(94, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(93, 1), "") & "-" & Format(.GATeam(94, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Punts - average", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                ' GATeam(137) holds the gross punting average that SetTeamCalcs rounds for the game.
                ' "#00.0" pads to two integer digits, so 42 prints as 42.0.
                PrintTextR(e, Format(.GATeam(50, 0), "") & "-" & Format(.GATeam(137, 0), "#00.0"), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(50, 1), "") & "-" & Format(.GATeam(137, 1), "#00.0"), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Punt returns - yards", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(88, 0), "") & "-" & Format(.GATeam(89, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(88, 1), "") & "-" & Format(.GATeam(89, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Kick returns - yards", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(84, 0), "") & "-" & Format(.GATeam(85, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(84, 1), "") & "-" & Format(.GATeam(85, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Fumbles - lost", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(101, 0), "") & "-" & Format(.GATeam(102, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(101, 1), "") & "-" & Format(.GATeam(102, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Penalties - yards", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(19, 0), "") & "-" & Format(.GATeam(20, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(19, 1), "") & "-" & Format(.GATeam(20, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Third down efficiency", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(16, 0), "") & "-" & Format(.GATeam(15, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(16, 1), "") & "-" & Format(.GATeam(15, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Fourth down efficiency", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(18, 0), "") & "-" & Format(.GATeam(17, 0), ""), mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                PrintTextR(e, Format(.GATeam(18, 1), "") & "-" & Format(.GATeam(17, 1), ""), mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                PrintText(e, "Time of possession", mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                ' Possession time in seconds becomes m:ss. For example, 1845 gives 30 minutes and
                ' 1845 - 1800 = 45, printed as "30:45".
                tString = Format(Int(.GATeam(21, 0) / 60), "#0")
                tString = tString & ":"
                tString = tString & Format(.GATeam(21, 0) - (Int(.GATeam(21, 0) / 60) * 60), "00")
                PrintTextR(e, tString, mLMargin + mStatSpace + (mStatPoint * 0), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                tString = Format(Int(.GATeam(21, 1) / 60), "#0")
                tString = tString & ":"
                tString = tString & Format(.GATeam(21, 1) - (Int(.GATeam(21, 1) / 60) * 60), "00")
                PrintTextR(e, tString, mLMargin + mStatSpace + (mStatPoint * 1), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                mThisRow = mThisRow + 2
            End If

            ' Row 63 of the 80-row grid is the cut-off. Past it, the individual statistics are
            ' left for a following page, and PrintPage sees mStart = 1 and sets HasMorePages.
            If mThisRow > 63 Then
                mStart = 1
            Else
                ' On a continuation page only the header and weather lines precede this section,
                ' so one blank row separates them from it.
                If mStart = 1 Then mThisRow = mThisRow + 1
                'Individual
                PrintText(e, "INDIVIDUAL STATISTICS", mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

                mThisRow = mThisRow + 1
                tString = "Rushing"
                PrintText(e, "Rushing", mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                mThisRow = mThisRow + 1
                For scr = 0 To 1
                    PrintRushing(e, scr)
                Next

                tString = "Passing"
                PrintText(e, "Passing", mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                mThisRow = mThisRow + 1
                For scr = 0 To 1
                    PrintPassing(e, scr)
                Next

                tString = "Receiving"
                PrintText(e, "Receiving", mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                mThisRow = mThisRow + 1
                For scr = 0 To 1
                    PrintReceiving(e, scr)
                Next
                ' Clearing mStart here makes PrintPage report no more pages and leaves the module
                ' ready for the next print job.
                mStart = 0

            End If

        End With

    End Sub
    ''' <summary>
    ''' Prints one team's rushing line(s). It gathers rows of GAStats for side sT whose Data(10) is
    ''' above 0, sorts them by that value through the shared sort helpers, and joins them as "Name
    ''' n-n, n TD" entries separated by "; " after the team name.
    ''' </summary>
    Public Sub PrintRushing(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal sT As Integer)
        Dim ss, iSort As Integer
        Dim tstr() As String = New String(3) {}
        ClearSort()

        Dim tString As String
        Dim pString As String
        With glGA(glGlobal.RTSGame)
            ' Scanning starts at index 2, so GAStats(0) and GAStats(1) are never listed. Data(1)
            ' holds the team side (0 or 1).
            For iSort = 2 To (.GAStats.Count - 1)
                ' ClearSort must run before this, and SortIt after, because the sorted order is
                ' read back from the global glSortNo.
                If .GAStats(iSort).Data(10) > 0 Then If .GAStats(iSort).Data(1) = sT Then AddSort(iSort, .GAStats(iSort).Data(10), False)
            Next
            SortIt()
            ' The line always starts with the team name, so a team with no qualifying players
            ' still prints a line with just "Team - ".
            tString = fGetYearName(.TeamID(sT)) & " - "

            'TO STRINGS
            ss = 0
            Dim first As Boolean = True
            ' glSortNo is read from index 1, and each entry indexes back into GAStats. Data(0) is
            ' the id used for the player name in glUIDDB.
            For iSort = 1 To UBound(glSortNo)
                pString = Trim(glUIDDB(.GAStats(glSortNo(iSort)).Data(0)).Name)
                pString = pString & " " & Format(.GAStats(glSortNo(iSort)).Data(10), "")
                pString = pString & "-" & Format(.GAStats(glSortNo(iSort)).Data(11), "")
                If .GAStats(glSortNo(iSort)).Data(13) > 0 Then pString = pString & ", " & Format(.GAStats(glSortNo(iSort)).Data(13), "") & " TD"
                ' When adding the entry would take the line past 100 characters, the current line
                ' is stored in tstr and a new empty line starts. The entry begins that new line
                ' with no "; " in front of it.
                If Len(tString) + Len(pString) > 100 Then
                    tstr(ss) = tString : ss = ss + 1 : tString = ""
                    first = True
                End If
                ' first suppresses the separator before the first entry of each line, including
                ' the first player after the team name.
                If first = False Then tString = tString & "; "
                tString = tString & pString
                first = False
            Next

            'PRINT LINES
            For ss = 0 To ss
                ' The loop bound is evaluated once with the count of stored lines. tstr(count) was
                ' never filled, and Trim of Nothing is "", so that empty slot is skipped. The
                ' unfinished line is printed afterwards.
                If Trim(tstr(ss)) <> "" Then
                    PrintText(e, tstr(ss), mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    mThisRow = mThisRow + 1
                End If
            Next
            ' The row cursor moves once per printed line, so the next section follows directly
            ' below.
            If Trim(tString) <> "" Then
                PrintText(e, tString, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                mThisRow = mThisRow + 1
            End If

        End With

    End Sub
    ''' <summary>
    ''' Works like PrintRushing, but selects, sorts and prints by Data(78) and shows
    ''' Data(78)-Data(79) with Data(81) as TD.
    ''' </summary>
    Public Sub PrintReceiving(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal sT As Integer)
        Dim ss, iSort As Integer
        Dim tstr() As String = New String(3) {}
        ClearSort()

        Dim tString As String
        Dim pString As String
        With glGA(glGlobal.RTSGame)
            For iSort = 2 To (.GAStats.Count - 1)
                ' Both conditions must hold: a positive Data(78) and side sT. Data(78) is also the
                ' sort key.
                If .GAStats(iSort).Data(78) > 0 Then If .GAStats(iSort).Data(1) = sT Then AddSort(iSort, .GAStats(iSort).Data(78), False)
            Next
            SortIt()
            tString = fGetYearName(.TeamID(sT)) & " - "

            'TO STRINGS
            ss = 0
            Dim first As Boolean = True
            ' The sort helpers are shared globals, which is why each of the three statistic subs
            ' starts with ClearSort.
            For iSort = 1 To UBound(glSortNo)
                pString = Trim(glUIDDB(.GAStats(glSortNo(iSort)).Data(0)).Name)
                pString = pString & " " & Format(.GAStats(glSortNo(iSort)).Data(78), "")
                pString = pString & "-" & Format(.GAStats(glSortNo(iSort)).Data(79), "")
                If .GAStats(glSortNo(iSort)).Data(81) > 0 Then pString = pString & ", " & Format(.GAStats(glSortNo(iSort)).Data(81), "") & " TD"
                If Len(tString) + Len(pString) > 100 Then
                    tstr(ss) = tString : ss = ss + 1 : tString = ""
                    first = True
                End If
                If first = False Then tString = tString & "; "
                tString = tString & pString
                first = False
            Next

            'PRINT LINES
            For ss = 0 To ss
                If Trim(tstr(ss)) <> "" Then
                    PrintText(e, tstr(ss), mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    mThisRow = mThisRow + 1
                End If
            Next
            If Trim(tString) <> "" Then
                PrintText(e, tString, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                mThisRow = mThisRow + 1
            End If

        End With
    End Sub
    ''' <summary>
    ''' Same wrapping and printing as PrintRushing. Rows are chosen and sorted by Data(2), and each
    ''' entry shows Data(3)-Data(2)-Data(4), then TD and Int counts only when they are above zero.
    ''' </summary>
    Public Sub PrintPassing(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal sT As Integer)
        Dim ss, iSort As Integer
        Dim tstr() As String = New String(3) {}
        ClearSort()

        Dim tString As String
        Dim pString As String
        With glGA(glGlobal.RTSGame)
            For iSort = 2 To (.GAStats.Count - 1)
                ' The side is checked before Data(2), the value that also serves as the sort key.
                If .GAStats(iSort).Data(1) = sT Then
                    If .GAStats(iSort).Data(2) > 0 Then AddSort(iSort, .GAStats(iSort).Data(2), False)
                End If
            Next
            SortIt()
            tString = fGetYearName(.TeamID(sT)) & " - "

            'TO STRINGS
            ss = 0
            Dim first As Boolean = True
            For iSort = 1 To UBound(glSortNo)
                pString = Trim(glUIDDB(.GAStats(glSortNo(iSort)).Data(0)).Name)
                ' The printed order is Data(3), Data(2), Data(4), so the sort key appears second.
                pString = pString & " " & Format(.GAStats(glSortNo(iSort)).Data(3), "")
                pString = pString & "-" & Format(.GAStats(glSortNo(iSort)).Data(2), "")
                pString = pString & "-" & Format(.GAStats(glSortNo(iSort)).Data(4), "")
                If .GAStats(glSortNo(iSort)).Data(6) > 0 Then pString = pString & ", " & Format(.GAStats(glSortNo(iSort)).Data(6), "") & " TD"
                If .GAStats(glSortNo(iSort)).Data(7) > 0 Then pString = pString & ", " & Format(.GAStats(glSortNo(iSort)).Data(7), "") & " Int"
                If Len(tString) + Len(pString) > 100 Then
                    tstr(ss) = tString : ss = ss + 1 : tString = ""
                    first = True
                End If
                If first = False Then tString = tString & "; "
                tString = tString & pString
                first = False
            Next

            'PRINT LINES
            For ss = 0 To ss
                If Trim(tstr(ss)) <> "" Then
                    PrintText(e, tstr(ss), mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    mThisRow = mThisRow + 1
                End If
            Next
            If Trim(tString) <> "" Then
                PrintText(e, tString, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                mThisRow = mThisRow + 1
            End If

        End With
    End Sub
    ''' <summary>
    ''' Prints one logical line listing each team's pregame unavailable players, wrapped at about
    ''' 100 characters into as many rows as needed. Teams are separated by "; ", and names within a
    ''' team by ", ".
    ''' </summary>
    Public Sub PrintUnNP(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim ss As Integer
        Dim tstr() As String = New String(3) {}
        ss = 0
        Dim tString As String
        With glGA(glGlobal.RTSGame)
            ' The short name of the first team comes first. The second team is appended to the
            ' same running string later, so both share the wrapping.
            tString = "Unavailable: " & fGetYearNameS(.TeamID(0)) & " - "
            Dim first As Boolean = True
            Dim tArray() As Integer
            Dim numAway, uid As Integer
            numAway = 0
            ReDim tArray(0)
            ' Inj_PreGame(side) is read as consecutive 4-character ids. For example, "00120345"
            ' yields 12 and 345 through Val. tArray is filled from index 1, and index 0 stays
            ' unused.
            For i As Integer = 1 To Len(.Inj_PreGame(0)) / 4
                ' Val turns the zero-padded text into a number, which then indexes glUIDDB for the
                ' name.
                uid = Val(Mid(.Inj_PreGame(0), 1 + (i - 1) * 4, 4))
                numAway = numAway + 1
                ReDim Preserve tArray(numAway)
                tArray(numAway) = uid
            Next

            If numAway = 0 Then
                tString = tString & "None"
            Else
                For ia As Integer = 1 To numAway
                    ' The wrap test counts the name but not the ", " separator, so a stored line
                    ' can run slightly past 100 characters.
                    If Len(tString) + Len(Trim(glUIDDB(tArray(ia)).Name)) > 100 Then
                        tstr(ss) = tString : ss = ss + 1 : tString = ""
                        first = True
                    End If
                    If first = False Then tString = tString & ", "
                    tString = tString & Trim(glUIDDB(tArray(ia)).Name)
                    first = False
                Next
            End If
            ' The second team's part continues the same string and the same tstr count ss, so a
            ' wrap can fall inside either team's list.
            tString = tString & "; " & fGetYearNameS(.TeamID(1)) & " - "
            ' Resetting first keeps a comma out between the second team's label and its first
            ' name.
            first = True
            numAway = 0
            ReDim tArray(0)
            For i As Integer = 1 To Len(.Inj_PreGame(1)) / 4
                uid = Val(Mid(.Inj_PreGame(1), 1 + (i - 1) * 4, 4))
                numAway = numAway + 1
                ReDim Preserve tArray(numAway)
                tArray(numAway) = uid
            Next

            If numAway = 0 Then
                tString = tString & "None"
            Else
                For ia As Integer = 1 To numAway
                    If Len(tString) + Len(Trim(glUIDDB(tArray(ia)).Name)) > 100 Then
                        tstr(ss) = tString : ss = ss + 1 : tString = ""
                        first = True
                    End If
                    If first = False Then tString = tString & ", "
                    tString = tString & Trim(glUIDDB(tArray(ia)).Name)
                    first = False
                Next
            End If

            ' Both team lists share one pass through tstr, then the unfinished tail is printed.
            For i As Integer = 0 To ss
                If Trim(tstr(i)) <> "" Then
                    PrintText(e, tstr(i), mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    mThisRow = mThisRow + 1
                End If
            Next
            ' The tail always holds at least the second team's label, so this prints at least one
            ' row.
            If Trim(tString) <> "" Then
                PrintText(e, tString, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                mThisRow = mThisRow + 1
            End If
        End With
    End Sub

    ''' <summary>
    ''' Word-wraps the game write-up under its header. Characters are collected into the current
    ''' word (tString) and the current line (tspace). A line is emitted at a carriage return or at
    ''' the first space after the line passes 100 characters. Lines are stored from tPeri(1) and
    ''' printed one per row.
    ''' </summary>
    Public Sub PrintSummary(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim tspace, tString As String
        Dim ss, iWord As Integer
        Dim tPeri() As String
        tspace = ""
        tString = ""
        With glGA(glGlobal.RTSGame)

            'SUMMARY
            If .Writeup_Header = "" Then
                ' With no header only one row is skipped and the body is not printed, even when it
                ' has text.
                mThisRow = mThisRow + 1
            Else

                mThisRow = mThisRow + 1
                PrintText(e, .Writeup_Header, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont + 1, mRowH)
                mThisRow = mThisRow + 1

                ' tPeri(0) is a placeholder. Rows are added from index 1, which is why the print
                ' loop starts at 1.
                ReDim tPeri(0)
                ss = 0

                Dim first As Boolean = True
                ' Assigning to the loop variable inside this For loop is allowed in Visual Basic
                ' and moves the scan forward.
                For i As Integer = 1 To Len(.Writeup_Body)
                    ' A carriage return ends the row even when it is short, and an empty line
                    ' yields an empty row, which keeps paragraph breaks.
                    If Mid(.Writeup_Body, i, 1) = Chr(13) Then
                        'New ROW
                        ReDim Preserve tPeri(UBound(tPeri) + 1)
                        tPeri(UBound(tPeri)) = tspace & tString
                        tspace = ""
                        tString = ""

                        ' Skips the character after the carriage return, so a CR LF pair ends only
                        ' one row.
                        i = i + 1
                    ElseIf Mid(.Writeup_Body, i, 1) = " " Then
                        ' The word that crosses 100 characters stays on the row it ends. For
                        ' example, a 96-character line plus a 7-letter word emits 103 characters,
                        ' and the space after it is dropped.
                        If Len(tspace) + Len(tString) > 100 Then
                            ReDim Preserve tPeri(UBound(tPeri) + 1)
                            tPeri(UBound(tPeri)) = tspace & tString
                            tspace = ""
                            tString = ""
                        Else
                            ' Under the limit, the word joins the line with a single trailing
                            ' space and the next word starts empty.
                            tspace = tspace & tString & " "
                            tString = ""
                        End If


                    Else
                        tString = tString & Mid(.Writeup_Body, i, 1)
                    End If
                Next


                ' Stored rows print in order, each taking one grid row.
                For ss = 1 To UBound(tPeri)
                    PrintText(e, tPeri(ss), mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    mThisRow = mThisRow + 1

                Next
                ' Text after the last space or break has not been stored yet, so it is printed
                ' here as a final row.
                If Trim(tspace & tString) <> "" Then
                    PrintText(e, tspace & tString, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    mThisRow = mThisRow + 1
                End If

                ' A blank row separates the write-up from the unavailable-players line that
                ' PrintNewsPaper prints next.
                mThisRow = mThisRow + 1


            End If

            'SUMMARY

        End With

    End Sub
End Module
