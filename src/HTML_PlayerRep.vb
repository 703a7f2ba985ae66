''' <summary>
''' Writes one player statistics report page. PlayerSortandShow splits the report's first header on
''' "*" and passes it to ShowPlayerHeader, which opens the output file and writes the title and
''' column headings. PlayerSortandShow then writes one row per player in glSortNo order, adds a
''' totals row and closes the page. Columns come from the report's Stats string, read as consecutive
''' three-character stat indices, and the digit at the same position in DP picks each column's
''' number format.
''' </summary>
Module HTML_PlayerRep

    Public Sub ShowPlayerHeader(ByVal sSplit() As String)

        Dim sTitle As String = glRepSSP(glReport.ID).Title

        ' The title is the report title, then the stat title, then the conference name in
        ' parentheses when a conference filter is set.
        sTitle += fGetStatTitle()
        If glGlobal.ConfFilter > 0 Then
            sTitle += " (" & Trim(glConfDB(glGlobal.ConfFilter).Name) & ")"
        End If

        Dim ssMenu As String = ""
        ' IDs outside 1 to 10 leave the menu name empty.
        Select Case glReport.ID
            Case 1
                ssMenu = "Passing"
            Case 2
                ssMenu = "Rushing"
            Case 3
                ssMenu = "Receiving"
            Case 4
                ssMenu = "Scoring"
            Case 5
                ssMenu = "Interceptions"
            Case 6
                ssMenu = "Sacks"
            Case 7
                ssMenu = "Field_Goals"
            Case 8
                ssMenu = "Punting"
            Case 9
                ssMenu = "KO_Returns"
            Case 10
                ssMenu = "Punt_Returns"
        End Select

        Call OpenHTMLPReportFile(ssMenu)

        ' The width allows 190 for the name and team columns plus 80 per three-character stat
        ' code. A 12-character Stats gives 4 columns, a width of 510 and a title colspan of 6.
        Call HTMLPrint("<table class=sat cellpadding=2 width=""" & Format(190 + Len(glRepSSP(glReport.ID).Stats) / 3 * 80, "") & """ >")
        Call HTMLTRBlue()
        Call HTMLPrint("<td colspan=" & Format(2 + Len(glRepSSP(glReport.ID).Stats) / 3, "") & " align=center ><FONT color=" & glWhite & "><B>" & glGlobal.Year & " " & sTitle & "</B></FONT></td>")
        Call HTMLTRE()

        Call HTMLTR()
        ' The first heading spans the name and team columns and carries an anchor named after the
        ' report title.
        Call HTMLPrint("<td colspan=2 BGCOLOR=" & glBlue & "  align=left width=190>" & glFontW & "<B><A Name=""" & Trim(glRepSSP(glReport.ID).Title) & """>" & Trim(glRepSSP(glReport.ID).Title) & "</A></B></FONT></td>")
        For i As Integer = 0 To UBound(sSplit)
            If Trim(sSplit(i)) <> "" Then
                If i = 0 Then
                    Call HTMLPrint("<td BGCOLOR=" & glBlue & " align=right width=80><FONT color=" & glWhite & "><B>" & sSplit(i) & "</B></FONT></td>")
                Else
                    Call HTMLPrint("<td BGCOLOR=" & glBlue & " align=right width=80><FONT color=" & glWhite & "><B>" & sSplit(i) & "</B></FONT></td>")
                End If
            Else
                ' Blank heading entries still get a cell, which keeps the stat columns aligned.
                Call HTMLBlankR(1)
            End If
        Next
        Call HTMLTRE()

    End Sub
    Public Sub PlayerSortandShow()

        Dim RS As New c_Rep

        RS = glRepSSP(glReport.ID)

        Dim sSplit() As String
        'Show Header
        sSplit = Split(RS.Header(1), "*")
        Call ShowPlayerHeader(sSplit)


        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim c As Integer
        Dim LstRow As Integer
        Dim PS As c_Stats1_COL
        Dim S As String
        Dim ASt As Integer
        Dim HDP As Integer
        Dim HStat As Single
        Dim Tm As Integer

        ' Players are written in the order held in glSortNo, starting at index 1.
        For i = 1 To UBound(glSortNo)
            PS = glPStats(glSortNo(i))

            S = fGetNameP(PS.Data(0))
            Call HTMLTR()
            Call HTMLPrint("<td align=left width=150><FONT color=" & glBlack & ">" & S & "</FONT></td>")
            Call HTMLTextR(fGetTeamP(PS.Data(0)))

            LstRow = Len(RS.Stats) / 3
            For j = 1 To LstRow
                ' Column j reads characters 1 + (j - 1) * 3 to + 2 of Stats, so j = 2 takes
                ' characters 4 to 6.
                ASt = Val(Mid(RS.Stats, 1 + (j - 1) * 3, 3))
                HDP = Val(Mid(RS.DP, j, 1))
                HStat = 0

                HStat = PS.Data(ASt)
                S = Format(HStat, "#,###,##0")
                ' The DP digits select the format. 1 gives one decimal. 2 and 5 scale by 100, so
                ' 0.625 shows as 62.5. 3, 4 and 9 print a pair joined with the neighbouring stat
                ' at +1, -5 or -1. Any other digit gives a whole number with thousands separators.
                Select Case HDP
                    Case 1
                        S = Format(HStat, "#,##0.0")
                    Case 2, 5
                        HStat = HStat * 100
                        S = Format(HStat, "#,##0.0")
                    Case 3
                        S = Format(HStat, "") & "-" & Format(PS.Data(ASt + 1), "")
                    Case 4
                        S = Format(HStat, "") & "-" & Format(PS.Data(ASt - 5), "")
                    Case 9
                        S = Format(HStat, "") & "-" & Format(PS.Data(ASt - 1), "")
                End Select

                Call HTMLTextR(S)

            Next
            Call HTMLTRE()
            PS = Nothing
        Next

        'Show Totals
        Call HTMLTR()
        Call HTMLPrint("<td align=left colspan=2><FONT color=" & glBlack & "><B>Totals</B></FONT></td>")
        Tm = 0
        ' Team filters above 200 point past the team list. With 11 teams and filter 203, Tm is 13.
        If glReport.Filter > 200 Then
            Tm = (glTeamDB.Count - 1) + glReport.Filter - 200
        End If

        LstRow = Len(RS.Stats) / 3
        ' The column count still comes from Stats, but the codes are read from TStats, so TStats
        ' needs at least as many codes.
        For i = 1 To LstRow
            ASt = Val(Mid(RS.TStats, 1 + (i - 1) * 3, 3))
            HDP = Val(Mid(RS.DP, i, 1))
            HStat = 0

            HStat = glTStatsO(ASt, Tm)
            S = Format(HStat, "#,###,##0")
            Select Case HDP
                Case 1
                    S = Format(HStat, "#,##0.0")
                Case 2, 5
                    HStat = HStat * 100
                    S = Format(HStat, "#,##0.0")
                Case 3
                    S = Format(HStat, "") & "-" & Format(glTStatsO(ASt + 1, Tm), "")
                Case 4
                    S = Format(HStat, "") & "-" & Format(glTStatsO(ASt - 5, Tm), "")
                Case 9
                    S = Format(HStat, "") & "-" & Format(glTStatsO(ASt - 1, Tm), "")
            End Select

            ' For code -41 with the college option, the total shows as one tenth of the value with
            ' one decimal, and this replaces the DP format.
            If ASt = -41 And glUserOpt.College = True Then
                S = Format(HStat / 10, "#,##0.0")
            End If

            Call HTMLPrint("<td align=right><FONT color=" & glBlack & "><B>" & S & "</B></FONT></td>")

        Next
        Call HTMLTRE()

        Call HTMLTABLEE()
        Call HTMLPrint("</body>")
        Call HTMLPrint("</html>")
        ' This closes the file that ShowPlayerHeader opened.
        Call CloseHTMLFile()

    End Sub

End Module
