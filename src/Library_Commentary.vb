' Builds and serves play-by-play commentary. BuildCommentary parses the description text files
' into two lists: glCommH holds headers keyed by folder, file and section, each with a weighted
' pool of entries, and glCommD holds the descriptions. It then serializes both lists and writes
' text copies of them. GetCommIndex later reads those headers to draw a weighted random
' description index, so the lists must be filled before any lookup. The other routines work on the
' current game, glGame(glGlobal.RTSGame): they clear the commentary panels, turn dice rolls into
' commentary text, decide whether a coach is present, and in Comm_Analyst pick analyst sections
' and pass-reason codes.
Imports System.IO
Imports System.Windows
Imports System.Windows.Input

Module Commentary_Main

    ''' <summary>
    ''' Returns the glCommD position of a description drawn at random, by weight, from the header
    ''' whose folder, file and section match the arguments, ignoring case and surrounding spaces. It
    ''' prints a debug line and returns 0 when no matching header yields a pick.
    ''' </summary>
    Function GetCommIndex(ByVal Dir As String, ByVal File As String, ByVal Section As String) As Integer
        Dim lComm As Integer = 0

        Dim lWeight As Integer = 0

        For c = 0 To glCommH.Count - 1
            With glCommH(c)
                If Trim(LCase(.Dir)) = Trim(LCase(Dir)) Then
                    If Trim(LCase(.File)) = Trim(LCase(File)) Then
                        If Trim(LCase(.Section)) = Trim(LCase(Section)) Then
                            ' Tot(0) holds the sum of the entry weights, so the draw spans the
                            ' total weight. Real entries start at slot 1, and Index(0) is only a
                            ' placeholder.
                            Dim lRand As Integer = fRand(.Tot(0), 0)
                            For w = 1 To .Tot.Count - 1
                                lWeight = lWeight + .Tot(w)
                                ' Cumulative walk: with weights 1, 3, 2 (Tot(0) = 6) and a draw of
                                ' 3, the running sum reaches 1 and then 4, so the second entry,
                                ' Index(2), is returned.
                                If lRand <= lWeight Then
                                    lComm = .Index(w)
                                    Return lComm
                                End If
                            Next
                        End If
                    End If
                End If
            End With
        Next

        ' 0 is also a valid glCommD position, so a failed lookup gives callers the first
        ' description rather than an error.
        Debug.Print("Missing Comm: " & Dir & ", " & File & ", " & Section)

        Return lComm

    End Function

    ''' <summary>
    ''' Empties the current game's commentary list. The on-screen commentary, dice and notes panels
    ''' are cleared, and the commentary is scrolled back to the top, only when the game is not
    ''' autoplaying; glSeasonW is not touched in that mode.
    ''' </summary>
    Sub ClearComm()
        With glGame(glGlobal.RTSGame)
            .Comm.Clear()
        End With

        If Not glGame(glGlobal.RTSGame).AutoPlay Then
            glSeasonW.stk_comm.Children.Clear()
            glSeasonW.sv_comm.ScrollToTop()
            glSeasonW.stk_dice.Children.Clear()
            glSeasonW.stk_notes.Children.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Replaces every occurrence of Find within Des in place. Because Des is ByRef the caller's
    ''' string changes, and it is left as is when Find is absent.
    ''' </summary>
    Sub CommReplace(ByRef Des As String, ByVal Find As String, ByVal ToReplace As String)
        If InStr(Des, Find) > 0 Then
            Des = Replace(Des, Find, ToReplace)
        End If
    End Sub

    ''' <summary>
    ''' Button handler whose sender Tag picks a maintenance task. Tags 2–4 and 7–10 run their task
    ''' and return. Tags 5 and 6 have no Exit Sub, so after their task the commentary rebuild below
    ''' also runs, as it does for any other tag.
    ''' </summary>
    Sub BuildCommentary(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Select Case CType(sender, FrameworkElement).Tag
            Case "2"
                glUserOpt.College = False
                APFromFile()
                Exit Sub
            Case "3"
                glUserOpt.College = True
                APFromFile()
                Exit Sub
            Case "4"
                glUserOpt.College = False
                Backupall()
                Exit Sub
            Case "5"
                Mouse.OverrideCursor = Cursors.Wait
                OutputPreviewRatings()
                Mouse.OverrideCursor = Nothing
            Case "6"
                glUserOpt.College = False
                ShowCreateFromFile()
            Case "7"
                glUserOpt.College = True
                ShowCreateFromFile()
                Exit Sub
            Case "8"
                glUserOpt.College = True
                Backupall()
                Exit Sub
            Case "9"
                glUserOpt.College = False
                LoadStatsTeam()
                MsgBox("Done")
                Exit Sub
            Case "10"
                glUserOpt.College = True
                LoadStatsTeam()
                MsgBox("Done")
                Exit Sub
        End Select

        ' The rebuild walks each subfolder of DescriptionsV4 under glUserPath. The folder name
        ' becomes Dir and each file name, less its last four characters, becomes File; these plus
        ' the section are the keys GetCommIndex matches.
        Mouse.OverrideCursor = Cursors.Wait

        Dim CommDirInfo As New DirectoryInfo(glUserPath & "DescriptionsV4\")
        Dim d() As DirectoryInfo = CommDirInfo.GetDirectories

        Dim dDirectoryInfo As DirectoryInfo
        Dim dFileInfo As FileInfo
        Dim dFileH As FileStream
        Dim dFileR As StreamReader
        Dim dFileW As StreamWriter

        Dim lDirectory As String
        Dim lFile As String

        Dim lLine As String
        Dim lText As String
        Dim lSection As String

        Dim lNo, lTo, lT, lComm As Integer

        ' Both lists are rebuilt from scratch, so header Index values point only into the glCommD
        ' built by this run.
        glCommD.Clear()
        glCommH.Clear()

        For Each dDirectoryInfo In d
            lDirectory = dDirectoryInfo.Name

            For Each dFileInfo In dDirectoryInfo.GetFiles
                lFile = dFileInfo.Name
                lLine = ""
                dFileH = New FileStream(dFileInfo.FullName, FileMode.OpenOrCreate, FileAccess.Read)
                dFileR = New StreamReader(dFileH)
                Do Until dFileR.EndOfStream
                    lText = dFileR.ReadLine
                    lText = Trim(lText)
                    If Trim(lText) <> "" Then
                        ' A bracketed line opens a new header. Tot(0) and Index(0) start at 0 so
                        ' that slot 0 can carry the running weight total and real entries begin at
                        ' slot 1.
                        If Left(lText, 1) = "[" Then
                            lSection = Replace(lText, "[", "")
                            lSection = Replace(lSection, "]", "")

                            glCommH.Add(New c_CommH)
                            With glCommH(glCommH.Count - 1)
                                .Dir = lDirectory
                                .File = Left(lFile, Len(lFile) - 4)
                                .Section = lSection
                                .Tot.Add(0)
                                .Index.Add(0)
                            End With
                        Else
                            ' Data lines are fixed-position: character 1 is No, characters 3–4 the
                            ' weight, and the last four characters hold Time then Sound as
                            ' two-digit pairs. Val yields 0 for anything non-numeric. For "1 05Run
                            ' left0312" this gives No 1, weight 5, Time 3 and Sound 12.
                            lNo = Val(Left(lText, 1))
                            lTo = Val(Mid(lText, 3, 2))
                            lT = Val(Mid(lText, Len(lText) - 3, 2))
                            lComm = Val(Right(lText, 2))

                            glCommD.Add(New c_CommD)
                            With glCommD(glCommD.Count - 1)
                                ' The description starts at character 5 and drops the four prefix
                                ' and four suffix characters, giving "Run left" for the example
                                ' above.
                                .Des = Mid(lText, 5, Len(lText) - 8)

                                ' Text corrections are applied to each description before it is
                                ' stored, so the serialized data carries the corrected wording.
                                If InStr(.Des, "shuts down that play for no negative") > 0 Then
                                    .Des = Replace(.Des, " no", "")
                                End If
                                If InStr(.Des, "picthed") > 0 Then
                                    .Des = Replace(.Des, "picthed", "pitched")
                                End If
                                If InStr(.Des, "’") > 0 Then
                                    .Des = Replace(.Des, "’", "'")
                                End If
                                If InStr(.Des, "sidelne") > 0 Then
                                    .Des = Replace(.Des, "sidelne", "sideline")
                                End If
                                If InStr(.Des, "advnatage") > 0 Then
                                    .Des = Replace(.Des, "advnatage", "advantage")
                                End If
                                If InStr(.Des, "piches") > 0 Then
                                    .Des = Replace(.Des, "piches", "pitches")
                                End If
                                If InStr(.Des, "thw rong") > 0 Then
                                    .Des = Replace(.Des, "thw rong", "the wrong")
                                End If
                                If InStr(.Des, "shoved ON") > 0 Then
                                    .Des = Replace(.Des, "shoved ON", "shoved OB")
                                End If

                                If InStr(.Des, "ehads") <> 0 Then
                                    .Des = Replace(.Des, "ehads", "heads")
                                End If
                                If InStr(.Des, "afetr") <> 0 Then
                                    .Des = Replace(.Des, "afetr", "after")
                                End If
                                If InStr(.Des, "faield") <> 0 Then
                                    .Des = Replace(.Des, "faield", "failed")
                                End If
                                .Sound = lComm
                                .Time = lT
                                .No = lNo
                            End With

                            ' Every data line is kept in glCommD, but only lines with No 1 join
                            ' the weighted pool of the most recently read header. That header may
                            ' come from an earlier file if the current file has no header yet.
                            ' Other lines are reachable only by their glCommD position.
                            If lNo = 1 Then
                                With glCommH(glCommH.Count - 1)
                                    .Tot.Add(lTo)
                                    ' Keeps Tot(0) equal to the sum of the pool weights, which is
                                    ' the draw range GetCommIndex relies on.
                                    .Tot(0) += lTo
                                    .Index.Add(glCommD.Count - 1)
                                End With
                            End If
                        End If
                    End If
                Loop
                dFileH.Close()
                dFileR.Close()
            Next
        Next

        'serialize

        SerializeBinary(glCommD, glPath & "data\CommD.s10")
        ' Written from the same parse as glCommD, so the header Index values refer to positions in
        ' the CommD.s10 list.
        SerializeBinary(glCommH, glPath & "data\CommH.s10")



        ' The wait cursor is released before the text dumps are written.
        Mouse.OverrideCursor = Nothing

        'output commentary

        dFileH = New FileStream(glUserPath & "CommH.txt", FileMode.Create, FileAccess.Write)
        dFileW = New StreamWriter(dFileH)
        Dim lText2 As String
        ' One line per header: Dir, File and Section, then each Tot/Index pair starting with slot
        ' 0, so the first pair is the weight total and 0.
        For i = 0 To glCommH.Count - 1
            lText2 = glCommH(i).Dir & ","
            lText2 &= glCommH(i).File & ","
            lText2 &= glCommH(i).Section & ","
            For b = 0 To glCommH(i).Tot.Count - 1
                lText2 &= glCommH(i).Tot(b) & ","
                lText2 &= glCommH(i).Index(b) & ","
            Next
            dFileW.WriteLine(lText2)
        Next
        dFileW.Close()
        dFileH.Close()

        dFileH = New FileStream(glUserPath & "CommD.txt", FileMode.Create, FileAccess.Write)
        dFileW = New StreamWriter(dFileH)
        Dim lText1 As String
        For i = 0 To glCommD.Count - 1
            ' Each description is prefixed by its position, the same number stored in the header
            ' Index lists, so the two text files can be cross-referenced.
            lText1 = Format(i) & "," & glCommD(i).Des
            dFileW.WriteLine(lText1)
        Next
        dFileW.Close()
        dFileH.Close()

        Mouse.OverrideCursor = Nothing

    End Sub

    ''' <summary>
    ''' Finds the first PlayDice entry whose trimmed Title equals sText and sends its rolls to
    ''' StraightComm as dash-separated numbers. Nothing is shown when no title matches.
    ''' </summary>
    Sub ShowDiceComm(ByVal sText As String, Optional ByVal sShowX As Boolean = False)
        Dim i As Integer

        Dim lText As String

        With glGame(glGlobal.RTSGame)
            For i = 0 To .PlayDice.Count - 1
                If Trim(.PlayDice(i).Title) = sText Then
                    ' A title ending in "*" marks the first die with an asterisk, for example
                    ' "12*-3-5".
                    If Right(sText, 1) = "*" Then
                        If .PlayDice(i).Dice1 < 51 Then
                            lText = Format(.PlayDice(i).Dice1) & "*-"
                        Else
                            lText = Format(.PlayDice(i).Dice1) & "*-"
                        End If
                    Else
                        lText = Format(.PlayDice(i).Dice1) & "-"
                    End If
                    lText &= Format(.PlayDice(i).Dice2) & "-"
                    lText &= Format(.PlayDice(i).Dice3)

                    ' The entry directly after the match can add one more number: a "Key" entry
                    ' adds its own Dice1, and a "Hur" entry adds the play's RKDice. With rolls 12,
                    ' 3, 5 and a following Key roll of 7 the text is "12-3-5-7". The bounds test
                    ' keeps i + 1 inside the list.
                    If i <> .PlayDice.Count - 1 Then
                        If Trim(.PlayDice(i + 1).Title) = "Key" Then
                            lText &= "-" & Format(.PlayDice(i + 1).Dice1)
                        End If
                        If Trim(.PlayDice(i + 1).Title) = "Hur" Then
                            lText &= "-" & Format(.Play.RKDice)
                        End If
                    End If

                    StraightComm(lText, 0, 0)
                    Exit For
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Reports whether a coach counts as present for team sT, whose game-side index is sGT, with
    ''' sOff selecting offense or defense. A connected internet session answers True at once.
    ''' </summary>
    Function fIsCoach(ByVal sT As Integer, ByVal sGT As Integer, ByVal sOff As Boolean) As Boolean
        fIsCoach = False

        If glInternet.Connected Then
            fIsCoach = True
            Exit Function
        End If

        Dim lC As String = ""

        With glGame(glGlobal.RTSGame)
            Dim lStartGame, lEndGame As Integer
            GetTeamGames(lStartGame, lEndGame, sT, 0)

            ' Checks the three coach slots of sT. A slot counts if its coach joined at or before
            ' lStartGame, has not left (CoachOUT 0) or left at or after it, and has a non-blank
            ' code. lC is empty, so the last test repeats the blank check.
            For i = 0 To 2
                If glTeamDB(sT).CoachIN(i) <= lStartGame Then
                    If glTeamDB(sT).CoachOUT(i) = 0 Or glTeamDB(sT).CoachOUT(i) >= lStartGame Then
                        If Trim(glTeamDB(sT).CoachC(i)) <> "" Then
                            If glTeamDB(sT).CoachC(i) <> lC Then
                                fIsCoach = True
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

            ' With no team coach, the user's own coach option applies, but only for the side the
            ' human controls: the offense test uses AIOff and the defense test AIDef of game team
            ' sGT.
            If fIsCoach = False Then
                If sOff Then
                    If Not .Teams(sGT).AIOff Then
                        If glUserOpt.Coach And Trim(glUserOpt.CoachC) <> "" Then
                            fIsCoach = True
                        End If
                    End If
                Else
                    If Not .Teams(sGT).AIDef Then
                        If glUserOpt.Coach And Trim(glUserOpt.CoachC) <> "" Then
                            fIsCoach = True
                        End If
                    End If
                End If
            End If
        End With
    End Function

End Module

Module Comm_Analyst

    ''' <summary>
    ''' Adds analyst commentary after a play where a BB, FB or TE effect applied. Each effect flag
    ''' is checked in turn, so one play can trigger comments from several of them.
    ''' </summary>
    Sub ShowAnalyst()
        'check COP.

        Dim lSt As String = ""

        With glGame(glGlobal.RTSGame)
            ' Skips plays where possession changed during the play, plays with COP or a flag down,
            ' and plays where YardLine plus ToGo exceeds 99.
            If .Play.OriginalPoss <> .Poss Then Exit Sub 'returned kick or fumble
            If .Play.COP Then Exit Sub
            If .Play.FlagDown Then Exit Sub
            If .YardLine + .ToGo > 99 Then Exit Sub

            If .Play.BBEffect Then
                ' When ThisPlay is 2 the "AnalystQ" source is used instead of "Analyst". lSt is
                ' not reset between blocks, but all three blocks test the same ThisPlay.
                If .Play.ThisPlay = 2 Then
                    lSt = "Q"
                End If
                ' Comments are added only while Poss still equals OldPoss. A rushing touchdown
                ' outranks a pending conversion, which outranks the yardage comments. Otherwise a
                ' return of 2–6 yards and one of 7 or more pick different sections, under 2 yards
                ' picks none, and fourth and one adds a further comment.
                If .Poss = .OldPoss Then
                    'td
                    If .Play.RushTD Then
                        ShowComm("Analyst\Analyst" & lSt, "BBTD", "", False, False)
                        'pt2
                    ElseIf .Play.NeedXP Then
                        ShowComm("Analyst\Analyst" & lSt, "BBPT2", "", False, False)
                    Else
                        'early return, far return
                        Select Case .Play.ReturnYds
                            Case 2 To 6
                                ShowComm("Analyst\Analyst" & lSt, "BB26Yds", "", False, False)
                            Case Is > 6
                                ShowComm("Analyst\Analyst" & lSt, "BB7+Yds", "", False, False)
                        End Select
                        'firsts
                        If .Down = 4 And .ToGo = 1 Then
                            ShowComm("Analyst\Analyst" & lSt, "BB4and1", "", False, False)
                        End If
                    End If
                End If
            End If
            If .Play.FBEffect Then
                If .Play.ThisPlay = 2 Then
                    lSt = "Q"
                End If
                If .Poss = .OldPoss Then
                    'td
                    If .Play.RushTD Then
                        ShowComm("Analyst\Analyst" & lSt, "FBTD", "", False, False)
                        'pt2
                    ElseIf .Play.NeedXP Then
                        ShowComm("Analyst\Analyst" & lSt, "FBPT2", "", False, False)
                    Else
                        'early return, far return
                        Select Case .Play.ReturnYds
                            Case 2 To 6
                                ShowComm("Analyst\Analyst" & lSt, "FB26Yds", "", False, False)
                            Case Is > 6
                                ShowComm("Analyst\Analyst" & lSt, "FB7+Yds", "", False, False)
                        End Select
                        'firsts
                        If .Down = 4 And .ToGo = 1 Then
                            ShowComm("Analyst\Analyst" & lSt, "FB4and1", "", False, False)
                        End If
                    End If
                End If
            End If
            If .Play.TEEffect Then
                If .Play.ThisPlay = 2 Then
                    lSt = "Q"
                End If
                If .Poss = .OldPoss Then
                    'td
                    If .Play.RushTD Then
                        ShowComm("Analyst\Analyst" & lSt, "TETD", "", False, False)
                        'pt2
                    ElseIf .Play.NeedXP Then
                        ShowComm("Analyst\Analyst" & lSt, "TEPT2", "", False, False)
                    Else
                        'early return, far return
                        Select Case .Play.ReturnYds
                            Case 2 To 6
                                ShowComm("Analyst\Analyst" & lSt, "TE26Yds", "", False, False)
                            Case Is > 6
                                ShowComm("Analyst\Analyst" & lSt, "TE7+Yds", "", False, False)
                        End Select
                        'firsts
                        If .Down = 4 And .ToGo = 1 Then
                            ShowComm("Analyst\Analyst" & lSt, "TE4and1", "", False, False)
                        End If
                    End If
                End If
            End If


        End With

    End Sub

    ''' <summary>
    ''' Picks the reason for a completed pass. Starting from sComp, it subtracts each positive
    ''' An_Pass(1..10) in order, and the first Q that brings the remainder to or below An_Pass(0)
    ''' becomes PassReason; if none does, PassReason keeps its value. Example: An_Pass(0) 40, sComp
    ''' 70, An_Pass(1) 10 and An_Pass(2) 25 give 60 and then 35, so the reason is 2.
    ''' </summary>
    Sub WhyComplete(ByVal sComp As Single)
        Dim My_Max As Integer
        Dim Q As Integer

        With glGame(glGlobal.RTSGame)
            My_Max = .Analyst.An_Pass(0)
            For Q = 1 To 10
                If glGame(glGlobal.RTSGame).Analyst.An_Pass(Q) > 0 Then
                    sComp = sComp - .Analyst.An_Pass(Q)
                    If My_Max >= sComp Then
                        .Play.PassReason = Q
                        Exit For
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Picks the reason for an incomplete pass from An_Pass. sComp is ByVal, so the caller's value
    ''' is untouched.
    ''' </summary>
    Sub WhyIncomplete(ByVal sComp As Single)
        Dim My_Max As Integer
        Dim Q, R As Integer


        With glGame(glGlobal.RTSGame)
            My_Max = .Analyst.An_Pass(0)
            ' If An_Pass(0) exceeds An_Pass(15), reason 15 wins outright.
            If My_Max > .Analyst.An_Pass(15) Then
                .Play.PassReason = 15
            Else
                ' Negative entries 12–14 are added to R as positive amounts. Since R only grows,
                ' once sComp + R reaches An_Pass(0) the later checks also pass and overwrite, so
                ' the highest index that passes wins. Example: An_Pass(0) 50, sComp 30 and
                ' An_Pass(12) -10 give 40, which fails; An_Pass(13) -15 then gives 55, so the
                ' reason is 13.
                If .Analyst.An_Pass(12) < 0 Then
                    R = R - .Analyst.An_Pass(12)
                    If My_Max <= sComp + R Then
                        .Play.PassReason = 12
                    End If
                End If
                If .Analyst.An_Pass(13) < 0 Then
                    R = R - .Analyst.An_Pass(13)
                    If My_Max <= sComp + R Then
                        .Play.PassReason = 13
                    End If
                End If
                If .Analyst.An_Pass(14) < 0 Then
                    R = R - .Analyst.An_Pass(14)
                    If My_Max <= sComp + R Then
                        .Play.PassReason = 14
                    End If
                End If

                ' Relies on PassReason being 0 on entry, since any nonzero value, whether set here
                ' or earlier, ends the search.
                If .Play.PassReason <> 0 Then
                    Exit Sub
                End If

                ' Entries 1–10 continue from the total reached with R, and here the first negative
                ' entry that lifts sComp to An_Pass(0) is kept.
                sComp += R
                For Q = 1 To 10
                    If .Analyst.An_Pass(Q) < 0 Then
                        sComp -= .Analyst.An_Pass(Q)
                        If My_Max <= sComp Then
                            .Play.PassReason = Q
                            Exit For
                        End If
                    End If
                Next
            End If
        End With
    End Sub

End Module
