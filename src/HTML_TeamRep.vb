''' <summary>
''' Writes an HTML table of per-team statistics for the report chosen by glReport, using the offense
''' report definitions and stat arrays when glReport.Off is True and the defense ones otherwise.
''' TeamSortandShow calls ShowTeamHeader, which opens the table and writes the caption row. It then
''' writes one row per team in glSortNo order, a bold totals row, and a row linking to "#Top", then
''' closes the table. Each report packs its stat codes as 3-character fields in Stats, and DP holds
''' one digit per stat that picks the cell format.
''' </summary>
Module HTML_TeamRep
    Sub TeamSortandShow()
        Dim rMEP As New c_Rep

        ' The offense definition is loaded first and replaced by the defense one when Off is
        ' False, so both methods resolve the same report.
        rMEP = glRepTO(glReport.ID)
        If glReport.Off = False Then rMEP = glRepTD(glReport.ID)
        ' Column captions come from Header(1), separated by "*".
        Dim sSplit() As String = Split(rMEP.Header(1), "*")
        Call ShowTeamHeader(sSplit)

        If UBound(glSortNo) = 0 Then glReport.ID = glReport.ID

        Dim i As Integer
        ' The loop starts at 1, so element 0 of glSortNo is never rendered; when its upper bound
        ' is 0 no team rows appear.
        For i = 1 To UBound(glSortNo)
            Dim iTm As Integer = glSortNo(i)
            Dim sTm As String = fGetYearTeam(iTm, False, False)
            HTMLTR()
            HTMLPrint("<td align=left colspan=1><FONT color=" & glBlack & ">" & sTm & "</FONT></td>")
            ' The stat count is the Stats length divided by 3, for example 12 characters gives 4
            ' columns.
            Dim iStats As Integer = Len(rMEP.Stats) / 3
            Dim [iS] As Integer
            For [iS] = 1 To iStats
                ' For the second stat, Mid reads characters 4 to 6, and Val turns text such as
                ' "012" into 12 or "-07" into -7.
                Dim iCD As Integer = Val(Mid(rMEP.Stats, 1 + ([iS] - 1) * 3, 3))
                ' A missing DP digit gives 0, which matches no Case, so the general format set
                ' below is kept.
                Dim iDP As Integer = Val(Mid(rMEP.DP, [iS], 1))
                Dim fVal As Single = 0
                fVal = glTStatsO(iCD, iTm)
                If glReport.Off = False Then fVal = glTStatsD(iCD, iTm) 'this calls defense
                sTm = Format(fVal, "")
                Select Case iDP
                    Case 1
                        sTm = Format(fVal, "#,##0.0")
                    Case 2
                        ' Fractions are shown scaled by 100, for example 0.456 becomes "45.6".
                        fVal = fVal * 100
                        sTm = Format(fVal, "#,##0.0")
                    Case 3
                        If iCD < 0 Then
                            ' Negative codes take the partner value from the team record instead,
                            ' for example iCD = -4 reads StatsO(5).
                            sTm = Format(fVal, "") & "-" & Format(glTeamDB(iTm).StatsO(0 - iCD + 1), "")
                        Else
                            sTm = Format(fVal, "") & "-" & Format(glTStatsO(iCD + 1, iTm), "")
                        End If
                        ' For defense reports this rebuilds the pair from the defense sources,
                        ' replacing the offense text built just above.
                        If glReport.Off = False Then
                            If iCD < 0 Then
                                sTm = Format(fVal, "") & "-" & Format(glTeamDB(iTm).StatsD(0 - iCD + 1), "")
                            Else
                                sTm = Format(fVal, "") & "-" & Format(glTStatsD(iCD + 1, iTm), "")
                            End If
                        End If
                    Case 4
                        If iCD < 0 Then
                            ' The partner here is five codes lower, for example iCD = -10 reads
                            ' StatsO(5).
                            sTm = Format(fVal, "") & "-" & Format(glTeamDB(iTm).StatsO(0 - iCD - 5), "")
                        Else
                            sTm = Format(fVal, "") & "-" & Format(glTStatsO(iCD - 5, iTm), "")
                        End If
                        If glReport.Off = False Then
                            If iCD < 0 Then
                                sTm = Format(fVal, "") & "-" & Format(glTeamDB(iTm).StatsD(0 - iCD - 5), "")
                            Else
                                sTm = Format(fVal, "") & "-" & Format(glTStatsD(iCD - 5, iTm), "")
                            End If
                        End If
                    Case 5
                        ' Seconds are shown as minutes:seconds, for example 754 gives Int(12.57) =
                        ' 12 and 754 - 720 = 34, so "12:34".
                        sTm = Format(Int(fVal / 60), "#0")
                        sTm += ":"
                        sTm += Format(fVal - Int(fVal / 60) * 60, "00")

                    Case 9
                        If iCD < 0 Then
                            sTm = Format(fVal, "") & "-" & Format(glTeamDB(iTm).StatsO(0 - iCD - 1), "")
                        Else
                            sTm = Format(fVal, "") & "-" & Format(glTStatsO(iCD - 1, iTm), "")
                        End If
                        If glReport.Off = False Then
                            If iCD < 0 Then
                                sTm = Format(fVal, "") & "-" & Format(glTeamDB(iTm).StatsD(0 - iCD - 1), "")
                            Else
                                sTm = Format(fVal, "") & "-" & Format(glTStatsD(iCD - 1, iTm), "")
                            End If
                        End If
                End Select
                HTMLTextR(sTm)
            Next
            HTMLTRE()
        Next

        HTMLTRGrey()
        HTMLPrint("<td align=left colspan=1><FONT color=" & glBlack & "><B>Totals</B></FONT></td>")
        Dim iT As Integer = 0
        ' The totals column is 0 unless Filter exceeds 200, for example Count 120 and Filter 203
        ' give 119 + 3 = 122.
        If glReport.Filter > 200 Then iT = glTeamDB.Count - 1 + (glReport.Filter - 200)

        Dim iS1 As Integer
        Dim iStats1 As Integer = Len(rMEP.Stats) / 3
        For iS1 = 1 To iStats1
            Dim iCD As Integer = Val(Mid(rMEP.Stats, 1 + (iS1 - 1) * 3, 3))
            Dim iDP As Integer = Val(Mid(rMEP.DP, iS1, 1))
            Dim fVal As Single = 0
            ' Totals are read from glTStatsO whatever Off is, and no Case below handles negative
            ' codes.
            fVal = glTStatsO(iCD, iT)
            ' Codes with no matching DP case show as whole numbers with thousands separators.
            Dim sST As String = Format(fVal, "#,###,##0")
            Select Case iDP
                Case 1
                    sST = Format(fVal, "#,##0.0")
                Case 2
                    fVal = fVal * 100
                    sST = Format(fVal, "#,##0.0")
                Case 3
                    sST = Format(fVal, "") & "-" & Format(glTStatsO(iCD + 1, iT), "")
                Case 4
                    sST = Format(fVal, "") & "-" & Format(glTStatsO(iCD - 5, iT), "")
                Case 5
                    sST = Format(Int(fVal / 60), "#0")
                    sST += ":"
                    sST += Format(fVal - Int(fVal / 60) * 60, "00")
                Case 9
                    sST = Format(fVal, "") & "-" & Format(glTStatsO(iCD - 1, iT), "")
            End Select
            HTMLPrint("<td align=right><FONT color=" & glBlack & "><B>" & sST & "</B></FONT></td>")
        Next

        HTMLTRE()
        HTMLTR()

        HTMLPrint("<TD><A HREF=" & Chr(34) & "#Top" & Chr(34) & ">Top</A></TD>")

        HTMLTRE()
        ' Closes the table that ShowTeamHeader opened.
        HTMLTABLEE()
    End Sub
    ''' <summary>
    ''' Both methods must resolve the same report so that the header column count matches the data
    ''' rows.
    ''' </summary>
    Sub ShowTeamHeader(ByVal sSplit() As String)
        Dim rMEP As New c_Rep

        rMEP = glRepTO(glReport.ID)
        If glReport.Off = False Then rMEP = glRepTD(glReport.ID)
        Dim sTitle As String
        ' Report ID 12 gets the defense title even when Off is True.
        If glReport.Off = True And glReport.ID <> 12 Then
            sTitle = "Team Offense - "
        Else
            sTitle = "Team Defense - "
        End If

        sTitle = sTitle & rMEP.Title & fGetStatTitle()
        If glGlobal.ConfFilter > 0 Then sTitle = sTitle & " (" & Trim(glConfDB(glGlobal.ConfFilter).Name) & ")"

        ' The width allows 200 for the team column plus 50 per stat, for example 6 stats give 500.
        HTMLPrint("<table class=sat cellpadding=2 width=" & Chr(34) & Format(200 + ((Len(rMEP.Stats) / 3) * 50), "") & Chr(34) & " >")

        sTitle = "Team"
        HTMLTR()
        ' The report title is used both as the corner caption and as a named anchor.
        HTMLPrint("<td colspan=1 BGCOLOR=" & glBlue & "  align=left width=200>" & glFontW & "<B><A Name=" & Chr(34) & Trim(rMEP.Title) & Chr(34) & ">" & Trim(rMEP.Title) & "</A></B></FONT></td>")

        Dim i As Integer
        For i = 0 To UBound(sSplit)
            If Trim(sSplit(i)) <> "" Then
                If i = 0 Then
                    HTMLPrint("<td BGCOLOR=" & glBlue & " align=right width=80><FONT color=" & glWhite & "><B>" & sSplit(i) & "</B></FONT></td>")
                Else
                    HTMLPrint("<td BGCOLOR=" & glBlue & " align=right width=80><FONT color=" & glWhite & "><B>" & sSplit(i) & "</B></FONT></td>")
                End If
            Else
                ' A blank caption still writes one empty cell, so the header columns stay aligned
                ' with the data cells.
                HTMLBlankR(1)
            End If

        Next

        HTMLTRE()

    End Sub

End Module
