''' <summary>
''' Prints league standings as a paged print job: a title, then each conference heading followed by
''' one table per division, with a row per team. The PrintPage handler divides the page into 70 rows
''' and calls fPrintWeeklySummary, which walks conferences through fShowStandings and divisions
''' through fPrintDiv. All three share the module fields for the current row, the margins and the
''' resume point. When a division would not fit, its conference and division indices are saved and
''' the next page restarts from them.
''' </summary>
Module Print_Standings

    Private mFont As Integer = 6
    Private mWeek As Integer = 1
    ''' <summary>
    ''' Indices where the next page resumes. A value of 0 in mStartConf marks a new job, and
    ''' PrintPage then starts both indices at 1.
    ''' </summary>
    Private mStartConf As Integer = 0
    Private mStartDiv As Integer = 0
    ''' <summary>
    ''' Height of one row, a seventieth of the printable height; every y position is the top margin
    ''' plus this times mThisRow.
    ''' </summary>
    Private mRowH As Single
    Private mPrintWidth As Integer
    Private mThisRow As Integer
    Private mLMargin As Integer
    Private mTMargin As Integer

    ''' <summary>
    ''' Returns False as soon as a conference stops at a division that does not fit, which PrintPage
    ''' turns into another page, and True after the last conference.
    ''' </summary>
    Public Function fPrintWeeklySummary(ByRef e As System.Drawing.Printing.PrintPageEventArgs)

        Dim txt As String
        Dim i As Integer

        mThisRow = 0
        txt = Trim(glGlobal.Year) & " Standings " & fGetStatTitle()
        PrintText(e, txt, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont + 4, mRowH)
        mThisRow = mThisRow + 2

        For i = mStartConf To glConfDB.Count - 1
            If fShowStandings(i, e) = False Then
                mStartConf = i
                Return False
            End If
            ' Only the conference a page resumed in starts at the saved division; later
            ' conferences scan from division 1.
            mStartDiv = 1
            mThisRow = mThisRow + 1
        Next

        Return True
    End Function
    Function fShowStandings(ByVal sConf As Integer, ByRef e As System.Drawing.Printing.PrintPageEventArgs) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim txt As String
        Dim SWrittenTB As Boolean

        ' On a continued page the conference name is printed again above the resumed division.
        txt = Trim(glConfDB(sConf).Name)
        PrintText(e, txt, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        mThisRow = mThisRow + 1

        ' Division indices run across all conferences, so every division is checked and those of
        ' other conferences are skipped.
        For i = mStartDiv To glDivDB.Count - 1
            If glDivDB(i).Conf = sConf Then
                SWrittenTB = False
                If fPrintDiv(sConf, i, e) = False Then
                    mStartDiv = i
                    Return False
                End If

                If glGlobal.ShowTB = True Then
                    For j = 1 To UBound(glLSM, 2)
                        ' The first two characters of the key give the conference and the last two
                        ' the division, so "0203" matches conference 2, division 3; fPrintDiv
                        ' counts these lines in its fit check.
                        If Val(Left(glLSM(0, j), 2)) = sConf And Val(Right(glLSM(0, j), 2)) = i Then
                            PrintText(e, glLSM(1, j), mLMargin, mTMargin + mRowH * mThisRow, False, True, False, mFont - 1, mRowH)
                            mThisRow = mThisRow + 1
                            SWrittenTB = True
                        End If
                    Next
                End If

            End If
        Next

        ' The flag is reset for each division, so only the last division of the conference decides
        ' this trailing blank row.
        If SWrittenTB = False Then mThisRow = mThisRow + 1
        Return True
    End Function
    ''' <summary>
    ''' Prints nothing and returns False unless the whole division fits, so a division never splits
    ''' across pages.
    ''' </summary>
    Function fPrintDiv(ByVal sConf As Integer, ByVal sDiv As Integer, ByRef e As System.Drawing.Printing.PrintPageEventArgs) As Boolean
        Dim i As Integer
        Dim MaxRow As Integer = 0
        Dim txt As String
        Dim headers() As String
        Dim colW As Single
        Dim col1W As Single

        For i = 1 To UBound(glLS)
            With glLS(i)
                If .Conf = sConf And .Div = sDiv Then MaxRow = MaxRow + 1
            End With
        Next

        If glGlobal.ShowTB = True Then

            For i = 1 To UBound(glLSM, 2)
                If Val(Left(glLSM(0, i), 2)) = sConf And Val(Right(glLSM(0, i), 2)) = sDiv Then MaxRow = MaxRow + 1
            Next

        End If

        ' The 2 covers the blank row and the header row. With mThisRow at 58, five teams and one
        ' glLSM line give 58 + 8 = 66, which is over 65, so the division moves to the next page.
        If mThisRow + (MaxRow + 2) > 65 Then
            Return False
        End If

        mThisRow = mThisRow + 1
        txt = Trim(glDivDB(sDiv).Name)
        PrintText(e, txt, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

        ' The name column takes 20% of the width, and each of twelve slots takes a twelfth of the
        ' remaining 80%. Header i and its values go at slot i + 1. With a width of 720, colW is
        ' 144 and col1W is 48, so the W column sits 192 past the left margin.
        colW = mPrintWidth * 0.2
        col1W = mPrintWidth * 0.8 / 12

        txt = "W*L*T*PCT*PF*PA*Home*Road*"
        txt = txt & "Conf*"
        txt = txt & "Div*Streak"

        If glGlobalOpt.ShowRealStatsSchedule = True Then
            txt = "W*L*T*PCT*PF*PA*W*L*T*PF*PA"
        End If

        headers = Split(txt, "*")
        For i = 0 To UBound(headers)
            ' Headers go through the same call as the values below them: PrintTextR for numbers,
            ' and PrintTextC for the text records.
            If i < 6 Or txt = "W*L*T*PCT*PF*PA*W*L*T*PF*PA" Then
                PrintTextR(e, headers(i), mLMargin + colW + col1W * (i + 1), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
            Else
                PrintTextC(e, headers(i), mLMargin + colW + col1W * (i + 1), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
            End If
        Next
        mThisRow = mThisRow + 1

        For i = 1 To UBound(glLS)
            With glLS(i)
                If .Conf = sConf And .Div = sDiv Then
                    With glStandingsDB(.id)

                        txt = fGetYearName(.id)
                        PrintText(e, txt, mLMargin, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        PrintTextR(e, Format(.W), mLMargin + colW + col1W * 1, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        PrintTextR(e, Format(.L), mLMargin + colW + col1W * 2, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        PrintTextR(e, Format(.t), mLMargin + colW + col1W * 3, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        ' The "#.000" format drops the leading zero, so 0.75 prints as .750 and 1
                        ' prints as 1.000.
                        PrintTextR(e, Format(.Pct, "#.000"), mLMargin + colW + col1W * 4, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        PrintTextR(e, Format(.PF), mLMargin + colW + col1W * 5, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        PrintTextR(e, Format(.PA), mLMargin + colW + col1W * 6, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        If glGlobalOpt.ShowRealStatsSchedule = True Then
                            PrintTextR(e, Format(glTeamDB(.id).StatsO(37)), mLMargin + colW + col1W * 7, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            PrintTextR(e, Format(glTeamDB(.id).StatsO(38)), mLMargin + colW + col1W * 8, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            PrintTextR(e, Format(glTeamDB(.id).StatsO(39)), mLMargin + colW + col1W * 9, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            PrintTextR(e, Format(glTeamDB(.id).StatsO(0)), mLMargin + colW + col1W * 10, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                            PrintTextR(e, Format(glTeamDB(.id).StatsO(1)), mLMargin + colW + col1W * 11, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        End If

                        If glGlobalOpt.ShowRealStatsSchedule = False Then
                            txt = Format(.HW) & "-" & Format(.HL)
                            ' Ties are appended only when nonzero: 5 wins and 2 losses show as
                            ' 5-2, and with one tie as 5-2-1.
                            If .HT > 0 Then txt = txt & "-" & Format(.HT)
                            PrintTextC(e, txt, mLMargin + colW + col1W * 7, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                            txt = Format(.RW) & "-" & Format(.RL)
                            If .RT > 0 Then txt = txt & "-" & Format(.RT)
                            PrintTextC(e, txt, mLMargin + colW + col1W * 8, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                            txt = Format(.CW(1)) & "-" & Format(.cl(1))
                            If .CT(1) > 0 Then txt = txt & "-" & Format(.CT(1))
                            PrintTextC(e, txt, mLMargin + colW + col1W * 9, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                            txt = Format(.dw) & "-" & Format(.DL)
                            If .DT > 0 Then txt = txt & "-" & Format(.DT)
                            PrintTextC(e, txt, mLMargin + colW + col1W * 10, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                            ' A negative streak counts losses, so -3 prints as Lost 3.
                            If .Streak < 0 Then
                                txt = "Lost " & Format(-.Streak)
                            ElseIf .Streak = 0 Then
                                txt = "-"
                            Else
                                txt = "Won " & Format(.Streak)
                            End If
                            PrintTextC(e, txt, mLMargin + colW + col1W * 11, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        End If
                        mThisRow = mThisRow + 1

                    End With
                End If
            End With
        Next
        Return True

    End Function

    Class c_PrintStandings
        Inherits System.Drawing.Printing.PrintDocument

        Private Sub PrintStandings_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles Me.BeginPrint
            Me.PrinterSettings.PrinterName = glUserOpt.DefaultPrinter
            mStartConf = 0
        End Sub

        Private Sub PrintStandings_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Me.PrintPage

            ' ------ Determine Print Width
            Dim ps As System.Drawing.Printing.PaperSize = Me.DefaultPageSettings.PaperSize
            mPrintWidth = ps.Width
            Dim PrintHeight As Integer = ps.Height
            ps = Nothing

            'Set the print margins in the default page settings
            Dim hdx As Single = Me.DefaultPageSettings.HardMarginX 'horizontal
            Dim hdy As Single = Me.DefaultPageSettings.HardMarginY 'vertical

            Dim m As System.Drawing.Printing.Margins = Me.DefaultPageSettings.Margins
            ' The margin aims for 40 units from the paper edge less the hard margin, and falls
            ' back to the hard margin when that is negative.
            m.Left = (40 - hdx)
            If m.Left < 0 Then m.Left = hdx
            m.Right = m.Left
            m.Top = (40 - hdy)
            If m.Top < 0 Then m.Top = hdy
            m.Bottom = m.Top

            'ReSet Printwidth & Printheight minus margins
            mLMargin = m.Left
            Dim mRMargin As Integer = m.Right
            mTMargin = m.Top
            Dim mBMargin As Integer = m.Bottom

            ' Paper 850 wide with a hard margin of 20 gives a left margin of 20 and a width of 850
            ' - (20 + 20 + 40) = 770.
            mPrintWidth = mPrintWidth - (m.Left + m.Right + hdx * 2)
            PrintHeight = PrintHeight - (m.Top + m.Bottom + hdy * 2)
            m = Nothing

            ' Only the first page of a job finds mStartConf at 0, because BeginPrint clears it;
            ' later pages keep the saved indices.
            If mStartConf = 0 Then
                mStartConf = 1
                mStartDiv = 1
            End If
            mRowH = PrintHeight / 70
            mThisRow = 0
            mFont = 9
            Dim Go As Boolean = False

            glGlobal.FontOverRide = False
            Go = fPrintWeeklySummary(e)

            ' A False result means a division was deferred, so another PrintPage call follows and
            ' resumes from the saved indices.
            e.HasMorePages = Not Go
        End Sub

    End Class

End Module
