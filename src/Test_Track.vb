' Shows AI play-calling notes on screen and writes diagnostic text files under the Test folder of
' glUserPath. TrackDefense adds defensive notes to glTest.DefenseText, and the three Show routines
' toggle one shared panel on glSeasonW to display one of the glTest text buffers. The output
' routines read shared globals such as glTeamDB, glGame(glGlobal.RTSGame) and glTestPunt, so they
' reflect whatever state exists when called. Some of them overwrite a year-named file with
' FileMode.Create, while the summary and KOOB logs append. ImportTeamData reads back the line
' format that OutputTeamData writes.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Test_Track
#Region " AI Decisions "
    ''' <summary>
    ''' Notes are kept only when the current game is not on AutoPlay and the TrackAI option is on;
    ''' each note ends with a carriage return, so ShowAIDefDecisions shows one note per line.
    ''' </summary>
    Public Sub TrackDefense(ByVal sText As String)
        If Not glGame(glGlobal.RTSGame).AutoPlay Then
            If glUserOpt.TrackAI Then
                glTest.DefenseText &= sText & vbCr
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each call flips the shared bdr_AICall panel: a visible panel is hidden, otherwise it is
    ''' shown with OffenseText. Because the GFI and defense routines use the same panel, calling one
    ''' while another is open hides the panel instead of switching its text. Z-index 100 is
    ''' reapplied on each call to lift the panel above canvas children with lower values.
    ''' </summary>
    Public Sub ShowAIOffDecisions()
        Canvas.SetZIndex(glSeasonW.bdr_AICall, 100)
        If glSeasonW.bdr_AICall.Visibility = Visibility.Visible Then
            ' Hidden, not Collapsed, keeps the panel's layout space reserved while it is out of
            ' view.
            glSeasonW.bdr_AICall.Visibility = Visibility.Hidden
        Else
            glSeasonW.bdr_AICall.Visibility = Visibility.Visible
            glSeasonW.tb_AICall.Text = glTest.OffenseText
            glSeasonW.tb_AICall.FontSize = GetFontSize(16, False)
            glSeasonW.tb_AICall.Foreground = glGlobal.fBrush
            glSeasonW.bdr_AICall.Background = New SolidColorBrush(glSkin.Back_VD)
        End If
    End Sub
    ''' <summary>
    ''' Same toggle as ShowAIOffDecisions, but it fills the panel from glTest.GFIText.
    ''' </summary>
    Public Sub ShowAIGFIDecisions()
        Canvas.SetZIndex(glSeasonW.bdr_AICall, 100)
        If glSeasonW.bdr_AICall.Visibility = Visibility.Visible Then
            glSeasonW.bdr_AICall.Visibility = Visibility.Hidden
        Else
            glSeasonW.bdr_AICall.Visibility = Visibility.Visible
            glSeasonW.tb_AICall.Text = glTest.GFIText
            glSeasonW.tb_AICall.FontSize = GetFontSize(16, False)
            glSeasonW.tb_AICall.Foreground = glGlobal.fBrush
            glSeasonW.bdr_AICall.Background = New SolidColorBrush(glSkin.Back_VD)
        End If
    End Sub
    ''' <summary>
    ''' Same toggle, showing the notes built up by TrackDefense.
    ''' </summary>
    Public Sub ShowAIDefDecisions()
        Canvas.SetZIndex(glSeasonW.bdr_AICall, 100)
        If glSeasonW.bdr_AICall.Visibility = Visibility.Visible Then
            glSeasonW.bdr_AICall.Visibility = Visibility.Hidden
        Else
            glSeasonW.bdr_AICall.Visibility = Visibility.Visible
            glSeasonW.tb_AICall.Text = glTest.DefenseText
            glSeasonW.tb_AICall.FontSize = GetFontSize(16, False)
            glSeasonW.tb_AICall.Foreground = glGlobal.fBrush
            glSeasonW.bdr_AICall.Background = New SolidColorBrush(glSkin.Back_VD)
        End If
    End Sub

#End Region
#Region " Testing "
    ''' <summary>
    ''' Writes 18 rows (k 0 to 17) of 16 values (l 1 to 16) from team 0's Call_Off table, with the
    ''' last two indexes fixed at 0; every row ends with a trailing comma. Runs only when the
    ''' TestOutput option is on.
    ''' </summary>
    Public Sub OutputPC()
        If Not glUserOpt.TestOutput Then Exit Sub

        Dim F_FS As FileStream
        Dim F_SW As StreamWriter
        Dim F_text As String

        CreateDir(glUserPath & "Test\")
        '-------------Output P/C Values---------------
        F_text = glUserPath & "Test\" & glGlobal.Year & "_PC.txt"
        ' Create mode overwrites the file for the same year on each call.
        F_FS = New FileStream(F_text, FileMode.Create)
        F_SW = New StreamWriter(F_FS)
        For k = 0 To 17
            Dim S As String = ""
            For l = 1 To 16
                S &= Format(glTeamDB(0).PlayCalling.Call_Off(k, l, 0, 0), "") & ","
            Next
            F_SW.WriteLine(S)
        Next
        F_SW.Close()
        F_FS.Close()
    End Sub
    Public Sub OutputTestPunt()
        Dim F_FS As FileStream
        Dim F_SW As StreamWriter
        Dim F_text As String

        CreateDir(glUserPath & "Test\")
        F_text = glUserPath & "Test\" & glGlobal.Year & "_PuntReturn.txt"
        F_FS = New FileStream(F_text, FileMode.Create)
        F_SW = New StreamWriter(F_FS)
        ' Covers teams 1 through glSeasonOpt.FreeTeams, writing the team name and then glTestPunt
        ' columns 0 to 5; unlike OutputPC, this routine is not gated by TestOutput.
        For k = 1 To glSeasonOpt.FreeTeams
            Dim S As String = glTeamDB(k).Name & "," & CStr(glTestPunt(k, 0)) & "," & CStr(glTestPunt(k, 1)) &
                "," & CStr(glTestPunt(k, 2)) &
                "," & CStr(glTestPunt(k, 3)) & "," & CStr(glTestPunt(k, 4)) & "," & CStr(glTestPunt(k, 5))
            F_SW.WriteLine(S)
        Next
        F_SW.Close()
        F_FS.Close()
    End Sub
    Public Sub OutputTeamData()
        Dim F_FS As FileStream
        Dim F_SW As StreamWriter
        Dim F_text As String

        CreateDir(glUserPath & "Test\")
        F_text = glUserPath & "Test\" & glGlobal.Year & "_TD.txt"
        F_FS = New FileStream(F_text, FileMode.Create)
        F_SW = New StreamWriter(F_FS)
        For i = 1 To glTeamDB.Count - 1
            With GlTeamDB(i)
                ' The key is Name and Nickname joined by an underscore, the same key
                ' ImportTeamData matches on. The 1 or 0 flags follow and leave a trailing comma,
                ' so a single-RB team without single wing writes Key,1,0, as its line.
                Dim S As String = .Name & "_" & .Nickname & ","
                If .SingleRB Then
                    S &= "1,"
                Else
                    S &= "0,"
                End If
                If .SingleWing Then
                    S &= "1,"
                Else
                    S &= "0,"
                End If
                F_SW.WriteLine(S)
            End With
        Next
        F_SW.Close()
        F_FS.Close()
    End Sub
    Public Sub ImportTeamData()
        Dim F_FS As FileStream
        Dim F_SW As StreamReader
        Dim F_text As String
        Dim S() As String

        CreateDir(glUserPath & "Test\")
        ' The path is fixed rather than built from glGlobal.Year, and FileMode.Open throws if the
        ' file does not exist.
        F_text = glUserPath & "Test\2013_TD.txt"
        F_FS = New FileStream(F_text, FileMode.Open)
        F_SW = New StreamReader(F_FS)
        Do While Not F_SW.EndOfStream
            ' Splitting a line such as Key,1,0, gives four parts with an empty last one; only
            ' parts 0 to 2 are read, so a matched line needs at least three parts.
            S = Split(F_SW.ReadLine, ",")
            For i = 1 To glTeamDB.Count - 1
                ' Only the first team whose key matches is updated, and lines with no matching
                ' team are skipped.
                If glTeamDB(i).Name & "_" & glTeamDB(i).Nickname = S(0) Then
                    glTeamDB(i).SingleRB = S(1) = "1"
                    glTeamDB(i).SingleWing = S(2) = "1"
                    Exit For
                End If
            Next
        Loop
        F_SW.Close()
        F_FS.Close()
    End Sub
    ''' <summary>
    ''' sT picks one side of the current game, 0 or 1, and 1 - sT is the opponent. The routine
    ''' writes that side's pass matrix, appends a summary line and writes an RB and WR keying list,
    ''' and runs only when TestOutput is on.
    ''' </summary>
    Public Sub OutPutPassMatrix(ByVal sT As Integer)
        If Not glUserOpt.TestOutput Then Exit Sub

        CreateDir(glUserPath & "Test\")
        With glGame(glGlobal.RTSGame)
            Dim F_FS As FileStream
            Dim F_SW As StreamWriter

            Dim F_text As String = glUserPath & "Test\" & glGlobal.Year & " " & Trim(glTeamDB(.Teams(sT).ID).AKA) & ".txt"
            F_FS = New FileStream(F_text, FileMode.Create)
            F_SW = New StreamWriter(F_FS)
            F_SW.WriteLine("-------------vs " & Trim(glTeamDB(.Teams(1 - sT).ID).AKA) & "--------------")
            ' Pass is written from index 5 down to 1, so header S lines up with Pass(5) and L
            ' lines up with Pass(1).
            F_SW.WriteLine("QB,S,MS,M,ML,L")
            F_SW.WriteLine(Trim(.Players(sT).Players(.QB(sT)).sName) & "," & Format(.Teams(sT).Pass(5), "") & "," &
                           Format(.Teams(sT).Pass(4), "") & "," & Format(.Teams(sT).Pass(3), "") & "," &
                           Format(.Teams(sT).Pass(2), "") & "," & Format(.Teams(sT).Pass(1), ""))
            F_SW.WriteLine("Name,Calc Rec,S,MS,M,ML,L")
            ' Rows 1 to 24 are written only when column 7 is positive. Column 6 holds the player
            ' index used to look up the name, column 0 holds the Calc Rec value, and columns 5 to
            ' 1 follow the S to L order.
            For p = 1 To 24 'For All Players
                If .Teams(sT).PassMatrix(p, 7) > 0 Then
                    F_SW.WriteLine(Trim(.Players(sT).Players(CInt(.Teams(sT).PassMatrix(p, 6))).sName) & "," & Format(.Teams(sT).PassMatrix(p, 0), "") & "," &
                           Format(.Teams(sT).PassMatrix(p, 5), "") & "," & Format(.Teams(sT).PassMatrix(p, 4), "") & "," &
                           Format(.Teams(sT).PassMatrix(p, 3), "") & "," & Format(.Teams(sT).PassMatrix(p, 2), "") & "," &
                           Format(.Teams(sT).PassMatrix(p, 1), ""))
                End If
            Next
            F_SW.Close()
            F_FS.Close()

            F_text = glUserPath & "Test\" & "PassMatrixSummary.txt"
            ' FileMode.Append means the summary adds one line for each call.
            F_FS = New FileStream(F_text, FileMode.Append)
            F_SW = New StreamWriter(F_FS)
            F_SW.WriteLine(glGlobal.Year & "," & Trim(glTeamDB(.Teams(sT).ID).AKA) & "," & Trim(.Players(sT).Players(.QB(sT)).sName) & "," &
                           Format(.Teams(sT).MMLDiff, "") & "," & Format(.Teams(sT).Pass(5), "") & "," &
                           Format(.Teams(sT).Pass(4), "") & "," & Format(.Teams(sT).Pass(3), "") & "," &
                           Format(.Teams(sT).Pass(2), "") & "," & Format(.Teams(sT).Pass(1), ""))
            F_SW.Close()
            F_FS.Close()

            F_text = glUserPath & "Test\" & glGlobal.Year & " " & Trim(glTeamDB(.Teams(sT).ID).AKA) & "-Keying.txt"
            F_FS = New FileStream(F_text, FileMode.Create)
            F_SW = New StreamWriter(F_FS)
            F_SW.WriteLine("-------------vs " & Trim(glTeamDB(.Teams(1 - sT).ID).AKA) & "--------------")
            F_SW.WriteLine("-------------RBS--------------")
            ' Index 0 is skipped, and players with UID 0 are left out of both lists.
            For p = 1 To .Players(sT).Players.Count - 1
                With .Players(sT).Players(p)
                    If .RB.Pos > 0 And .UID > 0 Then
                        F_SW.WriteLine(Trim(.sName) & "," & Format(.DCNew, ""))
                    End If
                End With
            Next
            F_SW.WriteLine("-------------WRS--------------")
            For p = 1 To .Players(sT).Players.Count - 1
                With .Players(sT).Players(p)
                    ' Requiring RB.Pos = 0 keeps anyone already listed under RBS out of the WRS
                    ' list.
                    If .RB.Pos = 0 And .Rec.Pos > 0 And .UID > 0 Then
                        F_SW.WriteLine(Trim(.sName) & "," & Format(.DCNew, ""))
                    End If
                End With
            Next
            F_SW.Close()
            F_FS.Close()

        End With
    End Sub
    ''' <summary>
    ''' Appends one line per call to a file for each year, naming Teams(0) and then Teams(1) of the
    ''' current game, so repeated calls for the same game add duplicate lines.
    ''' </summary>
    Public Sub OutputKOOB()
        Dim F_FS As FileStream
        Dim F_SW As StreamWriter

        CreateDir(glUserPath & "Test\")
        With glGame(glGlobal.RTSGame)
            Dim F_text As String = glUserPath & "Test\" & "Games with KOOB_" & glGlobal.Year & ".txt"
            F_FS = New FileStream(F_text, FileMode.Append)
            F_SW = New StreamWriter(F_FS)
            F_SW.WriteLine(Trim(glTeamDB(.Teams(0).ID).AKA) & " at " & Trim(glTeamDB(.Teams(1).ID).AKA))
            F_SW.Close()
            F_FS.Close()
        End With

    End Sub
    ''' <summary>
    ''' Same as OutputKOOB, but it logs to the KOOBRet file for the year.
    ''' </summary>
    Public Sub OutputKOOBRet()
        Dim F_FS As FileStream
        Dim F_SW As StreamWriter

        CreateDir(glUserPath & "Test\")
        With glGame(glGlobal.RTSGame)
            Dim F_text As String = glUserPath & "Test\" & "Games with KOOBRet_" & glGlobal.Year & ".txt"
            F_FS = New FileStream(F_text, FileMode.Append)
            F_SW = New StreamWriter(F_FS)
            F_SW.WriteLine(Trim(glTeamDB(.Teams(0).ID).AKA) & " at " & Trim(glTeamDB(.Teams(1).ID).AKA))
            F_SW.Close()
            F_FS.Close()
        End With

    End Sub
#End Region

End Module
