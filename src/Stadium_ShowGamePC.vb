''' <summary>
''' Fills the season window's spare grid with a play-calling report for one game. It shows a table
''' of offensive call counts for side iT, a table of defensive call counts for the other side (1 -
''' iT), and up to three lines naming players with their counts. The grid is cleared and rebuilt
''' first, and the game's StadiumShowing is set to 5. The running row offset ss moves each section
''' below the one before it. The three player lists are sorted in place in the shared game data
''' before they are read, and the play-call border is hidden at the end so the grid's border shows.
''' </summary>
Module Stadium_ShowGamePC
    Public Sub ShowGamePC(ByVal iT As Integer)
        With glSeasonW.g_OtherStuff
            ' Children and row and column definitions are all cleared so no cells from an earlier
            ' screen remain before SetGrid lays the grid out again.
            .Children.Clear()
            .RowDefinitions.Clear()
            .ColumnDefinitions.Clear()
        End With
        With glGame(glGlobal.RTSGame)
            .StadiumShowing = 5
        End With

        ' Holds a total for each data row, indexes 0 to 17. Only 1 to 17 are displayed; data row 0
        ' is drawn separately as the summary row.
        Dim tcT(17) As Long

        Dim strT As String

        Dim strD() As String

        MakeSureNoPreview()
        With glGA(glGlobal.RTSGame).PlayCalling
            ' ss is the grid row of the current table's header line; the title sits above it.
            Dim ss As Integer = 1

            SetGrid(glSeasonW.g_OtherStuff, 45, 22, 0, "211111111111111111111")
            With glSeasonW
                .bdr_playcall.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
                ' For example, an ActualHeight of 800 gives the title row 800 / 40 * 1.5 = 30.
                .g_OtherStuff.RowDefinitions(0).Height = New GridLength(.ActualHeight / 40 * 1.5)
            End With
            ShowPCButtons(True)

            strT = Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(iT)).AKA) + " Game Play-Calling"
            AddGridTB(glSeasonW.g_OtherStuff, strT, glGlobal.hbrush, 1, 0, "CB", 16, 1, 20)


            ss = ss + 1

            ' Seventeen labels, one for each data row: data row w uses strD(w - 1).
            strD = Split("1:1-9*1:10*1:11-19*1:20+*1:In10*1:In5*2:1-6*2:7-10*2:11+*2:In10*2:In5*3:1*3:2-3*3:4-7*3:8-19*3:20+*3:In20", "*")
            Dim tx As Integer
            Dim tr As Boolean
            Dim t As Integer
            ' Each row total adds columns 0 to 14 plus 16. Column 15 is displayed in the table
            ' below but is left out of this total.
            For y As Integer = 0 To 17
                For t = 0 To 14
                    tcT(y) = tcT(y) + .Call_Off(y, t, iT, 0)
                Next t
                tcT(y) = tcT(y) + .Call_Off(y, 16, iT, 0)
            Next y
            For w As Integer = 1 To 17
                AddGridTB(glSeasonW.g_OtherStuff, "  " + strD(w - 1), glGlobal.hbrush, ss + w, 0, "L", 16, 1, 1)
                ' A zero total leaves the cell empty, while a zero table cell shows a dash.
                If tcT(w) > 0 Then
                    AddGridTB(glSeasonW.g_OtherStuff, Format(tcT(w), ""), glGlobal.fBrush, ss + w, 1, "C", 16, 1, 1)
                End If
            Next w

            strD = Split("SYD*RUN*DRW*QBR*SCR*SN*EAR*SC*S*MS*M*ML*L*SCK*PA*OTH", "*")
            ' Header y goes in column 1 + y, so the sixteen headers fill columns 2 to 17 above
            ' data columns 1 to 16.
            For y As Integer = 1 To 16
                AddGridTB(glSeasonW.g_OtherStuff, strD(y - 1), glGlobal.hbrush, ss, 1 + y, "C", 16, 1, 1)
            Next y
            strT = ""
            For tx = 1 To 17
                For y = 1 To 16
                    If .Call_Off(tx, y, iT, 0) = 0 Then
                        strT = "-"
                    Else
                        strT = Format(.Call_Off(tx, y, iT, 0), "")
                    End If
                    AddGridTB(glSeasonW.g_OtherStuff, strT, glGlobal.fBrush, ss + tx, 1 + y, "C", 16, 1, 1)
                Next y
            Next tx
            ' Data row 0 goes at ss + 18, below the seventeen rows, in the header brush as the
            ' table's summary line.
            For y = 1 To 16
                If .Call_Off(0, y, iT, 0) = 0 Then
                    strT = "-"
                Else
                    strT = Format(.Call_Off(0, y, iT, 0), "")
                End If
                AddGridTB(glSeasonW.g_OtherStuff, strT, glGlobal.hbrush, ss + 18, 1 + y, "C", 16, 1, 1)
            Next y

            ' With ss at 2, the offensive table used rows 2 to 20, so the defensive header lands
            ' on row 21.
            ss = ss + 19

            ' Switches to the other side, which works only when iT is 0 or 1. From here on iT
            ' names that side, for the defensive table and all three player lists.
            iT = 1 - iT
            For y = 0 To 17
                tcT(y) = 0
                ' Defensive totals add columns 0 to 12 only, though nineteen columns (0 to 18) are
                ' displayed.
                For t = 0 To 12
                    tcT(y) = tcT(y) + .Call_Def(y, t, iT)
                Next t
            Next y


            strD = Split("1:1-9*1:10*1:11-19*1:20+*1:In10*1:In5*2:1-6*2:7-10*2:11+*2:In10*2:In5*3:1*3:2-3*3:4-7*3:8-19*3:20+*3:In20", "*")
            For w As Integer = 1 To 17
                AddGridTB(glSeasonW.g_OtherStuff, "  " + strD(w - 1), glGlobal.hbrush, ss + w, 0, "L", 16, 1, 1)
                If tcT(w) > 0 Then
                    AddGridTB(glSeasonW.g_OtherStuff, Format(tcT(w), ""), glGlobal.fBrush, ss + w, 1, "C", 16, 1, 1)
                End If
            Next w

            ' Header y shows data column y - 1, so defensive columns are read from zero, unlike
            ' the offensive ones.
            strD = Split("SY*RUN*RNB*AP*APT*BLB*BFS*BAL*B&R*STM*SFM*STZ*SFZ*PRV*RK*PK*D1*D2*DB", "*")
            For y As Integer = 1 To 19
                AddGridTB(glSeasonW.g_OtherStuff, strD(y - 1), glGlobal.hbrush, ss, 1 + y, "C", 16, 1, 1)
            Next y
            strT = ""
            For tx = 1 To 17
                For y = 1 To 19
                    If .Call_Def(tx, y - 1, iT) = 0 Then
                        strT = "-"
                    Else
                        strT = Format(.Call_Def(tx, y - 1, iT), "")
                    End If
                    AddGridTB(glSeasonW.g_OtherStuff, strT, glGlobal.fBrush, ss + tx, 1 + y, "C", 16, 1, 1)
                Next y
            Next tx
            For y = 1 To 19
                If .Call_Def(0, y - 1, iT) = 0 Then
                    strT = "-"
                Else
                    strT = Format(.Call_Def(0, y - 1, iT), "")
                End If
                AddGridTB(glSeasonW.g_OtherStuff, strT, glGlobal.hbrush, ss + 18, 1 + y, "C", 16, 1, 1)
            Next y

            Dim tx2 As Integer

            ' Bubble sort into descending order of the count in index 1. Passes repeat until one
            ' makes no swap. The player id in index 0 is swapped along with its count so each pair
            ' stays together. Comparing t with t + 1 covers slots 1 to 20.
            tr = False
            tx = 0
            Do While tr = False
                tr = True
                For t = 1 To 19
                    If .Call_RK(t, iT, 1) < .Call_RK(t + 1, iT, 1) Then
                        tx = .Call_RK(t, iT, 1)
                        .Call_RK(t, iT, 1) = .Call_RK(t + 1, iT, 1)
                        .Call_RK(t + 1, iT, 1) = tx

                        tx = .Call_RK(t, iT, 0)
                        .Call_RK(t, iT, 0) = .Call_RK(t + 1, iT, 0)
                        .Call_RK(t + 1, iT, 0) = tx

                        tr = False
                    End If
                Next t
            Loop

            ' For example, 21 + 20 = 41 leaves one blank row after the defensive summary row at
            ' 39.
            ss = ss + 20
            strT = ""
            ' After sorting, slot 1 holds the largest count, so a zero there means the list has
            ' nothing to show and the line is skipped.
            If .Call_RK(1, iT, 1) > 0 Then
                strT = "Run Keys: "
                For tx2 = 1 To 20
                    ' Listing stops at the first empty player id, so no slot after it is printed.
                    If .Call_RK(tx2, iT, 0) > 0 Then
                        strT = strT + Trim(glUIDDB(.Call_RK(tx2, iT, 0)).Name) + " " + Format(.Call_RK(tx2, iT, 1), "") + " , "
                    Else
                        Exit For
                    End If
                Next tx2
                ' Removes the trailing " , " separator, which is three characters long.
                strT = Left(strT, Len(strT) - 3)
            End If
            If strT <> "" Then
                AddGridTB(glSeasonW.g_OtherStuff, "  " + strT, glGlobal.fBrush, ss, 0, "LW", 16, 1, 20)
                ' ss moves on only when a line was written, so a skipped list leaves no gap.
                ss = ss + 1
            End If

            strT = ""

            ' Same sort as the run list, for Call_PK. tr is reset at the start of each pass.
            Do
                tr = True
                For t = 1 To 19
                    If .Call_PK(t, iT, 1) < .Call_PK(t + 1, iT, 1) Then
                        tx = .Call_PK(t, iT, 1)
                        .Call_PK(t, iT, 1) = .Call_PK(t + 1, iT, 1)
                        .Call_PK(t + 1, iT, 1) = tx

                        tx = .Call_PK(t, iT, 0)
                        .Call_PK(t, iT, 0) = .Call_PK(t + 1, iT, 0)
                        .Call_PK(t + 1, iT, 0) = tx

                        tr = False
                    End If
                Next t
            Loop While tr = False
            If .Call_PK(1, iT, 1) > 0 Then
                strT = "Pass Keys: "
                For tx2 = 1 To 20
                    If .Call_PK(tx2, iT, 0) > 0 Then
                        strT = strT + Trim(glUIDDB(.Call_PK(tx2, iT, 0)).Name) + " " + Format(.Call_PK(tx2, iT, 1), "") + " , "
                    Else
                        Exit For
                    End If
                Next tx2
                strT = Left(strT, Len(strT) - 3)
            End If
            If strT <> "" Then
                AddGridTB(glSeasonW.g_OtherStuff, "  " + strT, glGlobal.fBrush, ss, 0, "LW", 16, 1, 20)
                ss = ss + 1
            End If

            strT = ""

            ' Same sort again, for Call_DC.
            Do
                tr = True
                For t = 1 To 19
                    If .Call_DC(t, iT, 1) < .Call_DC(t + 1, iT, 1) Then
                        tx = .Call_DC(t, iT, 1)
                        .Call_DC(t, iT, 1) = .Call_DC(t + 1, iT, 1)
                        .Call_DC(t + 1, iT, 1) = tx

                        tx = .Call_DC(t, iT, 0)
                        .Call_DC(t, iT, 0) = .Call_DC(t + 1, iT, 0)
                        .Call_DC(t + 1, iT, 0) = tx

                        tr = False
                    End If
                Next t
            Loop While tr = False
            If .Call_DC(1, iT, 1) > 0 Then
                strT = "Dbl Cover: "
                For tx2 = 1 To 20
                    If .Call_DC(tx2, iT, 0) > 0 Then
                        strT = strT + Trim(glUIDDB(.Call_DC(tx2, iT, 0)).Name) + " " + Format(.Call_DC(tx2, iT, 1), "") + " , "
                    Else
                        Exit For
                    End If
                Next tx2
                strT = Left(strT, Len(strT) - 3)
            End If
            If strT <> "" Then
                ' No ss increment is needed because this is the last line.
                AddGridTB(glSeasonW.g_OtherStuff, "  " + strT, glGlobal.fBrush, ss, 0, "LW", 16, 1, 20)
            End If


        End With

        ' The report only becomes visible after the play-call border is collapsed and the grid's
        ' border is shown.
        glSeasonW.bdr_playcall.Visibility = Windows.Visibility.Collapsed
        glSeasonW.bdr_OtherStuff.Visibility = Windows.Visibility.Visible

    End Sub

End Module
