''' <summary>
''' Draws a two-page landscape team roster through PrintDocument events. The first page holds a
''' title row, a team ratings line and offensive and special-team player tables; the second holds
''' the title again, with line groups on the left and defensive groups on the right. c_PrintRoster's
''' BeginPrint resets the page counter, and its PrintPage handler measures the sheet, sets the
''' module-level margins, width and row height, then calls PrintRoster or PrintDefRoster. Every
''' player-table routine refills the shared glSortNo list through GetRosterPlayers or GetRosterDef
''' just before reading it, so each fill replaces the previous section's list. All text lands at
''' mTMargin + mRowH * mThisRow, and mThisRow is shared, so each section starts wherever the
''' previous one left the row counter.
''' </summary>
Module Print_Roster
    ''' <summary>
    ''' Height of one printed row. PrintPage sets it for each page from the usable height divided by
    ''' the number of rows that page needs.
    ''' </summary>
    Private mRowH As Single
    ''' <summary>
    ''' Usable horizontal width after both margins and hard margins. The tables divide it into 30
    ''' column units, and the team line divides it into 20.
    ''' </summary>
    Private mPrintWidth As Integer
    ''' <summary>
    ''' Current row index shared by every section. Sections add 2 before their header and 1 per
    ''' player row, so the call order sets the vertical layout.
    ''' </summary>
    Private mThisRow As Integer
    ''' <summary>
    ''' Left and top offsets, copied from the page margins in PrintPage before any drawing.
    ''' </summary>
    Private mLMargin As Integer, mTMargin As Integer
    ''' <summary>
    ''' Base font size for table text; the title row uses mFont + 3.
    ''' </summary>
    Private mFont As Integer = 8
    Private mTeam As Integer = 0
    ''' <summary>
    ''' Page counter. BeginPrint sets it to 1 and every PrintPage adds 1, so its value picks which
    ''' body to draw and whether another page follows.
    ''' </summary>
    Private mPage As Integer = 0

    ''' <summary>
    ''' Body of page two. It draws the same title row as PrintRoster, then the offensive line groups
    ''' in grid units 0 to 12 and the defensive groups from unit 13 rightwards.
    ''' </summary>
    Public Sub PrintDefRoster(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim Text As String = ""
        mThisRow = 0
        Text = glTeamDB(glGlobal.Team).Year & " " & Trim(glTeamDB(glGlobal.Team).AKA) & " Team Roster"
        ' The record is wins-losses, plus ties only when there are any: 10 wins and 6 losses give
        ' "10-6", and one tie more gives "10-6-1".
        Dim sRecord As String = Format$(glTeamDB(glGlobal.Team).win) & "-" & Format$(glTeamDB(glGlobal.Team).Loss)
        If glTeamDB(glGlobal.Team).Tie > 0 Then sRecord &= "-" & Format$(glTeamDB(glGlobal.Team).Tie)
        ' Appends the record and StatsO(1)-StatsD(1) in brackets, for example "(10-6, 350-280)".
        Text &= " (" & sRecord & ", " & Format$(glTeamDB(glGlobal.Team).StatsO(1)) & "-" & Format$(glTeamDB(glGlobal.Team).StatsD(1)) & ")"
        ' Title goes at the horizontal midpoint of the usable width on row 0, three sizes above
        ' table text.
        Print_General.PrintTextC(e, Text, mLMargin + mPrintWidth / 2, mTMargin + mRowH * mThisRow, True, False, False, mFont + 3, mRowH)

        ' The global year shares row 0 with the title, at the left margin.
        Print_General.PrintText(e, glGlobal.Year, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont + 3, mRowH)
        mThisRow += 2
        ' Both table routines reset mThisRow to 0 themselves. Their first group still starts at
        ' row 2 because each group adds 2 before its label.
        PrintRosterOL(e)
        PrintRosterDef(e)
    End Sub
    ''' <summary>
    ''' Prints up to four line groups, fetched with GetRosterDef(1) to GetRosterDef(4), in the left
    ''' part of page two. A group whose list is empty is skipped together with its label and
    ''' spacing.
    ''' </summary>
    Public Sub PrintRosterOL(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim wid As Single, i As Integer, Text As String, j As Integer, cols() As String
        ' Starts from row 0, as PrintRosterDef does, so the left and right tables begin on the
        ' same row.
        mThisRow = 0
        ' The page is split into 30 column units; a usable width of 1020 gives units of 34.
        wid = mPrintWidth / 30
        For i = 1 To 4
            ' Fills glSortNo with indices into glDefDB for group i. The list is read from index 1
            ' to UBound, so UBound equals the player count.
            GetRosterDef(i)
            ' A UBound of 0 means the group has no players, and nothing is printed or spaced for
            ' it.
            If UBound(glSortNo) > 0 Then
                mThisRow += 2
                ' "*" is the split delimiter, so the star column header is written as "_" and
                ' swapped for "*" after splitting.
                cols = Split("ST*_*Run*Pass*Inj*IN*OUT*PV", "*")
                cols(1) = "*"
                Text = ""
                Text = "CENTERS"
                If i = 2 Then Text = "GUARDS"
                If i = 3 Then Text = "TACKLES"
                If i = 4 Then Text = "OFFENSIVE LINE"

                ' Group label at unit 0. Header j goes at unit 5 + j, so the eight headers fill
                ' units 5 to 12 and line up with the data cells below.
                Print_General.PrintText(e, Text, mLMargin + wid * 0, mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
                For j = 0 To UBound(cols)
                    Print_General.PrintTextC(e, cols(j), mLMargin + wid * (5 + j), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
                Next j
                For j = 1 To UBound(glSortNo)
                    mThisRow += 1
                    ' The Starter and Star arrays are read at index 0 here. PrintRosterDef reads
                    ' the same arrays at index 1.
                    With glDefDB(glSortNo(j))
                        ' Name cell: trimmed first and last name followed by whatever fGetPYear
                        ' returns for the UID.
                        Text = Trim(.cName) & " " & Trim(.sName) & fGetPYear(.UID, False)
                        Print_General.PrintText(e, Text, mLMargin + wid * 0, mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                        Text = ""
                        ' Starter flag prints "Y" under ST, or stays blank.
                        If .Def.Starter(0) Then Text = "Y"
                        Print_General.PrintTextC(e, Text, mLMargin + wid * 5, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        Text = ""
                        ' A Star value of 1 prints one asterisk and 2 prints two. Any other value
                        ' leaves the cell empty.
                        If .Def.Star(0) = 1 Then Text = "*"
                        If .Def.Star(0) = 2 Then Text = "**"

                        Print_General.PrintTextC(e, Text, mLMargin + wid * 6, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        ' Run and pass values print even when zero, unlike the Inj, IN and OUT
                        ' cells, which stay blank at zero or below.
                        Text = Format$(.Def.RunOff)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * 7, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        Text = Format$(.Def.PROff)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * 8, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        Text = ""
                        ' Injury rating at unit 9, blank unless above zero.
                        If .InjRat > 0 Then Text = Format$(.InjRat)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * 9, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        Text = ""
                        ' IN and OUT at units 10 and 11 follow the same blank-unless-positive
                        ' rule.
                        If .GIn > 0 Then Text = Format$(.GIn)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * 10, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        Text = ""
                        If .GOut > 0 Then Text = Format$(.GOut)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * 11, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        ' PV always prints, at unit 12, the last column of the left half.
                        Text = Format$(.PV)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * 12, mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    End With
                Next j
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Prints the seven defensive groups, GetRosterDef(5) to GetRosterDef(11), with every x
    ''' position shifted right by col = 13 units.
    ''' </summary>
    Public Sub PrintRosterDef(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim wid As Single, i As Integer, Text As String, j As Integer, cols() As String, col As Integer
        ' Restarts at row 0 to line up with PrintRosterOL, which has already used the left half of
        ' the same rows.
        mThisRow = 0
        wid = mPrintWidth / 30
        ' With the 13-unit offset, the label sits at unit 13 and header j at 18 + j, so the eleven
        ' headers span units 18 to 28.
        col = 13
        For i = 1 To 7
            ' Loop index i picks group i + 4 and label sub1(i - 1). For example, i = 1 fetches
            ' group 5 and labels it DEFENSIVE ENDS, and i = 7 fetches group 11 as DEFENSIVE BACKS.
            GetRosterDef(i + 4)
            If UBound(glSortNo) > 0 Then
                mThisRow += 2
                cols = Split("ST*_*Run*PC*LPC*Int*Sack*Inj*IN*OUT*PV", "*")
                ' Same placeholder swap as in PrintRosterOL, because "*" cannot appear inside the
                ' split string.
                cols(1) = "*"
                Dim sub1() As String = Split("DEFENSIVE ENDS*DEFENSIVE TACKLES*DEFENSIVE LINE*LINEBACKERS*CORNERBACKS*SAFETIES*DEFENSIVE BACKS", "*")

                Text = sub1(i - 1)
                Print_General.PrintText(e, Text, mLMargin + wid * (0 + col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
                For j = 0 To UBound(cols)
                    Print_General.PrintTextC(e, cols(j), mLMargin + wid * (5 + j + col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
                Next j
                For j = 1 To UBound(glSortNo)
                    mThisRow += 1
                    With glDefDB(glSortNo(j))
                        Text = Trim(.cName) & " " & Trim(.sName) & fGetPYear(.UID, False)
                        Print_General.PrintText(e, Text, mLMargin + wid * (0 + col), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)

                        ' Blank cells here hold three spaces rather than an empty string; either
                        ' way nothing visible is drawn.
                        Text = "   "
                        ' Index 1 of Starter and Star holds the defensive values, while
                        ' PrintRosterOL reads index 0.
                        If .Def.Starter(1) Then Text = "Y"
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (5 + col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        Text = "   "
                        If .Def.Star(1) = 1 Then Text = "*"
                        If .Def.Star(1) = 2 Then Text = "**"

                        Print_General.PrintTextC(e, Text, mLMargin + wid * (6 + col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        Text = "   "
                        ' Each of the five defensive ratings (run, PC, LPC, interception, sack)
                        ' stays blank unless it is above zero.
                        If .Def.RunDef > 0 Then Text = Format$(.Def.RunDef)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (7 + col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                        Text = "   "
                        If .Def.PCDef > 0 Then Text = Format$(.Def.PCDef)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (8 + col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        Text = "   "
                        If .Def.LPCDef > 0 Then Text = Format$(.Def.LPCDef)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (9 + col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        Text = "   "
                        If .Def.IntDef > 0 Then Text = Format$(.Def.IntDef)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (10 + col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        Text = "   "
                        If .Def.SackDef > 0 Then Text = Format$(.Def.SackDef)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (11 + col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        Text = "   "
                        ' Injury rating at unit 25, with IN and OUT at 26 and 27 printing only
                        ' when positive.
                        If .InjRat > 0 Then Text = Format$(.InjRat)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (12 + col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        Text = ""
                        If .GIn > 0 Then Text = Format$(.GIn)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (13 + col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        Text = ""
                        If .GOut > 0 Then Text = Format$(.GOut)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (14 + col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)

                        ' PV always prints, at unit 28, the rightmost column.
                        Text = Format$(.PV)
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (15 + col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    End With
                Next j
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Body of page one. It draws the title row, then the team line and seven player sections in
    ''' fixed order, and each section continues from the row the previous one ended on.
    ''' </summary>
    Public Sub PrintRoster(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim Text As String = ""
        mThisRow = 0
        ' Title row is built the same way as in PrintDefRoster: year, trimmed AKA, the record and
        ' the two StatsO(1)/StatsD(1) totals.
        Text = glTeamDB(glGlobal.Team).Year & " " & Trim(glTeamDB(glGlobal.Team).AKA) & " Team Roster"
        Dim sRecord As String = Format$(glTeamDB(glGlobal.Team).win) & "-" & Format$(glTeamDB(glGlobal.Team).Loss)
        If glTeamDB(glGlobal.Team).Tie > 0 Then sRecord &= "-" & Format$(glTeamDB(glGlobal.Team).Tie)
        Text &= " (" & sRecord & ", " & Format$(glTeamDB(glGlobal.Team).StatsO(1)) & "-" & Format$(glTeamDB(glGlobal.Team).StatsD(1)) & ")"
        Print_General.PrintTextC(e, Text, mLMargin + mPrintWidth / 2, mTMargin + mRowH * mThisRow, True, False, False, mFont + 3, mRowH)

        Print_General.PrintText(e, glGlobal.Year, mLMargin, mTMargin + mRowH * mThisRow, True, False, False, mFont + 3, mRowH)
        ' Leaves row 1 empty. PrintRosterTeam does not reset mThisRow, so the team block starts on
        ' row 2.
        mThisRow += 2
        PrintRosterTeam(e)
        ' Each player section adds 2 rows first. With the team block on rows 2 to 4, the
        ' quarterback header lands on row 6.
        PrintRosterQB(e)
        PrintRosterRB(e)
        PrintRosterWR(e)
        PrintRosterKR(e)
        PrintRosterPR(e)
        PrintRosterK(e)
        PrintRosterP(e)
    End Sub
    ''' <summary>
    ''' Prints a two-row header and one row of team values on a 20-unit grid. The last value is the
    ''' summed PV of the team's players.
    ''' </summary>
    Public Sub PrintRosterTeam(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim Text As String = ""
        ' Splits into "Run", five empty strings, "Off", "Off", "Def", "Def". Printed at unit i + 1
        ' above the second header row, they form two-line labels: Run/Def at unit 1 and Off/Fum,
        ' Off/Lose, Def/Fum, Def/Rec at units 7 to 10.
        Dim cols() As String = Split("Run******Off*Off*Def*Def", "*")
        Dim wid As Single, i As Integer, Tot As Integer
        ' Wider units than the player tables, 20 across instead of 30, leaving room for the longer
        ' values.
        wid = mPrintWidth / 20
        For i = 0 To UBound(cols)
            Print_General.PrintTextC(e, cols(i), mLMargin + wid * (i + 1), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        Next i
        mThisRow += 1


        ' College mode inserts SOS after Pen. This pushes CGF, RZ, KR, PR and PV one unit right,
        ' and value cases 13 to 18 shift the same way.
        If glUserOpt.College Then
            cols = Split("Def*PC%*LPD*Yds*Int*Sack*Fum*Lose*Fum*Rec*Pen*SOS*CGF*RZ*KR*PR*PV", "*")
        Else
            cols = Split("Def*PC%*LPD*Yds*Int*Sack*Fum*Lose*Fum*Rec*Pen*CGF*RZ*KR*PR*PV", "*")
        End If
        For i = 0 To UBound(cols)
            Print_General.PrintTextC(e, cols(i), mLMargin + wid * (i + 1), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
        Next i
        ' The value row is the row after the second header, and mThisRow is left pointing at it.
        mThisRow += 1
        ' Tot adds the PV of every glPlayersDB entry on the current team. It also adds each
        ' glDefDB entry on the team whose CrossSkill is False. Both loops start at index 1.
        Tot = 0
        For i = 1 To glPlayersDB.Count - 1
            If glPlayersDB(i).Team = glGlobal.Team Then Tot += glPlayersDB(i).PV
        Next i
        For i = 1 To glDefDB.Count - 1
            If glDefDB(i).Team = glGlobal.Team And glDefDB(i).CrossSkill = False Then Tot += glDefDB(i).PV
        Next i
        With glTeamDB(glGlobal.Team)
            ' Value i is printed at unit i - 1, so i = 2 sits under header index 0 (Def) at unit
            ' 1, and i = 12 sits under Pen at unit 11.
            For i = 2 To 18
                Text = ""
                Select Case i
                    Case 1 : Text = fGetTT(.Type)
                    ' "#0.0" gives one decimal with at least one whole digit, so 12 prints as
                    ' "12.0".
                    Case 2 : Text = Format$(.RunDef, "#0.0")
                    Case 3 : Text = Format$(.PC, "#0.0")
                    ' Two values joined by a slash, for example "3.0/1.5".
                    Case 4 : Text = Format$(.MLPD, "#0.0") & "/" & Format$(.LPD, "#0.0")
                    Case 5 : Text = Trim$(.Yds)
                    Case 6 : Text = Format$(.Intercept, "#0.0")
                    Case 7 : Text = Format$(.Sack, "#0.0")
                    ' Fumble count plus FumbleAdj, shown as a whole number.
                    Case 8 : Text = Format$(.OffFumb + .FumbleAdj, "#0")
                    Case 9 : Text = Format$(.OffFumbL, "#0.0")
                    Case 10 : Text = Format$(.DefFumb, "#0.0")
                    Case 11 : Text = Format$(.DefFumbL, "#0.0")
                    Case 12 : Text = Format$(.Pen)
                    ' At unit 12, college mode shows SAGSOS with two decimals under SOS; otherwise
                    ' CGF with one decimal under CGF.
                    Case 13
                        If glUserOpt.College Then
                            Text = Format$(.SAGSOS, "#0.00")
                        Else
                            Text = Format$(.CGF, "#0.0")
                        End If
                    Case 14
                        If glUserOpt.College Then
                            Text = Format$(.CGF, "#0.0")
                        Else
                            Text = Format$(.YPP, "#0.0")
                        End If
                    Case 15
                        If glUserOpt.College Then
                            Text = Format$(.YPP, "#0.0")
                        Else
                            Text = Format$(.KOR, "#0.0")
                        End If
                    Case 16
                        If glUserOpt.College Then
                            Text = Format$(.KOR, "#0.0")
                        Else
                            Text = Format$(.PR, "#0.0")
                        End If
                    Case 17
                        If glUserOpt.College Then
                            Text = Format$(.PR, "#0.0")
                        Else
                            ' Outside college mode Tot is printed at i = 17, unit 16, under PV. In
                            ' college mode it moves to i = 18, unit 17. "#,##0" adds thousands
                            ' separators, so 12345 prints as "12,345".
                            Text = Format$(Tot, "#,##0")
                        End If
                    Case 18 : If glUserOpt.College Then Text = Format$(Tot, "#,##0") Else Text = ""

                End Select
                ' Position uses the same i - 1 unit mapping for every case, which keeps each value
                ' under the header shifted by the college switch.
                Print_General.PrintTextC(e, Text, mLMargin + wid * (i + 1 - 2), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
            Next i
        End With 'glTeamDB(glGlobal.Team)
    End Sub
    ''' <summary>
    ''' Quarterback table. It fills glSortNo with GetRosterPlayers(1), then prints one header row
    ''' and one row of 22 cells per player.
    ''' </summary>
    Public Sub PrintRosterQB(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim i As Integer, col As Integer
        Dim cols() As String, wid As Single, Text As String, j As Integer
        wid = mPrintWidth / 30
        GetRosterPlayers(1)
        mThisRow += 2
        col = 0
        ' The trailing delimiter yields a 23rd, empty header, which is drawn at unit 28.
        cols = Split("AGE*INJ*IN*OUT*PV*QUARTERBACKS*ATTs*LPC*MLPC*MPC*MSPC*SPC*INT*HUR*SCR*SACK*RZP*RPG*RAT*SCR*LGR*WH*", "*")
        For i = 0 To UBound(cols)
            ' Indices 0 to 5 go to units 1 to 6, and later indices jump to i + 6. This gives the
            ' name at unit 6 the space up to unit 11 before ATTs at unit 12.
            Select Case i
                Case 0 To 5 : col = i + 1
                Case Else : col = i + 6
            End Select
            ' Only the name header and name cells use PrintText; every other cell uses PrintTextC.
            If i = 5 Then
                Print_General.PrintText(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            Else
                Print_General.PrintTextC(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            End If
        Next i
        ' Rows come from glSortNo indices 1 to UBound into glPlayersDB. With an empty list, only
        ' the header prints.
        For j = 1 To UBound(glSortNo)
            mThisRow += 1
            With glPlayersDB(glSortNo(j))
                For i = 0 To 21
                    ' Reset for every cell, so a case whose condition fails prints blank instead
                    ' of the previous cell's text.
                    Text = ""
                    Select Case i
                        Case 0
                            If .Age > 0 Then Text = Format(.Age)
                        Case 1
                            If .InjRat > 0 Then Text = Format(.InjRat)
                        Case 2
                            If .GIn > 0 Then Text = Format$(.GIn)
                        Case 3
                            If .GOut > 0 Then Text = Format$(.GOut)
                        Case 4 : Text = Format(.PV)

                        Case 5 : Text = Trim(.cName) & " " & Trim(.sName) & fGetPYear(.UID, False)
                        Case 6 : Text = Format(.QB.ATTS)
                        ' Indices 7 to 11 read QB.PC(1) to QB.PC(5), under LPC, MLPC, MPC, MSPC
                        ' and SPC, each rounded to one decimal.
                        Case 7 To 11 : Text = Format$(Math.Round(.QB.PC(i - 6), 1), "#0.0")
                        Case 12 : Text = Format$(Math.Round(.QB.Intercept, 1), "#0.0")
                        ' Hurry value is passed through fGetQBHUR with the current team before
                        ' printing.
                        Case 13 : Text = Format$(fGetQBHUR(.QB.BaseHUR, glGlobal.Team))
                        Case 14 : Text = Format$(.QB.SCR)
                        Case 15 : Text = Format$(.QB.Sack, "#0.0")
                        Case 16 : Text = Format$(.QB.RZP, "#0.0")
                        Case 17
                            ' With RPG 5, RPGAdd 1 and RPGS 1, the text becomes "4-5s". With
                            ' neither flag set, it is just "5".
                            Text = Format$(.RB.RPG)
                            If .RB.RPGAdd = 1 Then Text = CStr(.RB.RPG - 1) & "-" & Text
                            If .RB.RPGS = 1 Then Text &= "s"
                        Case 18
                            ' Run rating appears only when RPG is above zero. It is the
                            ' team-adjusted rating, then "*" when RatA is 1, then a lowercase
                            ' letter from Sneak: 4.5 with Sneak 3 gives "4.5c".
                            If .RB.RPG > 0 Then
                                Text = Format$(fGetRun(.RB.BaseRat, glGlobal.Team), "##0.0")
                                If .RB.RatA = 1 Then Text &= "*"
                                Text &= LCase(Chr(.QBRB.Sneak + 64))
                            End If
                        Case 19
                            Text = Format$(.QBRB.Runs, "#0.0")
                        Case 20
                            ' Long-gain value, with "db" appended when LGRD is 1.
                            Text = Format$(.RB.LGR)
                            If .RB.LGRD = 1 Then Text &= "db"


                        ' WH maps 1 to "a", 2 to "b" and so on; zero leaves the cell blank.
                        Case 21 : If .RB.WH > 0 Then Text = Chr(.RB.WH + 96)
                    End Select
                    ' Same index-to-unit mapping as the header loop, so every value lands under
                    ' its heading.
                    Select Case i
                        Case 0 To 5 : col = i + 1
                        Case Else : col = i + 6
                    End Select
                    If i = 5 Then
                        Print_General.PrintText(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    Else
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    End If
                Next i
            End With 'glPlayersDB(glSortNo(j))
        Next j
    End Sub
    ''' <summary>
    ''' Running back table from GetRosterPlayers(2). When fOutRun() is true, IN and OUT run-rating
    ''' columns are placed at units 16 and 17, and every later column moves two units right.
    ''' </summary>
    Public Sub PrintRosterRB(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim i As Integer, col As Integer
        Dim cols() As String, wid As Single, j As Integer
        wid = mPrintWidth / 30
        GetRosterPlayers(2)
        mThisRow += 2
        col = 0
        cols = Split("AGE*INJ*IN*OUT*PV*RUNNING BACKS*POS*RPG*FUM*RAT*LGR*WH*CPG*PRR*PCR*YDS*LGR*F*%*Y*Fum", "*")
        ' The fOutRun() header list adds IN and OUT after RAT, growing from 21 to 23 entries.
        If fOutRun() Then cols = Split("AGE*INJ*IN*OUT*PV*RUNNING BACKS*POS*RPG*FUM*RAT*IN*OUT*LGR*WH*CPG*PRR*PCR*YDS*LGR*F*%*Y*Fum", "*")

        For i = 0 To UBound(cols)
            Select Case i
                Case 0 To 5 : col = i + 1
                Case Else : col = i + 6
            End Select
            If i = 5 Then
                Print_General.PrintText(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            Else
                Print_General.PrintTextC(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            End If
        Next i
        For j = 1 To UBound(glSortNo)
            mThisRow += 1

            With glPlayersDB(glSortNo(j))
                ' The cell loop runs to 22, or to 24 when the extra columns are on.
                Dim iLast As Integer = 22
                If fOutRun() Then iLast = 24
                For i = 0 To iLast
                    Dim lp As Integer = 0
                    ' Declared with initialisers inside the loop, so s starts as three spaces for
                    ' every cell. Only s is printed.
                    Dim Text As String = "", s As String = "   ", pc As String = "C", b As Boolean = False


                    ' check is the target unit. It defaults to i + 1, which covers the first six
                    ' cells, and later cases override it.
                    Dim check As Integer = i + 1
                    Select Case i
                        Case 0
                            If .Age > 0 Then s = Format(.Age)
                        Case 1
                            If .InjRat > 0 Then s = Format(.InjRat)
                        Case 2
                            If .GIn > 0 Then s = Format$(.GIn)
                        Case 3
                            If .GOut > 0 Then s = Format$(.GOut)
                        Case 4 : s = Format(.PV)
                        Case 5 : s = Trim(.cName) & " " & Trim(.sName) & fGetPYear(.UID, False)
                        ' From POS onwards the unit is i + 6, matching the header mapping, so POS
                        ' lands at unit 12.
                        Case 6 : s = fGetPosShort(.RB.Pos, .Team) : check = i + 6
                        Case 7
                            s = Format(.RB.RPG)
                            If .RB.RPGAdd = 1 Then s = CStr(.RB.RPG - 1) & "-" & s
                            If .RB.RPGS = 1 Then s &= "s"
                            check = i + 6
                        Case 8
                            s = Format(.RB.FumbRat)
                            ' Fumble equal to -1 blanks the fumble rating cell.
                            If .RB.Fumble = -1 Then s = ""
                            check = i + 6
                        Case 9
                            If .RB.RPG > 0 Then
                                s = Format$(fGetRun(.RB.BaseRat, glGlobal.Team), "###.0")
                                If .RB.RatA = 1 Then s &= "*"
                                ' RatTD 1 appends "a+". Other values append Chr(RatTD + 63) in
                                ' lowercase, so 2 gives "a" and 3 gives "b": rating 5.0 with RatA
                                ' 1 and RatTD 2 prints "5.0*a".
                                If .RB.RatTD = 1 Then s &= "a+" Else s &= LCase(Chr(.RB.RatTD + 63))
                            End If
                            check = i + 6
                        Case 10
                            If .RB.RPG > 0 Then
                                s = Format$(.RB.LGR)
                                If .RB.LGRD = 1 Then s &= "db"
                            End If
                            check = i + 6
                            ' LGR at i = 10 normally goes to unit 16. With fOutRun() it moves to
                            ' 18, after the IN and OUT headers at 16 and 17; every case from here
                            ' to 20 shifts the same way.
                            If fOutRun() Then check += 2

                        Case 11
                            If .RB.RPG > 0 Then s = LCase(Chr(.RB.WH + 64))
                            check = i + 6
                            If fOutRun() Then check += 2

                        Case 12
                            If .Rec.CPG > 0 Then
                                ' Receiving cells for a back stay blank unless CPG is above zero.
                                ' The CPG text uses the same RPG-style "n-1-n" and "s" decoration.
                                s = Format(.Rec.CPG)
                                If .Rec.CPGAdd = 1 Then s = CStr(.Rec.CPG - 1) & "-" & s
                                If .Rec.CPGS = 1 Then s &= "s"
                            End If
                            check = i + 6
                            If fOutRun() Then check += 2

                        Case 13
                            ' PRR maps 1 to "a", 2 to "b" and so on.
                            If .Rec.CPG > 0 Then s = LCase(Chr(.Rec.PRR + 64))
                            check = i + 6
                            If fOutRun() Then check += 2
                        Case 14
                            If .Rec.CPG > 0 Then s = Format(.Rec.PCRS) & " / " & Format(.Rec.PCRL)
                            check = i + 6
                            If fOutRun() Then check += 2

                        Case 15
                            If .Rec.CPG > 0 Then
                                s = Format(.Rec.Yds(1))
                                ' A range shows only when the two yard values differ by more than
                                ' 1: Yds(0) 3 and Yds(1) 7 give "3-7", while 6 and 7 give "7".
                                ' fGetYdsPM's text is appended either way.
                                If .Rec.Yds(1) - .Rec.Yds(0) > 1 Then s = CStr(.Rec.Yds(0)) & "-" & s
                                s &= fGetYdsPM(.Rec.YDSPM)
                            End If
                            check = i + 6
                            If fOutRun() Then check += 2

                        Case 16
                            If .Rec.CPG > 0 Then s = Format$(.Rec.LGR)

                            check = i + 6
                            If fOutRun() Then check += 2

                        Case 17 : s = Format$(.RB.OptionF)
                            check = i + 6
                            If fOutRun() Then check += 2

                        Case 18

                            ' OptionP shows only for players with OptionF above zero.
                            If .RB.OptionF > 0 Then s = Format$(.RB.OptionP) Else s = ""
                            check = i + 6
                            If fOutRun() Then check += 2

                        Case 19
                            ' OptionY maps to an uppercase letter: 1 gives "A".
                            If .RB.OptionY > 0 Then s = Chr(64 + .RB.OptionY)
                            check = i + 6
                            If fOutRun() Then check += 2

                        Case 20
                            ' A negative Fumble prints "N/A"; zero or above prints the number.
                            If .RB.Fumble < 0 Then s = "N/A" Else s = Format$(.RB.Fumble)
                            check = i + 6
                            If fOutRun() Then check += 2

                        Case 21
                            ' IN and OUT go to fixed units 16 and 17 and fill only when fOutRun()
                            ' is true and RPG is above zero. While drafting, the raw
                            ' BaseRatI/BaseRatO prints; otherwise fGetRun adjusts it for the
                            ' current team.
                            If .RB.RPG > 0 And fOutRun() Then
                                If glGlobal.Drafting Then
                                    s = Format(.RB.BaseRatI)
                                Else
                                    s = Format$(fGetRun(.RB.BaseRatI, glGlobal.Team))
                                End If
                            End If
                            check = 16

                        Case 22
                            If .RB.RPG > 0 And fOutRun() Then
                                If glGlobal.Drafting Then
                                    s = Format(.RB.BaseRatO)
                                Else
                                    s = Format$(fGetRun(.RB.BaseRatO, glGlobal.Team))
                                End If
                            End If
                            check = 17
                    End Select
                    If i = 5 Then
                        Print_General.PrintText(e, s, mLMargin + wid * (check), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    Else
                        Print_General.PrintTextC(e, s, mLMargin + wid * (check), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    End If
                Next i
            End With 'glPlayersDB(glSortNo(j))
        Next j
    End Sub
    ''' <summary>
    ''' Receiver table from GetRosterPlayers(3), using the same header, mapping and
    ''' PrintText/PrintTextC split as the other sections.
    ''' </summary>
    Public Sub PrintRosterWR(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim i As Integer, col As Integer
        Dim cols() As String, wid As Single, j As Integer
        wid = mPrintWidth / 30
        mThisRow += 2
        col = 0
        GetRosterPlayers(3)
        ' Fourteen headers, drawn at units 1 to 6 and 12 to 19.
        cols = Split("AGE*INJ*IN*OUT*PV*RECEIVERS*POS*CPG*PRR*PCR*YDS*LGR*EAR*RZ", "*")
        For i = 0 To UBound(cols)
            Select Case i
                Case 0 To 5 : col = i + 1
                Case Else : col = i + 6
            End Select
            If i = 5 Then
                Print_General.PrintText(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            Else
                Print_General.PrintTextC(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            End If
        Next i
        For j = 1 To UBound(glSortNo)
            mThisRow += 1
            With glPlayersDB(glSortNo(j))
                For i = 0 To 16
                    Dim Text As String = ""
                    Dim b As Boolean = False
                    Select Case i
                        Case 0 : If .Age > 0 Then Text = Format(.Age)
                        Case 1 : If .InjRat > 0 Then Text = Format(.InjRat)
                        Case 2 : If .GIn > 0 Then Text = Format$(.GIn)
                        Case 3 : If .GOut > 0 Then Text = Format$(.GOut)
                        Case 4 : Text = Format(.PV)
                        Case 5 : Text = Trim(.cName) & " " & Trim(.sName) & fGetPYear(.UID, False)
                        Case 6 : Text = fGetPosShort(.Rec.Pos, .Team)
                        Case 7
                            ' All receiving cells from CPG to LGR stay blank for a player whose
                            ' CPG is zero.
                            If .Rec.CPG > 0 Then
                                Text = Format(.Rec.CPG)
                                If .Rec.CPGAdd = 1 Then Text = CStr(.Rec.CPG - 1) & "-" & Text
                                If .Rec.CPGS = 1 Then Text &= "s"
                            End If
                        Case 8 : If .Rec.CPG > 0 Then Text = LCase(Chr(.Rec.PRR + 64))
                        Case 9 : If .Rec.CPG > 0 Then Text = Format(.Rec.PCRS) & " / " & Format(.Rec.PCRL)
                        Case 10
                            If .Rec.CPG > 0 Then
                                Text = Format(.Rec.Yds(1))
                                If .Rec.Yds(1) - .Rec.Yds(0) > 1 Then Text = CStr(.Rec.Yds(0)) & "-" & Text
                                Text &= fGetYdsPM(.Rec.YDSPM)
                            End If
                        Case 11 : If .Rec.CPG > 0 Then Text = Format$(.Rec.LGR)
                        Case 12
                            If .Rec.EARFreq > 0 Then
                                ' EAR cell is frequency, then the letter at position EARRat in
                                ' "abcde", then a sign from EARPlus: EARFreq 3, EARRat 2 and
                                ' EARPlus 1 give "3b+".
                                Text = Mid("abcde", .Rec.EARRat, 1)
                                If .Rec.EARPlus = -1 Then Text &= "-"
                                If .Rec.EARPlus = 1 Then Text &= "+"
                                Text = Format$(.Rec.EARFreq) & Text
                            End If
                        Case 13
                            ' RZRat gets "+" when RZPlus is 1 and "++" when it is 2, and is blank
                            ' unless RZRat is above zero.
                            If .Rec.RZRat > 0 Then
                                Text = Format$(.Rec.RZRat)
                                If .Rec.RZPlus = 1 Then Text &= "+"
                                If .Rec.RZPlus = 2 Then Text &= "++"
                            End If
                    End Select
                    Select Case i
                        Case 0 To 5 : col = i + 1
                        Case Else : col = i + 6
                    End Select
                    If i = 5 Then
                        Print_General.PrintText(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    Else
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    End If
                Next i
            End With 'glPlayersDB(glSortNo(j))
        Next j
    End Sub
    ''' <summary>
    ''' Kick returner table from GetRosterPlayers(4), with attempts, rating, touchdown and long-gain
    ''' cells after the shared first six.
    ''' </summary>
    Public Sub PrintRosterKR(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim i As Integer, col As Integer
        Dim cols() As String, wid As Single, j As Integer
        wid = mPrintWidth / 30
        mThisRow += 2
        col = 0
        GetRosterPlayers(4)
        cols = Split("AGE*INJ*IN*OUT*PV*KICK RETURNERS*ATT*RAT*TD*LGR", "*")
        For i = 0 To UBound(cols)
            Select Case i
                Case 0 To 5 : col = i + 1
                Case Else : col = i + 6
            End Select
            If i = 5 Then
                Print_General.PrintText(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            Else
                Print_General.PrintTextC(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            End If
        Next i
        For j = 1 To UBound(glSortNo)
            mThisRow += 1
            With glPlayersDB(glSortNo(j))
                For i = 0 To 9
                    Dim Text As String = ""
                    Select Case i
                        Case 0 : If .Age > 0 Then Text = Format(.Age)
                        Case 1 : If .InjRat > 0 Then Text = Format(.InjRat)
                        Case 2 : If .GIn > 0 Then Text = Format$(.GIn)
                        Case 3 : If .GOut > 0 Then Text = Format$(.GOut)
                        Case 4 : Text = Format(.PV)
                        Case 5 : Text = Trim(.cName) & " " & Trim(.sName) & fGetPYear(.UID, False)
                        Case 6 : Text = Format$(.KR.KR_Att)
                        Case 7 : Text = Format$(.KR.Rat)
                        ' Touchdown cell prints "1-" before the value, so TD 20 gives "1-20"; zero
                        ' leaves it blank.
                        Case 8 : If .KR.TD > 0 Then Text = "1-" & Format$(.KR.TD)
                        ' LGR always prints, with "db" added when LGRD is 1.
                        Case 9 : Text = Format$(.KR.LGR) : If .KR.LGRD = 1 Then Text &= "db"
                    End Select
                    Select Case i
                        Case 0 To 5 : col = i + 1
                        Case Else : col = i + 6
                    End Select
                    If i = 5 Then
                        Print_General.PrintText(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    Else
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    End If
                Next i
            End With 'glPlayersDB(glSortNo(j))
        Next j
    End Sub
    ''' <summary>
    ''' Punt returner table from GetRosterPlayers(5). It mirrors PrintRosterKR with an extra FC
    ''' column after attempts.
    ''' </summary>
    Public Sub PrintRosterPR(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim i As Integer, col As Integer
        Dim cols() As String, wid As Single, j As Integer
        wid = mPrintWidth / 30
        mThisRow += 2
        col = 0
        GetRosterPlayers(5)
        cols = Split("AGE*INJ*IN*OUT*PV*PUNT RETURNERS*ATT*FC*RAT*TD*LGR", "*")
        For i = 0 To UBound(cols)
            Select Case i
                Case 0 To 5 : col = i + 1
                Case Else : col = i + 6
            End Select
            If i = 5 Then
                Print_General.PrintText(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            Else
                Print_General.PrintTextC(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            End If
        Next i
        For j = 1 To UBound(glSortNo)
            mThisRow += 1
            With glPlayersDB(glSortNo(j))
                For i = 0 To 10
                    Dim Text As String = ""
                    Select Case i
                        Case 0 : If .Age > 0 Then Text = Format(.Age)
                        Case 1 : If .InjRat > 0 Then Text = Format(.InjRat)
                        Case 2 : If .GIn > 0 Then Text = Format$(.GIn)
                        Case 3 : If .GOut > 0 Then Text = Format$(.GOut)
                        Case 4 : Text = Format(.PV)
                        Case 5 : Text = Trim(.cName) & " " & Trim(.sName) & fGetPYear(.UID, False)
                        Case 6 : Text = Format$(.PR.PR_Att)
                        Case 7 : Text = Format$(.PR.fc)
                        Case 8 : Text = Format$(.PR.Rat)
                        ' Same "1-" touchdown form as the kick returners, blank at zero.
                        Case 9 : If .PR.TD > 0 Then Text = "1-" & Format$(.PR.TD)
                        Case 10 : Text = Format$(.PR.LGR) : If .PR.LGRD = 1 Then Text &= "db"
                    End Select
                    Select Case i
                        Case 0 To 5 : col = i + 1
                        Case Else : col = i + 6
                    End Select
                    If i = 5 Then
                        Print_General.PrintText(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    Else
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    End If
                Next i
            End With 'glPlayersDB(glSortNo(j))
        Next j
    End Sub
    ''' <summary>
    ''' Kicker table from GetRosterPlayers(6). Each group of three cells (field goals, extra points,
    ''' kickoffs) prints only when that group's attempt count is above zero.
    ''' </summary>
    Public Sub PrintRosterK(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim i As Integer, col As Integer
        Dim cols() As String, wid As Single, j As Integer
        wid = mPrintWidth / 30
        mThisRow += 2
        col = 0
        GetRosterPlayers(6)
        cols = Split("AGE*INJ*IN*OUT*PV*KICKERS*FG#*RAT*LNG*XP#*RAT*KO#*TB*KOR", "*")
        For i = 0 To UBound(cols)
            Select Case i
                Case 0 To 5 : col = i + 1
                Case Else : col = i + 6
            End Select
            If i = 5 Then
                Print_General.PrintText(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            Else
                Print_General.PrintTextC(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            End If
        Next i
        For j = 1 To UBound(glSortNo)
            mThisRow += 1
            With glPlayersDB(glSortNo(j))
                For i = 0 To 13
                    Dim Text As String = ""
                    Select Case i
                        Case 0 : If .Age > 0 Then Text = Format(.Age)
                        Case 1 : If .InjRat > 0 Then Text = Format(.InjRat)
                        Case 2 : If .GIn > 0 Then Text = Format$(.GIn)
                        Case 3 : If .GOut > 0 Then Text = Format$(.GOut)
                        Case 4 : Text = Format(.PV)
                        Case 5 : Text = Trim(.cName) & " " & Trim(.sName) & fGetPYear(.UID, False)
                        ' With FG_Att at 0, FG#, RAT and LNG all stay blank even if R30 or LNG
                        ' hold values.
                        Case 6 : If .K.FG_Att > 0 Then Text = Format$(.K.FG_Att)
                        Case 7 : If .K.FG_Att > 0 Then Text = Format$(.K.R30)
                        Case 8 : If .K.FG_Att > 0 Then Text = Format$(.K.LNG)
                        Case 9 : If .K.XP_Att > 0 Then Text = Format$(.K.XP_Att)
                        Case 10 : If .K.XP_Att > 0 Then Text = Format$(.K.XP)
                        Case 11 : If .K.KO_Att > 0 Then Text = Format$(.K.KO_Att)
                        Case 12 : If .K.KO_Att > 0 Then Text = Format$(.K.TB)
                        Case 13 : If .K.KO_Att > 0 Then Text = Format$(.K.KOR)

                    End Select
                    Select Case i
                        Case 0 To 5 : col = i + 1
                        Case Else : col = i + 6
                    End Select
                    If i = 5 Then
                        Print_General.PrintText(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    Else
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    End If
                Next i
            End With 'glPlayersDB(glSortNo(j))
        Next j
    End Sub
    ''' <summary>
    ''' Punter table from GetRosterPlayers(7), with attempts, rating, long and blocks.
    ''' </summary>
    Public Sub PrintRosterP(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim i As Integer, col As Integer
        Dim cols() As String, wid As Single, j As Integer
        wid = mPrintWidth / 30
        mThisRow += 2
        col = 0
        GetRosterPlayers(7)
        cols = Split("AGE*INJ*IN*OUT*PV*PUNTERS*ATT*RAT*LNG*BLK", "*")
        For i = 0 To UBound(cols)
            Select Case i
                Case 0 To 5 : col = i + 1
                Case Else : col = i + 6
            End Select
            If i = 5 Then
                Print_General.PrintText(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            Else
                Print_General.PrintTextC(e, cols(i), mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, True, mFont, mRowH)
            End If
        Next i
        For j = 1 To UBound(glSortNo)
            mThisRow += 1
            With glPlayersDB(glSortNo(j))
                For i = 0 To 13
                    Dim Text As String = ""
                    Select Case i
                        Case 0 : If .Age > 0 Then Text = Format(.Age)
                        Case 1 : If .InjRat > 0 Then Text = Format(.InjRat)
                        Case 2 : If .GIn > 0 Then Text = Format$(.GIn)
                        Case 3 : If .GOut > 0 Then Text = Format$(.GOut)
                        Case 4 : Text = Format(.PV)
                        Case 5 : Text = Trim(.cName) & " " & Trim(.sName) & fGetPYear(.UID, False)
                        ' Rating and long show only when P_Att is above zero; blocks show on their
                        ' own whenever above zero.
                        Case 6 : If .P.P_Att > 0 Then Text = Format$(.P.P_Att)
                        Case 7 : If .P.P_Att > 0 Then Text = Format$(.P.Rating)
                        Case 8 : If .P.P_Att > 0 Then Text = Format$(.P.LG)
                        Case 9 : If .P.Blk > 0 Then Text = Format$(.P.Blk)
                    End Select
                    Select Case i
                        Case 0 To 5 : col = i + 1
                        Case Else : col = i + 6
                    End Select
                    If i = 5 Then
                        Print_General.PrintText(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, True, False, False, mFont, mRowH)
                    Else
                        Print_General.PrintTextC(e, Text, mLMargin + wid * (col), mTMargin + mRowH * mThisRow, False, False, False, mFont, mRowH)
                    End If
                Next i
            End With 'glPlayersDB(glSortNo(j))
        Next j
    End Sub
    ''' <summary>
    ''' PrintDocument whose two event handlers run the job. The layout values they set live in the
    ''' module fields, so every section routine reads them directly.
    ''' </summary>
    Public Class c_PrintRoster
        Inherits System.Drawing.Printing.PrintDocument
        ''' <summary>
        ''' Runs once per job before the first page. It selects the printer, forces landscape and
        ''' sets mPage to 1, so the next PrintPage draws page one.
        ''' </summary>
        Private Sub PrintRoster_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles Me.BeginPrint
            PrinterSettings.PrinterName = glUserOpt.DefaultPrinter
            DefaultPageSettings.Landscape = True
            mPage = 1
        End Sub
        Private Sub PrintRoster_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Me.PrintPage
            ' PaperSize is in hundredths of an inch and describes the sheet upright. With
            ' landscape set, its Height becomes the printed width and its Width the printed
            ' height.
            Dim paper As System.Drawing.Printing.PaperSize = Me.DefaultPageSettings.PaperSize
            Dim Bott As Integer, Righ As Integer, Botm As Integer
            Dim hMargin As Single, vMargin As Single

            mPrintWidth = paper.Height
            Bott = paper.Width
            paper = Nothing

            hMargin = Me.DefaultPageSettings.HardMarginX : vMargin = Me.DefaultPageSettings.HardMarginY

            With DefaultPageSettings.Margins
                ' Left margin is 40 minus the hard margin, falling back to the hard margin when
                ' that goes negative, so a hard margin of 12 gives 28. Right mirrors Left, and
                ' Top/Bottom follow the same rule vertically.
                .Left = 40 - hMargin : If .Left < 0 Then .Left = hMargin
                .Right = .Left
                .Top = 40 - vMargin : If .Top < 0 Then .Top = vMargin
                .Bottom = .Top
                mLMargin = .Left : Righ = .Right : mTMargin = .Top : Botm = .Bottom

                ' For letter paper (1100 by 850 landscape) with hard margins of 12, the width is
                ' 1100 - (28 + 28 + 24) = 1020 and the height is 850 - (28 + 28 + 24) = 770.
                mPrintWidth = mPrintWidth - (.Left + .Right + hMargin * 2)
                Bott = Bott - (.Top + .Bottom + vMargin * 2)
            End With

            glGlobal.FontOverRide = False

            Print_Roster.mRowH = Bott / 60
            mThisRow = 0
            Dim b As Boolean = False
            ' Page one first counts every player the seven page-one sections will list, refilling
            ' glSortNo for each group and summing its UBound.
            If mPage = 1 Then
                Dim lp4 As Integer = 0
                For lp As Integer = 1 To 7
                    GetRosterPlayers(lp)
                    lp4 += UBound(glSortNo)
                Next lp
                ' Adds 21 rows to the player count. If the total exceeds 50, rows shrink so that
                ' many fit the height; otherwise a 50-row grid is used. With height 770, 40
                ' players give 770 / 61, about 12.6, and 20 players give 770 / 50 = 15.4.
                If lp4 + 21 > 50 Then
                    mRowH = Bott / (lp4 + 21)
                Else
                    mRowH = Bott / 50
                End If

                Print_Roster.PrintRoster(e)
                mPage += 1

            Else
                Dim lp4 As Integer = 0
                ' Page two counts only groups 5 to 11, the defensive tables. The line groups print
                ' beside them from the same starting row and do not add height.
                For lp As Integer = 5 To 11
                    GetRosterDef(lp)
                    lp4 += UBound(glSortNo)
                Next lp
                If lp4 + 21 > 50 Then
                    mRowH = Bott / (lp4 + 21)
                Else
                    mRowH = Bott / 50
                End If

                Print_Roster.PrintDefRoster(e)
                mPage += 1
            End If
            ' mPage is 2 after page one and 3 after page two, so another page is requested only
            ' once and each job prints exactly two pages.
            e.HasMorePages = (mPage = 2)
        End Sub
    End Class
End Module
