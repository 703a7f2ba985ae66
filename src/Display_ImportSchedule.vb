' Checks for, writes and reads back a comma-separated schedule file named after the current year,
' in a per-user ScheduleImport folder that gets a "C" suffix in college mode. ExportSchedule
' writes one eight-field line per game: week, day, month, year, visitor AKA, home AKA, neutral
' flag and night flag. ImportSchedule_Click reads that same format in two passes. The first pass
' only validates the file, and any error stops the import before glScheduleDB is touched. The
' second pass rebuilds glScheduleDB and glScheduleNos, then resets the season and redisplays the
' schedule.
Option Strict Off
Option Explicit On

Imports System
Imports System.IO

Module Display_ImportSchedule
  Function fImportSchedule() As Boolean
    Dim FilePath As String = glUserPath & "ScheduleImport"
    If glUserOpt.College Then FilePath = FilePath & "C"

    Dim di As New IO.DirectoryInfo(FilePath)
    If di.Exists = False Then Return (False)

    Dim NoFiles As Integer = di.GetFiles("*.*").Length
    If NoFiles = 0 Then Return (False)

    Dim diar1 As IO.FileInfo() = di.GetFiles()
    Dim dra As System.IO.FileInfo
    For Each dra In diar1
      ' Strips the last four characters (the extension) and compares the rest with the year, so
      ' with Year 31 the file "31.txt" (length 6) gives "31" and matches. The length guard keeps
      ' Left from getting a negative count.
      If Len(dra.Name) >= 4 AndAlso Left(dra.Name, Len(dra.Name) - 4) = glGlobal.Year Then Return (True)
    Next

    Return (False)
  End Function

  Public Sub ExportSchedule()
    Dim FilePath As String = glUserPath & "ScheduleImport"
    If glUserOpt.College Then FilePath = FilePath & "C"
    IO.Directory.CreateDirectory(FilePath)
    Dim fs As New IO.FileStream(FilePath & "\" & glGlobal.Year & ".txt", IO.FileMode.Create)
    Dim sw As New IO.StreamWriter(fs)

    ' Starts at 1 because slot 0 of glScheduleDB is the empty placeholder that the import adds.
    For i As Integer = 1 To glScheduleDB.Count - 1
      With glScheduleDB(i)
        Dim tmpStr As String = .Week & "," & .Day & "," & .Month & "," & .Year & "," & _
                               glTeamDB(.t(countType.vt)).AKA & "," & glTeamDB(.t(countType.ht)).AKA
        ' Flags are written as 1 or 0, and the import treats only a value of 1 as true.
        If .Neutral Then tmpStr = tmpStr & ",1" Else tmpStr = tmpStr & ",0"
        If .Night Then tmpStr = tmpStr & ",1" Else tmpStr = tmpStr & ",0"
        sw.WriteLine(tmpStr)
      End With
    Next

    sw.Close()
    fs.Close()
  End Sub

  Public Sub ImportSchedule_Click()
    RooMessage("Import Schedule", "This will replace the existing schedule AND reset the season", "", 1, True)
    ' A return value of 2 from the confirmation dialog cancels the import before the file is
    ' opened.
    If glGlobal.MessageReturn = 2 Then Return

    Dim FilePath As String = glUserPath & "ScheduleImport"
    If glUserOpt.College Then FilePath = FilePath & "C"
    FilePath = FilePath & "\" & glGlobal.Year & ".txt"

    Dim fs As New IO.FileStream(FilePath, IO.FileMode.Open)
    Dim sr As New IO.StreamReader(fs)

    ' Slot 0 is set whenever any error is found, and slots 1 to 4 record which kinds were seen, so
    ' each kind is reported once however many lines have it.
    Dim Error_Types(4) As Boolean
    Dim ErrorTeam As String = ""
    Dim ErrorHomeTeam As String = ""
    Do While sr.EndOfStream = False
      Dim temps() As String = Split(sr.ReadLine(), ",")
      Dim fNextLine As Boolean = False
      'Error 1: wrong # of fields
      If UBound(temps) <> 7 Then
        ' Split on an empty or blank line yields a single element, so such lines are skipped
        ' rather than counted as format errors.
        If UBound(temps) = 0 And Trim(temps(0)) = "" Then
          '--- do nothing -- skip empty line
        Else
          Error_Types(1) = True
          Error_Types(0) = True
        End If
        fNextLine = True
      End If

      If fNextLine = False Then
        'Error 2: invalid date
        If UBound(temps) = 7 Then
          Dim iDay As Integer = Val(temps(1))
          Dim iMonth As Integer = Val(temps(2))
          Dim iYear As Integer = Val(temps(3))
          If IsValidDate(iDay, iMonth, iYear) = False Then
            Error_Types(2) = True
            fNextLine = True
            Error_Types(0) = True
          End If

          'Error 3: Team doesn't exist
          Dim iT(1) As Integer
          For i As Integer = 1 To glTeamDB.Count - 1
            ' Team names match case-insensitively after trimming. An unmatched name leaves its
            ' slot at 0, which is never a team because the loop starts at 1.
            If LCase(Trim(glTeamDB(i).AKA)) = LCase(Trim(temps(4))) Then iT(0) = i
            If LCase(Trim(glTeamDB(i).AKA)) = LCase(Trim(temps(5))) Then iT(1) = i
          Next
          ' The last unmatched visiting and home names are kept separately for their messages.
          If iT(0) = 0 Then Error_Types(3) = True : Error_Types(0) = True : ErrorTeam = Trim(temps(4))
          If iT(1) = 0 Then Error_Types(4) = True : Error_Types(0) = True : ErrorHomeTeam = Trim(temps(5))
        End If
      End If
    Loop
    sr.Close()
    fs.Close()

    If Error_Types(0) = True Then
      Dim Msg As String = ""
      For i As Integer = 1 To 4
        If Error_Types(i) = True Then
          Select Case i
            Case 1
              Msg = Msg & "File Format is incorrect for at least one game." & vbCr
            Case 2
              Msg = Msg & "Date is invalid for at least one game." & vbCr
            Case 3
              Msg = Msg & "Visiting Team " & ErrorTeam & " is incorrect for at least one game." & vbCr
            Case 4
              Msg = Msg & "Home Team " & ErrorHomeTeam & " is incorrect for at least one game." & vbCr
          End Select
        End If
      Next
      RooMessage("File Errors", Msg, "Please check file and re-import", 2, True)
      Return
    End If

    'Now import file into glScheduleDB
    fs = New IO.FileStream(FilePath, IO.FileMode.Open)
    sr = New IO.StreamReader(fs)
    glScheduleDB.Clear()
    ' A blank entry is re-added at index 0 so that games start at 1, and glScheduleNos gets a
    ' matching 0.
    glScheduleDB.Add(New c_ScheduleDB)
    glScheduleNos.Clear()
    glScheduleNos.Add(0)

    Do While sr.EndOfStream = False
      Dim temps() As String = Split(sr.ReadLine(), ",")
      If UBound(temps) = 0 And Trim(temps(0)) = "" Then
        '--- do nothing -- skip empty line
      ElseIf UBound(temps) = 7 Then
        glScheduleDB.Add(New c_ScheduleDB)
        ' glScheduleNos records each new game's index in glScheduleDB.
        glScheduleNos.Add(glScheduleDB.Count - 1)
        With glScheduleDB(glScheduleDB.Count - 1)
          .Week = Val(temps(0))
          .Day = Val(temps(1))
          .Month = Val(temps(2))
          .Year = Val(temps(3))
          For i As Integer = 1 To glTeamDB.Count - 1
            If LCase(Trim(glTeamDB(i).AKA)) = LCase(Trim(temps(4))) Then .t(countType.vt) = i
            If LCase(Trim(glTeamDB(i).AKA)) = LCase(Trim(temps(5))) Then .t(countType.ht) = i
          Next
          ' The stadium always comes from the home team, including for neutral games.
          .Stadium = glTeamDB(.t(countType.ht)).Stadium
          .Neutral = (Val(temps(6)) = 1)
          .Night = (Val(temps(7)) = 1)
        End With
      End If
    Loop
    sr.Close()
    fs.Close()
    ' The season is reset only after the new schedule is fully loaded, and the schedule is then
    ' redrawn.
    ResetSeason(glSeasonOpt.KeepInj, glSeasonOpt.KeepQBStarts, False, False, False)
    ShowSchedule(True, True)
  End Sub

End Module
