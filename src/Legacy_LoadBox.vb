''' <summary>
''' Converts every legacy box-score file for the current year into the in-memory game record, one
''' file at a time. LegacyLoadBoxScores lists the .leg files, shows progress, and hands each file
''' name to ConvertBoxScore. ConvertBoxScore clears glGA, fills glGA(0) from a strictly ordered,
''' line-based text layout, and attaches an optional write-up file before calling Save_GA_New.
''' Per-player stat rows from several sections are merged into shared GAStats entries through
''' GetGAStatID, which searches the game chosen by glGlobal.RTSGame. Both subs build the same root
''' folder from glUserPath and glUserOpt.College, so they must stay in step.
''' </summary>
Module Legacy_LoadBox
    Public Sub LegacyLoadBoxScores()
        ' College mode swaps the whole import root. ConvertBoxScore rebuilds this path by the same
        ' rule, because it receives only a bare file name.
        Dim FilesPath As String = glUserPath & "Import_V9\"
        If glUserOpt.College Then FilesPath = glUserPath & "Import_V9C\"
        ' The Writeups folder sits beside BoxScores under the year folder. ConvertBoxScore later
        ' looks in it for a matching write-up.
        CreateDir(FilesPath & glGlobal.Year & "\Writeups")
        ' Only files with the .leg extension in the year's BoxScores folder are converted. Each
        ' one is processed in the order GetFiles returns it.
        Dim Files() As String = System.IO.Directory.GetFiles(FilesPath & glGlobal.Year & "\BoxScores", "*.leg")
        Dim File As String = ""
        Dim x As Integer = 0
        For Each File In Files
            Dim fi = New System.IO.FileInfo(File)
            x += 1
            ' The status text is refreshed on the first file and on every tenth file, so the UI is
            ' not redrawn per file. With 25 files, messages appear at 1, 10 and 20.
            If x Mod 10 = 0 Or x = 1 Then
                ' UBound of a zero-based array plus one is the file count. For 25 files, UBound is
                ' 24, so the label reads "of 25".
                glGlobal.V9Msg.Text = "Converting Box " & Format(x, "") & " of " & Format(UBound(Files, 1) + 1, "")
                glGlobal.V9Msg.Refresh()
            End If
            ' Each call clears and rebuilds glGA, so files are converted and saved one at a time,
            ' never together.
            ConvertBoxScore(fi.Name)
        Next
    End Sub

    ''' <summary>
    ''' Returns the GAStats index that holds the player whose ID is in Data(0). If no entry matches,
    ''' it appends a new one, so each ID maps to a single entry that later stat sections keep adding
    ''' to. If four entries exist and the ID is not found, a fifth is added and 4 is returned.
    ''' </summary>
    Public Function GetGAStatID(ID As Integer) As Integer
        If ID > glUIDDB.Count - 1 Then
            ID = ID
        End If
        ' The search starts at index 2 because entries 0 and 1 are filled directly by row position
        ' in ConvertBoxScore, not by ID.
        For x = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
            If glGA(glGlobal.RTSGame).GAStats(x).Data(0) = ID Then Return x
        Next
        ' The new entry's Data(0) is still unset here. The caller writes the ID into it right
        ' away, which is what lets later sections find it.
        glGA(glGlobal.RTSGame).GAStats.Add(New c_Stats1_COL(90))
        Return glGA(glGlobal.RTSGame).GAStats.Count - 1
    End Function

    Public Sub ConvertBoxScore(FileN As String)
        Dim FilesPath As String = glUserPath & "Import_V9\"
        If glUserOpt.College Then FilesPath = glUserPath & "Import_V9C\"
        ' FileMode.Open requires the file to exist. The name comes from the directory listing, and
        ' the path uses the same College/year rule as the caller.
        Dim FileStream As System.IO.FileStream = New System.IO.FileStream(FilesPath & glGlobal.Year & "\BoxScores\" & FileN, System.IO.FileMode.Open)
        ' Everything below writes into glGA(0) and into GAStats entries 0 and 1 without creating
        ' them, so this reset pair has to run first.
        glGA.Clear()
        ClearGA()
        ' RTSGame is fixed at 0 so that GetGAStatID and the stat With blocks work on the same game
        ' as the surrounding With glGA(0).
        glGlobal.RTSGame = 0
        Dim StreamReader As System.IO.StreamReader = New System.IO.StreamReader(FileStream)
        Dim x As Integer = 0
        Dim G As Integer
        Dim TempArray() As String
        Dim StatID As Integer
        ' The file is read strictly in order, one ReadLine after another, and nothing marks the
        ' fields. Adding, removing or reordering any read shifts every later field. Val turns a
        ' blank or non-numeric line into 0.
        With glGA(0)
            'GA Header
            .id = Val(StreamReader.ReadLine)
            ' Flags such as Night and OT are true only when the stored value is exactly 1. Any
            ' other number reads as false.
            .Night = (Val(StreamReader.ReadLine) = 1)
            .TeamID(0) = Val(StreamReader.ReadLine)
            .TeamID(1) = Val(StreamReader.ReadLine)
            .Quarter = Val(StreamReader.ReadLine)
            .OT = (Val(StreamReader.ReadLine) = 1)
            ' Nine rows for each of two teams, read interleaved: team 0 Pts, team 0 DefAdj, team 1
            ' Pts, team 1 DefAdj. That consumes 36 lines.
            For x = 0 To 8
                For G = 0 To 1
                    .Pts(x, G) = Val(StreamReader.ReadLine)
                    .DefAdj(x, G) = Val(StreamReader.ReadLine)
                Next
            Next
            .NoInjRemove = Val(StreamReader.ReadLine)
            .InjRemove = StreamReader.ReadLine
            .Inj_PreGame(0) = StreamReader.ReadLine
            .Inj_PreGame(1) = StreamReader.ReadLine
            ' Each team's pre-game injury string is rebuilt with zero and duplicate entries
            ' removed. The order of first appearance is kept.
            For x = 0 To 1
                ' The seen-table is allocated afresh for each team, so the same number may appear
                ' in both teams' lists. Four-digit fields stay within its 0 to 10000 range.
                Dim T(10000) As Boolean
                Dim Temp As String = ""
                For G = 1 To 221 Step 4
                    ' Positions 1, 5, …, 221 give 56 fixed 4-character fields. Mid past the end of
                    ' a shorter string yields an empty string, and Val turns that into 0, which is
                    ' skipped.
                    Dim Temp2 As Integer = Val(Mid(.Inj_PreGame(x), G, 4))
                    If Temp2 > 0 Then
                        If T(Temp2) = False Then
                            ' Numbers are written back as zero-padded 4-digit fields. For example,
                            ' "0012001200340000" becomes "00120034".
                            Temp &= Right("0000" & Format(Temp2, ""), 4)
                            T(Temp2) = True
                        End If
                    End If
                Next G
                .Inj_PreGame(x) = Temp
            Next
            .Toss = Val(StreamReader.ReadLine)
            .TossChoice = Val(StreamReader.ReadLine)
            .OTToss = Val(StreamReader.ReadLine)
            .OTTossChoice = Val(StreamReader.ReadLine)

            ' PTeam is the highest team column index, not a count. A value of 1 means two lines
            ' follow.
            Dim PTeam As Integer = Val(StreamReader.ReadLine)
            ' ReDim without Preserve zeroes all 181 rows. Rows not read or derived below stay 0.
            ReDim .GATeam(180, PTeam)
            x = 0
            For Zi = 0 To UBound(.GATeam, 2)
                TempArray = Split(StreamReader.ReadLine, ",")
                x = 0
                ' Each team line must hold at least 159 comma-separated values, or TempArray(x)
                ' throws.
                For Y = 0 To 158
                    .GATeam(Y, Zi) = Val(TempArray(x)) : x += 1
                Next
                ' Rows 159 to 161 copy rows 146 to 148, and row 164 is the sum of rows 146 and
                ' 147. With 10 and 4 stored there, row 164 becomes 14.
                .GATeam(159, Zi) = .GATeam(146, Zi)
                .GATeam(160, Zi) = .GATeam(147, Zi)
                .GATeam(161, Zi) = .GATeam(148, Zi)
                .GATeam(164, Zi) = .GATeam(146, Zi)
                .GATeam(164, Zi) += .GATeam(147, Zi)
            Next
            ' Each stat section follows the same pattern. A count line holds the highest row
            ' index, so PStats+1 lines follow. Each line has a fixed column count, and its columns
            ' land in this section's own slice of Data.
            Dim PStats As Integer = Val(StreamReader.ReadLine)
            Dim Stats(20) As Single
            For Y = 0 To PStats
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                For z = 0 To 20
                    Stats(z) = Val(TempArray(x)) : x += 1
                Next
                ' Rows 0 and 1 go straight to GAStats entries 0 and 1. Later rows are matched by
                ' the ID in column 0, so one player's rows from every section merge into one
                ' entry.
                If Y > 1 Then
                    StatID = GetGAStatID(Stats(0))
                Else
                    StatID = Y
                End If

                ' Across all sections the target slots never overlap: 2–83 split into consecutive
                ' slices, plus 87, 89 and 90. Only Data(0) and Data(1) are rewritten by every
                ' section.
                With glGA(glGlobal.RTSGame).GAStats(StatID)
                    .Data(0) = Stats(0)
                    If .Data(0) > glUIDDB.Count - 1 Then
                        x = x
                    End If
                    .Data(1) = Stats(1)
                    For z = 2 To 4
                        .Data(z) = Stats(z)
                    Next
                    ' Column 5 is skipped, so source columns 6 to 10 fill Data 5 to 9.
                    For z = 6 To 10
                        .Data(z - 1) = Stats(z)
                    Next
                End With
            Next

            PStats = Val(StreamReader.ReadLine)
            ReDim Stats(12)
            For Y = 0 To PStats
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                For z = 0 To 12
                    Stats(z) = Val(TempArray(x)) : x += 1
                Next
                If Y > 1 Then
                    StatID = GetGAStatID(Stats(0))
                Else
                    StatID = Y
                End If
                With glGA(glGlobal.RTSGame).GAStats(StatID)
                    .Data(0) = Stats(0)
                    If .Data(0) > glUIDDB.Count - 1 Then
                        x = x
                    End If
                    .Data(1) = Stats(1)
                    ' Source columns 3 to 7 fill Data 10 to 14. Column 2 is not copied, and column
                    ' 8 goes to Data(89).
                    For z = 3 To 7
                        .Data(z + 7) = Stats(z)
                    Next
                    .Data(89) = Stats(8)
                End With
            Next

            PStats = Val(StreamReader.ReadLine)
            ReDim Stats(11)
            For Y = 0 To PStats
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                For z = 0 To 11
                    Stats(z) = Val(TempArray(x)) : x += 1
                Next
                If Y > 1 Then
                    StatID = GetGAStatID(Stats(0))
                Else
                    StatID = Y
                End If
                With glGA(glGlobal.RTSGame).GAStats(StatID)
                    .Data(0) = Stats(0)
                    If .Data(0) > glUIDDB.Count - 1 Then
                        x = x
                    End If
                    .Data(1) = Stats(1)
                    For z = 2 To 7
                        ' Source columns 2 to 7 fill Data 78 to 83.
                        .Data(z + 76) = Stats(z)
                    Next
                End With
            Next

            PStats = Val(StreamReader.ReadLine)
            ReDim Stats(30)
            For Y = 0 To PStats
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                For z = 0 To 30
                    Stats(z) = Val(TempArray(x)) : x += 1
                Next
                If Y > 1 Then
                    StatID = GetGAStatID(Stats(0))
                Else
                    StatID = Y
                End If
                With glGA(glGlobal.RTSGame).GAStats(StatID)
                    .Data(0) = Stats(0)
                    If .Data(0) > glUIDDB.Count - 1 Then
                        x = x
                    End If
                    .Data(1) = Stats(1)
                    For z = 2 To 24
                        ' Source columns 2 to 24 fill Data 36 to 58. The last column, 30, goes to
                        ' Data(87).
                        .Data(z + 34) = Stats(z)
                    Next
                    .Data(87) = Stats(30)
                End With
            Next

            PStats = Val(StreamReader.ReadLine)
            ReDim Stats(16)
            For Y = 0 To PStats
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                For z = 0 To 16
                    Stats(z) = Val(TempArray(x)) : x += 1
                Next
                If Y > 1 Then
                    StatID = GetGAStatID(Stats(0))
                Else
                    StatID = Y
                End If
                With glGA(glGlobal.RTSGame).GAStats(StatID)
                    .Data(0) = Stats(0)
                    If .Data(0) > glUIDDB.Count - 1 Then
                        x = x
                    End If
                    .Data(1) = Stats(1)
                    For z = 2 To 11
                        ' Source columns 2 to 11 fill Data 68 to 77.
                        .Data(z + 66) = Stats(z)
                    Next
                    ' This replaces the value the loop just put in Data(70), which came from
                    ' column 4. With column 3 at 20 and column 12 at 5, Data(70) ends as 15.
                    .Data(70) = Stats(3) - Stats(12)
                End With
            Next

            PStats = Val(StreamReader.ReadLine)
            ReDim Stats(15)
            For Y = 0 To PStats
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                For z = 0 To 15
                    Stats(z) = Val(TempArray(x)) : x += 1
                Next
                If Y > 1 Then
                    StatID = GetGAStatID(Stats(0))
                Else
                    StatID = Y
                End If
                With glGA(glGlobal.RTSGame).GAStats(StatID)
                    .Data(0) = Stats(0)
                    If .Data(0) > glUIDDB.Count - 1 Then
                        x = x
                    End If
                    .Data(1) = Stats(1)
                    For z = 2 To 10
                        ' Source columns 2 to 10 fill Data 59 to 67.
                        .Data(z + 57) = Stats(z)
                    Next
                End With
            Next

            PStats = Val(StreamReader.ReadLine)
            ReDim Stats(20)
            For Y = 0 To PStats
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                For z = 0 To 20
                    Stats(z) = Val(TempArray(x)) : x += 1
                Next
                If Y > 1 Then
                    StatID = GetGAStatID(Stats(0))
                Else
                    StatID = Y
                End If
                With glGA(glGlobal.RTSGame).GAStats(StatID)
                    .Data(0) = Stats(0)
                    If .Data(0) > glUIDDB.Count - 1 Then
                        x = x
                    End If
                    .Data(1) = Stats(1)
                    For z = 2 To 9
                        ' Columns 2 to 9 fill Data 20 to 27, and columns 13 to 20 fill Data 28 to
                        ' 35. Columns 10 to 12 are not copied.
                        .Data(z + 18) = Stats(z)
                    Next
                    For z = 13 To 20
                        .Data(z + 15) = Stats(z)
                    Next
                End With
            Next

            PStats = Val(StreamReader.ReadLine)
            ReDim Stats(8)
            For Y = 0 To PStats
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                For z = 0 To 8
                    Stats(z) = Val(TempArray(x)) : x += 1
                Next
                If Y > 1 Then
                    StatID = GetGAStatID(Stats(0))
                Else
                    StatID = Y
                End If
                With glGA(glGlobal.RTSGame).GAStats(StatID)
                    .Data(0) = Stats(0)
                    If .Data(0) > glUIDDB.Count - 1 Then
                        x = x
                    End If
                    .Data(1) = Stats(1)
                    For z = 2 To 6
                        ' Columns 2 to 6 fill Data 15 to 19, and column 8 goes to Data(90).
                        .Data(z + 13) = Stats(z)
                    Next
                    .Data(90) = Stats(8)
                End With
            Next

            PStats = Val(StreamReader.ReadLine)
            ReDim Stats(15)
            ' These PStats+1 lines are read and not stored, so that the injury count is taken from
            ' the correct following line.
            For Y = 0 To PStats
                TempArray = Split(StreamReader.ReadLine, ",")
            Next

            ' Unlike the stat sections, this count is the number of injury lines itself, because
            ' the loop starts at 1.
            PStats = Val(StreamReader.ReadLine)
            For Y = 1 To PStats
                Dim ID As New c_InjDB
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                With ID
                    .id = Val(TempArray(x)) : x += 1
                    .UID = Val(TempArray(x)) : x += 1
                    .PosID = Val(TempArray(x)) : x += 1
                    .pos = Val(TempArray(x)) : x += 1
                    .Week = Val(TempArray(x)) : x += 1
                    .Team = Val(TempArray(x)) : x += 1
                    .Reason = Val(TempArray(x)) : x += 1
                    .Out = Val(TempArray(x)) : x += 1
                    .ShowOut = Val(TempArray(x)) : x += 1
                    .Weekback = Val(TempArray(x)) : x += 1
                    .RealOut = Val(TempArray(x)) : x += 1
                    .Match = Val(TempArray(x)) : x += 1
                    .Half1 = (Val(TempArray(x)) = 1)
                End With
                Dim X1 As Integer = 0
                ' An injury goes to team slot 1 only when its Team equals TeamID(1). Any other
                ' team value falls to slot 0.
                If ID.Team = .TeamID(1) Then X1 = 1
                ' Only injuries with Out above 0 are recorded. A record with id 1 is dropped
                ' unless its Half1 flag is set.
                If ID.Out > 0 And Not (ID.Half1 = False And ID.id = 1) Then
                    ' Each record is 7 characters: a 4-digit UID, a 2-digit RealOut and a half
                    ' flag. UID 57 with RealOut 3 in the first half gives "0057031". Right keeps
                    ' only the last digits of wider values.
                    .Inj_Game(X1) &= Right("0000" & Format(ID.UID, ""), 4) & Right("00" & Format(ID.RealOut, ""), 2)
                    If ID.Half1 Then .Inj_Game(X1) &= "1" Else .Inj_Game(X1) &= "0"
                Else
                    ID.Out = ID.Out
                End If
            Next

            PStats = Val(StreamReader.ReadLine)
            ' A blank drive is placed at index 0 so that drive Y from the file lands at index Y.
            ' The count line gives exactly PStats drive lines.
            .GADrive.Clear()
            .GADrive.Add(New c_BigDrive)
            For Y = 1 To PStats
                .GADrive.Add(New c_BigDrive)
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                With .GADrive(Y)
                    .Team = Val(TempArray(x)) : x += 1
                    .StartTime = Val(TempArray(x)) : x += 1
                    .TimePoss = Val(TempArray(x)) : x += 1
                    .DriveBegan = Val(TempArray(x)) : x += 1
                    .NoOfPlays = Val(TempArray(x)) : x += 1
                    .YardsGained = Val(TempArray(x)) : x += 1
                    .Result = Val(TempArray(x)) : x += 1
                    .Qtr = Val(TempArray(x)) : x += 1
                    .D1 = Val(TempArray(x)) : x += 1
                    .Score = (Val(TempArray(x)) = 1) : x += 1
                    .KOPen = (Val(TempArray(x)) = 1) : x += 1
                    .Kneel = (Val(TempArray(x)) = 1)
                End With
            Next

            ' Play-by-play entries also start at index 1, behind a blank entry 0. Each line must
            ' carry every field read below, in this exact order.
            PStats = Val(StreamReader.ReadLine)
            .GAPBP.Clear()
            .GAPBP.Add(New c_PBP)
            For Y = 1 To PStats
                .GAPBP.Add(New c_PBP)
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                With .GAPBP(Y)
                    .UPNO = Val(TempArray(x)) : x += 1
                    .BigHurryUp = (Val(TempArray(x)) = 1) : x += 1
                    .SlowHurryUp = (Val(TempArray(x)) = 1) : x += 1
                    .BigSlowHurryUp = (Val(TempArray(x)) = 1) : x += 1
                    .OLPass = (Val(TempArray(x)) = 1) : x += 1
                    .EZ = (Val(TempArray(x)) = 1) : x += 1
                    .PenRet = Val(TempArray(x)) : x += 1
                    .FumblePlayer = Val(TempArray(x)) : x += 1
                    .FumblePlayerRec = Val(TempArray(x)) : x += 1
                    .BlockPlayer = Val(TempArray(x)) : x += 1
                    .OffScoreAfter = Val(TempArray(x)) : x += 1
                    .DefScoreAfter = Val(TempArray(x)) : x += 1
                    .DefLine = Val(TempArray(x)) : x += 1
                    ' PenRet is read a second time here. The later column's value is the one that
                    ' stays, and both columns must be consumed to keep x aligned.
                    .PenRet = Val(TempArray(x)) : x += 1
                    .FumbleOB = (Val(TempArray(x)) = 1) : x += 1
                    ' Form, OffT and DefT are kept as raw text, not passed through Val.
                    .Form = TempArray(x) : x += 1
                    .Seconds = Val(TempArray(x)) : x += 1
                    .Slapped = (Val(TempArray(x)) = 1) : x += 1
                    .FakePunt = (Val(TempArray(x)) = 1) : x += 1
                    .FakeFG = (Val(TempArray(x)) = 1) : x += 1
                    .LateralKOR = Val(TempArray(x)) : x += 1
                    .Flea = Val(TempArray(x)) : x += 1
                    .InjuryNumber = Val(TempArray(x)) : x += 1
                    .InjuryType = Val(TempArray(x)) : x += 1
                    .FumbledHandOff = (Val(TempArray(x)) = 1) : x += 1
                    .FumbledSnap = (Val(TempArray(x)) = 1) : x += 1
                    .LateralYds = Val(TempArray(x)) : x += 1
                    .LateralWR = Val(TempArray(x)) : x += 1
                    .LateralInt = Val(TempArray(x)) : x += 1
                    .QBPass = (Val(TempArray(x)) = 1) : x += 1
                    .UP = (Val(TempArray(x)) = 1) : x += 1
                    .OffT = TempArray(x) : x += 1
                    .DefT = TempArray(x) : x += 1
                    .OffPts = Val(TempArray(x)) : x += 1
                    .DefPts = Val(TempArray(x)) : x += 1
                    .HailMary = (Val(TempArray(x)) = 1) : x += 1
                    .NoPlay1 = (Val(TempArray(x)) = 1) : x += 1
                    .PT2 = (Val(TempArray(x)) = 1) : x += 1
                    .OSKR = (Val(TempArray(x)) = 1) : x += 1
                    .SlowDown = (Val(TempArray(x)) = 1) : x += 1
                    .Hurry = (Val(TempArray(x)) = 1) : x += 1
                    .Timeout = Val(TempArray(x)) : x += 1
                    .Fumble = (Val(TempArray(x)) = 1) : x += 1
                    .PenKO = (Val(TempArray(x)) = 1) : x += 1
                    .KickOB = (Val(TempArray(x)) = 1) : x += 1
                    .Team = Val(TempArray(x)) : x += 1
                    .Down = Val(TempArray(x)) : x += 1
                    .ToGo = Val(TempArray(x)) : x += 1
                    .RBPass = (Val(TempArray(x)) = 1) : x += 1
                    .YardLine = Val(TempArray(x)) : x += 1
                    .Time = Val(TempArray(x)) : x += 1
                    .FinalYL = Val(TempArray(x)) : x += 1
                    .Defense = Val(TempArray(x)) : x += 1
                    .QB = Val(TempArray(x)) : x += 1
                    .Qtr = Val(TempArray(x)) : x += 1
                    .Player = Val(TempArray(x)) : x += 1
                    .Play = Val(TempArray(x)) : x += 1
                    .PlayNumber = Val(TempArray(x)) : x += 1
                    .Yards = Val(TempArray(x)) : x += 1
                    .FirstDown = (Val(TempArray(x)) = 1) : x += 1
                    .FirstDownNo = Val(TempArray(x)) : x += 1
                    .TD = (Val(TempArray(x)) = 1) : x += 1
                    .KickDist = Val(TempArray(x)) : x += 1
                    .Good = (Val(TempArray(x)) = 1) : x += 1
                    .InterceptedBy = Val(TempArray(x)) : x += 1
                    .InterceptedYds = Val(TempArray(x)) : x += 1
                    .IntTD = (Val(TempArray(x)) = 1) : x += 1
                    .IntSaf = (Val(TempArray(x)) = 1) : x += 1
                    .Fumbles = (Val(TempArray(x)) = 1) : x += 1
                    .FumbleLost = (Val(TempArray(x)) = 1) : x += 1
                    .FumbleYds = Val(TempArray(x)) : x += 1
                    .FumbleSpot = Val(TempArray(x)) : x += 1
                    .FumbleYardsAdjust = Val(TempArray(x)) : x += 1
                    .FGLength = Val(TempArray(x)) : x += 1
                    .PT2Player = Val(TempArray(x)) : x += 1
                    .ProperReturn = Val(TempArray(x)) : x += 1
                    .PT2PlayerNonID = Val(TempArray(x)) : x += 1
                    .PenTeam = Val(TempArray(x)) : x += 1
                    .PenLength = Val(TempArray(x)) : x += 1
                    .PenNo = Val(TempArray(x)) : x += 1
                    .SackedBy = Val(TempArray(x)) : x += 1
                    .ReturnYds = Val(TempArray(x)) : x += 1
                    .ReturnedBy = Val(TempArray(x)) : x += 1
                    .FumbleTeam = Val(TempArray(x)) : x += 1
                    .FumbleSaf = (Val(TempArray(x)) = 1) : x += 1
                    .FumbleTD = (Val(TempArray(x)) = 1) : x += 1
                    .ReturnTD = (Val(TempArray(x)) = 1) : x += 1
                    .ReturnSaf = (Val(TempArray(x)) = 1) : x += 1
                    .TB = (Val(TempArray(x)) = 1) : x += 1
                    .SAF = (Val(TempArray(x)) = 1) : x += 1
                    .KickPen = (Val(TempArray(x)) = 1) : x += 1
                    .OB = (Val(TempArray(x)) = 1) : x += 1
                    .Flag = (Val(TempArray(x)) = 1) : x += 1
                    .Blocked = (Val(TempArray(x)) = 1) : x += 1
                    .fc = (Val(TempArray(x)) = 1) : x += 1
                    .PenEnforced = Val(TempArray(x)) : x += 1
                    .NoPlay = (Val(TempArray(x)) = 1) : x += 1
                    .PuntOB = (Val(TempArray(x)) = 1) : x += 1
                    .Pt2Def = (Val(TempArray(x)) = 1) : x += 1
                    .OT1stPlay = (Val(TempArray(x)) = 1)
                End With
            Next

            ' This single line is consumed so that the scoreline count comes from the next line.
            TempArray = Split(StreamReader.ReadLine, ",")
            x = 0

            PStats = Val(StreamReader.ReadLine)
            .GAScoreline.Clear()
            .GAScoreline.Add(New c_Scoreline)
            ' Scorelines are 1-based like drives. Desc is raw text, so a comma inside it would
            ' shift Plays, Yds, DTime and both scores.
            For Y = 1 To PStats
                .GAScoreline.Add(New c_Scoreline)
                x = 0
                TempArray = Split(StreamReader.ReadLine, ",")
                With .GAScoreline(Y)
                    .Qtr = Val(TempArray(x)) : x += 1
                    .Team = Val(TempArray(x)) : x += 1
                    .QTime = Val(TempArray(x)) : x += 1
                    .Desc = TempArray(x) : x += 1
                    .Plays = Val(TempArray(x)) : x += 1
                    .Yds = Val(TempArray(x)) : x += 1
                    .DTime = Val(TempArray(x)) : x += 1
                    .Score(0) = Val(TempArray(x)) : x += 1
                    .Score(1) = Val(TempArray(x)) : x += 1
                End With
            Next

            ' The MVP line holds 17 leading fields followed by 26 MVPStats values, 43 in all.
            TempArray = Split(StreamReader.ReadLine, ",")
            x = 0
            .MVP = New c_GameMVP
            With .MVP
                .win = Val(TempArray(x)) : x += 1
                .GAQB = Val(TempArray(x)) : x += 1
                .GATD = Val(TempArray(x)) : x += 1
                .GAFG = Val(TempArray(x)) : x += 1
                .GAQtr = Val(TempArray(x)) : x += 1
                .GASec = Val(TempArray(x)) : x += 1
                .LastTD = Val(TempArray(x)) : x += 1
                .LastFG = Val(TempArray(x)) : x += 1
                .LastQB = Val(TempArray(x)) : x += 1
                .LastSAF = Val(TempArray(x)) : x += 1
                .LastDef = (Val(TempArray(x)) = 1) : x += 1
                .LastST = (Val(TempArray(x)) = 1) : x += 1
                .DefTD = (Val(TempArray(x)) = 1) : x += 1
                .STTD = (Val(TempArray(x)) = 1) : x += 1
                .GASaf = Val(TempArray(x)) : x += 1
                .MVPPlayer = Val(TempArray(x)) : x += 1
                .MVPTeam = Val(TempArray(x)) : x += 1
                For z = 0 To 25
                    .MVPStats(z) = Val(TempArray(x)) : x += 1
                Next
            End With

            TempArray = Split(StreamReader.ReadLine, ",")
            x = 0
            ' One line of seven fields: five numbers, Sec, and a Def flag that is true only for 1.
            .GAS = New c_GAS
            With .GAS
                .Safety = Val(TempArray(x)) : x += 1
                .fg = Val(TempArray(x)) : x += 1
                .TD = Val(TempArray(x)) : x += 1
                .QB = Val(TempArray(x)) : x += 1
                .Qtr = Val(TempArray(x)) : x += 1
                .Sec = Val(TempArray(x)) : x += 1
                .Def = (Val(TempArray(x)) = 1) : x += 1
            End With

            .PlayCalling = New c_PlayCalling
            With .PlayCalling
                ' Play-calling tables are read one value per line. Call_Def uses 840 lines,
                ' Call_Off 1428, the four interleaved RK/PK/DC/IR tables 336, and Call_IRD 294.
                For G = 0 To 20
                    For T = 0 To 19
                        For x = 0 To 1
                            .Call_Def(G, T, x) = Val(StreamReader.ReadLine)
                        Next
                    Next
                Next
                For G = 0 To 20
                    For T = 0 To 16
                        For x = 0 To 1
                            For Y = 0 To 1
                                .Call_Off(G, T, x, Y) = Val(StreamReader.ReadLine)
                            Next
                        Next
                    Next
                Next
                For G = 0 To 20
                    For T = 0 To 1
                        For x = 0 To 1
                            .Call_RK(G, T, x) = Val(StreamReader.ReadLine)
                            .Call_PK(G, T, x) = Val(StreamReader.ReadLine)
                            .Call_DC(G, T, x) = Val(StreamReader.ReadLine)
                            .Call_IR(G, T, x) = Val(StreamReader.ReadLine)
                        Next
                    Next
                Next
                For G = 0 To 20
                    For T = 0 To 1
                        For x = 0 To 6
                            .Call_IRD(G, T, x) = Val(StreamReader.ReadLine)
                        Next
                    Next
                Next
                ' Attendance is copied from the Call_Def cell at the highest index of each
                ' dimension. glGA.Item(0) is the same game as the outer With.
                glGA.Item(0).Attendance = .Call_Def(20, 19, 0)
            End With

            ' One flag line is followed by four raw text lines, read in the order CN(0), CN(1),
            ' SN(0), SN(1).
            .Internet = (Val(StreamReader.ReadLine) = 1)
            .InternetCN(0) = StreamReader.ReadLine
            .InternetCN(1) = StreamReader.ReadLine
            .InternetSN(0) = StreamReader.ReadLine
            .InternetSN(1) = StreamReader.ReadLine

            PStats = Val(StreamReader.ReadLine)
            .FilmComm.Clear()
            .FilmComm.Add(New c_FilmComm)
            ' Film commentary entries are 1-based, with four lines each. Store is kept as raw
            ' text.
            For Y = 1 To PStats
                .FilmComm.Add(New c_FilmComm)
                With .FilmComm(Y)
                    .GF_Colour = Val(StreamReader.ReadLine)
                    .GF_Sound = Val(StreamReader.ReadLine)
                    .GFDelay = Val(StreamReader.ReadLine)
                    .Store = StreamReader.ReadLine
                End With
            Next

            PStats = Val(StreamReader.ReadLine)
            .FilmHeader.Clear()
            .FilmHeader.Add(New c_FilmHeader)
            ' Each film header entry takes 129 lines: fixed fields, team points, penalty flags,
            ' timeouts, five commentary lines, 24 defense lines, 11 dice of five lines each, and
            ' 11 table-result lines.
            For Y = 1 To PStats
                .FilmHeader.Add(New c_FilmHeader)
                With .FilmHeader(Y)
                    .ScoringQTR = Val(StreamReader.ReadLine)
                    .ThisPlay = Val(StreamReader.ReadLine)
                    .D_Plays = Val(StreamReader.ReadLine)
                    .D_Began = Val(StreamReader.ReadLine)
                    .D_Poss = Val(StreamReader.ReadLine)
                    .CommStart = Val(StreamReader.ReadLine)
                    .CommFinish = Val(StreamReader.ReadLine)
                    .PBP = Val(StreamReader.ReadLine)
                    .table = Val(StreamReader.ReadLine)
                    For G = 0 To 5
                        For T = 0 To 1
                            .TeamPts(G, T) = Val(StreamReader.ReadLine)
                        Next
                    Next
                    .TeamLeft(0) = (Val(StreamReader.ReadLine) = 1)
                    .TeamLeft(1) = (Val(StreamReader.ReadLine) = 1)
                    .NeedXP = (Val(StreamReader.ReadLine) = 1)
                    For G = 0 To 3
                        For T = 0 To 1
                            .PenFlags(G, T) = Val(StreamReader.ReadLine)
                        Next
                    Next
                    .Timeouts(0) = Val(StreamReader.ReadLine)
                    .Timeouts(1) = Val(StreamReader.ReadLine)
                    For G = 0 To 4
                        .PTComm(G) = StreamReader.ReadLine
                    Next
                    .Defense = New c_Def
                    With .Defense
                        .D2TE = (Val(StreamReader.ReadLine) = 1)
                        .D2DB = (Val(StreamReader.ReadLine) = 1)
                        .NOTEAdj = (Val(StreamReader.ReadLine) = 1)
                        .RunBlitz = (Val(StreamReader.ReadLine) = 1)
                        .Outside = (Val(StreamReader.ReadLine) = 1)
                        .IRK = (Val(StreamReader.ReadLine) = 1)
                        .ORK = (Val(StreamReader.ReadLine) = 1)
                        .TRP = (Val(StreamReader.ReadLine) = 1)
                        .AGG = (Val(StreamReader.ReadLine) = 1)
                        .ZoneSwitch = (Val(StreamReader.ReadLine) = 1)
                        .DDefense = Val(StreamReader.ReadLine)
                        .DRunKey = Val(StreamReader.ReadLine)
                        .DPasskey = Val(StreamReader.ReadLine)
                        .PassKey = Val(StreamReader.ReadLine)
                        .RunKey = Val(StreamReader.ReadLine)
                        ' PStats is reused here to skip one defense line. The enclosing For's end
                        ' value was fixed when the loop began, so the header count is unaffected.
                        PStats = Val(StreamReader.ReadLine)
                        .DC(0) = Val(StreamReader.ReadLine)
                        .DC(1) = Val(StreamReader.ReadLine)
                        .DC(2) = Val(StreamReader.ReadLine)
                        .DNote = Val(StreamReader.ReadLine)
                        .DPassKey2DB = Val(StreamReader.ReadLine)
                        .DAdj = Val(StreamReader.ReadLine)
                        .DDirection = Val(StreamReader.ReadLine)
                        .PuntReturn = Val(StreamReader.ReadLine)
                    End With

                    ' Eleven dice slots, 0 to 10, are created and filled for each header, five
                    ' lines apiece.
                    For Zi = 0 To 10
                        .Dice(Zi) = New c_Dice
                        With .Dice(Zi)
                            .Dice1 = Val(StreamReader.ReadLine)
                            .Dice2 = Val(StreamReader.ReadLine)
                            .Dice3 = Val(StreamReader.ReadLine)
                            .Dice4 = Val(StreamReader.ReadLine)
                            .Title = StreamReader.ReadLine
                        End With
                    Next

                    .TableRes = New c_TableRes
                    With .TableRes
                        .OrigRat = Val(StreamReader.ReadLine)
                        .OrigDR = Val(StreamReader.ReadLine)
                        .FinalRating = Val(StreamReader.ReadLine)
                        .FinalLine = Val(StreamReader.ReadLine)
                        .RunType = Val(StreamReader.ReadLine)
                        .OrigRat_Return = Val(StreamReader.ReadLine)
                        .OrigDR_Return = Val(StreamReader.ReadLine)
                        .FinalRating_Return = Val(StreamReader.ReadLine)
                        .FinalLine_Return = Val(StreamReader.ReadLine)
                        .LGD = (Val(StreamReader.ReadLine) = 1)
                        .LG = (Val(StreamReader.ReadLine) = 1)
                    End With
                End With
            Next
        End With
        ' The write-up name is the year, the game id padded to 3 digits, and "WriteUp.sat". For
        ' game id 7 that is the year followed by "007WriteUp.sat".
        Dim File As String = FilesPath & glGlobal.Year & "\Writeups\" & glGlobal.Year & Right("000" & Format(glGA(glGlobal.RTSGame).id, ""), 3) & "WriteUp.sat"
        If System.IO.File.Exists(File) Then
            Dim WFS As System.IO.FileStream = New System.IO.FileStream(File, System.IO.FileMode.Open)
            Dim WStreamReader As System.IO.StreamReader = New System.IO.StreamReader(WFS)
            With glGA(glGlobal.RTSGame)
                .Writeup_Header = WStreamReader.ReadLine
                ' All lines after the header are joined with no separator. "<P>" markers are
                ' turned into carriage returns with a case-sensitive match.
                Do While Not WStreamReader.EndOfStream
                    Dim textline As String = ""
                    textline = WStreamReader.ReadLine()
                    textline = Replace(textline, "<P>", vbCr, , , vbBinaryCompare)
                    .Writeup_Body &= textline
                Loop
                ' The first and last characters of the header and body are removed, so a
                ' 10-character header keeps its middle 8. An empty header or body gives Left a
                ' length of -1, which throws.
                .Writeup_Header = Left(.Writeup_Header, Len(.Writeup_Header) - 1)
                .Writeup_Header = Right(.Writeup_Header, Len(.Writeup_Header) - 1)
                .Writeup_Body = Left(.Writeup_Body, Len(.Writeup_Body) - 1)
                .Writeup_Body = Right(.Writeup_Body, Len(.Writeup_Body) - 1)
                ' The second pass catches any "<P>" that only forms once separate lines are
                ' joined.
                .Writeup_Body = Replace(.Writeup_Body, "<P>", vbCr, , , vbBinaryCompare)
            End With
            WFS.Close() : WStreamReader.Close()
        End If
        ' The save runs only after the write-up has been merged, so the header and body are part
        ' of what is saved.
        Save_GA_New(False)
        ' The box-score reader is closed only after the save. Each call opens a fresh stream for
        ' its own file.
        StreamReader.Close() : FileStream.Close()
        StreamReader.Dispose() : FileStream.Dispose()
    End Sub

End Module
