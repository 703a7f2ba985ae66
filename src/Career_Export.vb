Imports System.IO
Module Career_Export
    Public Sub ExportCareer()
        ' Export QB Overall Career Statistics by Every Year

        ' Each associative index value one player for each year Year Data is 2014-1970 so 45
        ' End Year is 2015-1970 only till 2014.  Each player starts 1 PlayerCount but we need only year counts.

        Dim Data(10000, 45) As Integer
        ' Column 0 holds the starting age and columns 1 to 45 hold the years 1970 to 2014. Rows
        ' start at 1, and the array holds at most 10000 players.
        Dim PlayerCount As Integer = 0
        Dim PlayerList(10000) As String
        For EndYear As Integer = 1970 To 2014
            Dim CurrentYearDir As String = glUserPath & fSeasonDir() & "\" & EndYear
            ' Each year's saved player file is loaded into glPlayersDB before it is scanned.
            LSBinary(glPlayersDB, CurrentYearDir & "\player.s10", True)
            For x As Integer = 1 To glPlayersDB.Count - 1
                With glPlayersDB(x)
                    'Add a player
                    If .QB.IsQB = True Then
                        Dim PlayerRow As Integer = 0

                        For a As Integer = 1 To PlayerCount
                            ' A player is identified only by the text "sName,cName", and that same
                            ' text becomes the start of the output line.
                            If (.sName & "," & .cName) = PlayerList(a) Then
                                PlayerRow = a
                                Exit For
                            End If
                        Next
                        If PlayerRow = 0 Then
                            PlayerCount += 1
                            PlayerList(PlayerCount) = .sName & "," & .cName
                            ' Age is recorded only in the first year the player appears.
                            Data(PlayerCount, 0) = .Age   'Rather than age per year, starting age.
                            PlayerRow = PlayerCount
                        End If

                        ' 1970 maps to column 1 and 2014 to column 45. Years in which the player
                        ' is absent stay 0.
                        Data(PlayerRow, EndYear - 1969) = .QB.PVBase
                    End If

                End With
            Next


        Next

        ' Now we have data, string file. 
        Dim fName As String = glUserPath & "Career_QB.txt"
        ' FileMode.Create overwrites any existing export.
        Dim fs As FileStream = New FileStream(fName, FileMode.Create, FileAccess.Write, FileShare.None)
        Dim ff As New StreamWriter(fs)
        ' Loop for each player 1- Count.   Append all array index 0-45. 
        ' Export Column -------------

        For x As Integer = 1 To PlayerCount
            Dim Line As String = PlayerList(x)
            ' Each line has 46 numbers after the name: the age, then one value per year.
            For i As Integer = 0 To 45
                Line = Line & "," & Data(x, i)
            Next
            ff.WriteLine(Line)
        Next
        ' Closing the writer first flushes its buffered text before the stream closes.
        ff.Close()
        fs.Close()

    End Sub
End Module
