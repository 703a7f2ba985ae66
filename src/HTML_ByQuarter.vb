''' <summary>
''' Builds the half-time game page by first copying each side's half-time figures into GATeam slots
''' for the game glGlobal.RTSGame and then writing four sections to a file opened with the "_half"
''' suffix. SetHTSTats runs before the file is opened, so a failure while copying leaves no file
''' open.
''' </summary>
Module HTML_ByQuarter

    Public Sub HTMLByQuarter()

        ' SetHTSTats runs outside the Try, so its errors reach the caller, and errors in writing
        ' the page also reach the caller after CloseHTMlGameFile runs.
        Call SetHTSTats()

        Call OpenHTMLGameFile("_half")

        Try

            Call HTMLMatchScoringSummaryDB(True)
            Call HTMLMatchDriveChartsDB()
            Call HTMLMatchTeamStatsDB()
            Call HTMLIndOffense()

        Finally
            Call CloseHTMlGameFile()
        End Try


    End Sub
    ''' <summary>
    ''' Copies each side's GAStats(i).Data into GATeam(..., i), for i = 0 and 1, then runs
    ''' SetTeamCalcs for that side as team i + 1.
    ''' </summary>
    Public Sub SetHTSTats()

        'Load HTS
        Dim i As Integer
        Dim j As Integer

        With glGA(glGlobal.RTSGame)
            For i = 0 To 1
                ' Slot 1 is set to 1 for both sides.
                .GATeam(1, i) = 1
                .GATeam(27, i) = .Pts(0, i)
                .GATeam(34, i) = .GAStats(i).Data(2)
                .GATeam(35, i) = .GAStats(i).Data(3)
                .GATeam(36, i) = .GAStats(i).Data(4)
                .GATeam(38, i) = .GAStats(i).Data(5)
                .GATeam(39, i) = .GAStats(i).Data(6)
                .GATeam(40, i) = .GAStats(i).Data(7)
                .GATeam(41, i) = .GAStats(i).Data(8)
                .GATeam(42, i) = .GAStats(i).Data(9)
                ' Data 10 to 14 go to slots 43 to 47, so Data(12) lands in slot 45.
                For j = 10 To 14
                    .GATeam(33 + j, i) = .GAStats(i).Data(j)
                Next
                .GATeam(48, i) = .GAStats(i).Data(82)
                .GATeam(49, i) = .GAStats(i).Data(83)
                '50 to 59
                For j = 68 To 77
                    .GATeam(j - 18, i) = .GAStats(i).Data(j)
                Next
                ' Data 36 to 67 move up 25 into slots 61 to 92. The next two loops go on with
                ' slots 93 to 100 (Data 20 to 27) and 101 to 105 (Data 15 to 19).
                For j = 36 To 67
                    .GATeam(j + 25, i) = .GAStats(i).Data(j)
                Next
                For j = 20 To 27
                    .GATeam(j + 73, i) = .GAStats(i).Data(j)
                Next
                For j = 101 To 105
                    .GATeam(j, i) = .GAStats(i).Data(j - 86)
                Next
                ' These slots take the opposing side's figures through 1 - i, so side 0 reads
                ' GAStats(1) and side 1 reads GAStats(0).
                .GATeam(129, i) = .GAStats(1 - i).Data(59)
                .GATeam(130, i) = .GAStats(1 - i).Data(60)
                .GATeam(131, i) = .GAStats(1 - i).Data(61)

                .GATeam(139, i) = .GAStats(1 - i).Data(16)
                .GATeam(140, i) = .GAStats(1 - i).Data(7)

                ' Slots 150 to 157 take Data 28 to 35 in a shuffled order; for example, 151 gets
                ' Data(32) and 153 gets Data(30).
                .GATeam(150, i) = .GAStats(i).Data(28)
                .GATeam(151, i) = .GAStats(i).Data(32)
                .GATeam(152, i) = .GAStats(i).Data(33)
                .GATeam(153, i) = .GAStats(i).Data(30)
                .GATeam(154, i) = .GAStats(i).Data(31)
                .GATeam(155, i) = .GAStats(i).Data(29)
                .GATeam(156, i) = .GAStats(i).Data(35)
                .GATeam(157, i) = .GAStats(i).Data(34)

                ' The call runs once per side, after that side's slots are filled, with team
                ' number 1 or 2.
                Call SetTeamCalcs(0, False, i + 1)

            Next

        End With
    End Sub

End Module
