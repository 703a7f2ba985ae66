' Saves the stadium records used by the current season to a binary backup file, and later maps
' them back to stadium IDs. BackUPStadiums writes one record per team, one per schedule game and
' one for the playoff setting, in that order, to Stadium_Backup.s10 in the season's year folder.
' RestoreStadiums reads the file in the same order and resolves each record through FindStadiumID.
' FindStadiumID looks the record up in the college or pro stadium list, chosen by
' glUserOpt.College, and appends it when no entry matches. Restoring then rewrites the team,
' schedule and options files.
Imports System.Collections.ObjectModel
Imports System.IO
Module File_Stadiums
    Public Sub BackUPStadiums()

        Dim tmpStadiums As New Collection(Of c_StadiumDB)
        Dim tmpPlayoff_Stadium As c_StadiumDB
        Dim tCount As Integer
        Dim tStadium As c_StadiumDB

        'Populate tmpStadiums
        'create a stadium collection as a backup.....stadiums are not season dependent but I want to make sure
        'I can undo any changes....It starts with the stadium of each team
        'it processes the schedule for added stadiums via the editor and then adds the postseason stadiums
        'each stadiums is stored in a position of the collection.....when restore it will do the reverse of this
        'the teams are at the top, the games follow and run for the number of games, then the postseason
        'game so can just put it back into schedule and team

        For tCount = 1 To glTeamDB.Count - 1
            If glUserOpt.College Then
                ' Team Stadium values are indexes into glStadiumsCDB in college mode and into
                ' glStadiumsPDB otherwise. The record itself is stored, not its index, so a
                ' restore still works after the list has been re-sorted.
                tmpStadiums.Add(glStadiumsCDB(glTeamDB(tCount).Stadium))
            Else
                tmpStadiums.Add(glStadiumsPDB(glTeamDB(tCount).Stadium))
            End If
        Next
        ' Each game adds exactly one entry, so positions stay aligned. With 3 teams (Count 4) and
        ' 5 games (Count 6), indexes 0 to 2 hold teams, 3 to 7 hold games and 8 holds the playoff
        ' stadium.
        For tCount = 1 To glScheduleDB.Count - 1
            ' A game with Stadium 0 still adds this new record, which keeps the positions of later
            ' entries aligned.
            tStadium = New c_StadiumDB
            If glScheduleDB(tCount).Stadium > 0 Then
                If glUserOpt.College Then
                    tStadium = glStadiumsCDB(glScheduleDB(tCount).Stadium)
                Else
                    tStadium = glStadiumsPDB(glScheduleDB(tCount).Stadium)
                End If
            End If
            tmpStadiums.Add(tStadium)
        Next

        ' Like a game, the playoff slot is always written, even when no playoff stadium is set, so
        ' the file always has teams plus games plus one entries.
        tmpPlayoff_Stadium = New c_StadiumDB
        If glSeasonOpt.Playoff_Stadium > 0 Then
            If glUserOpt.College Then
                tmpPlayoff_Stadium = glStadiumsCDB(glSeasonOpt.Playoff_Stadium)
            Else
                tmpPlayoff_Stadium = glStadiumsPDB(glSeasonOpt.Playoff_Stadium)
            End If
        End If
        tmpStadiums.Add(tmpPlayoff_Stadium)

        ' The file is written per season and year, so a restore only reads the backup for the
        ' current glGlobal.Year.
        SerializeBinary(tmpStadiums, glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Stadium_Backup.s10")

    End Sub
    Public Sub RestoreStadiums()
        Dim tStadiums As New Collection(Of c_StadiumDB)
        Dim tCount As Integer
        Dim tCount2 As Integer
        Dim tSaveData As Boolean

        ' Without the backup file there is nothing to restore. The loops below need at least teams
        ' plus games plus one entries, read in the same order they were written.
        If File.Exists(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Stadium_Backup.s10") Then
            DeSerializeBinary(tStadiums, glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Stadium_Backup.s10")
        Else
            Exit Sub
        End If

        ' tCount2 walks the flat backup list while tCount indexes the team list and then the
        ' schedule list. Both loops start at 1, so element 0 of each global list is never touched.
        tCount2 = 0
        For tCount = 1 To glTeamDB.Count - 1
            ' Entries with an empty Name leave the current stadium ID unchanged.
            If tStadiums(tCount2).Name <> "" Then
                glTeamDB(tCount).Stadium = FindStadiumID(tStadiums(tCount2))
            End If
            tCount2 = tCount2 + 1
        Next
        For tCount = 1 To glScheduleDB.Count - 1
            If tStadiums(tCount2).Name <> "" Then
                glScheduleDB(tCount).Stadium = FindStadiumID(tStadiums(tCount2))
            End If
            tCount2 = tCount2 + 1
        Next

        If tStadiums(tCount2).Name <> "" Then
            glSeasonOpt.Playoff_Stadium = FindStadiumID(tStadiums(tCount2))
        End If

        tSaveData = False
        'fix Lucas Oil Stadium
        For tCount = 1 To glStadiumsPDB.Count - 1
            ' Entries with this name are forced to Dome 1, matching what FindStadiumID enforces
            ' for pro stadiums.
            If glStadiumsPDB(tCount).Name = "Lucas Oil Stadium" Then
                If glStadiumsPDB(tCount).Dome = 0 Then
                    glStadiumsPDB(tCount).Dome = 1
                End If
            End If
        Next

        If tSaveData = True Then
            SaveStadiums()
        End If
        'there may be changes above need to save
        SaveStadiums()

        ' The restored IDs live only in memory until these three files are rewritten.
        LSBinary(glTeamDB, glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\team.s10", False)
        LSBinary(glScheduleDB, glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\schedule.s10", False)
        LSBinary(glSeasonOpt, glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\options.s10", False)

        ' Sorting runs last, after every ID has been assigned and saved.
        SortStadiums(glUserOpt.College)
    End Sub

    ''' <summary>
    ''' Returns the index of the list entry that matches Name, City, Dome, Surface, Team and Years.
    ''' Capacity and Weather are not compared but are copied when a new entry is added. Dome is
    ''' clamped to 0..1 before comparing, so a stored value of 2 matches 1. This clamp changes both
    ''' the passed record and the global list.
    ''' </summary>
    Public Function FindStadiumID(ByVal stadium As c_StadiumDB) As Integer
        Dim tCount As Integer
        Dim tStadium As c_StadiumDB

        If glUserOpt.College Then
            FindStadiumID = -1
            If stadium.Dome < 0 Then
                stadium.Dome = 0
            End If
            If stadium.Dome > 1 Then
                stadium.Dome = 1
            End If
            ' Each list entry is clamped as the loop visits it. When a match is found early,
            ' entries after it stay unclamped.
            For tCount = 1 To glStadiumsCDB.Count - 1

                If glStadiumsCDB(tCount).Dome < 0 Then
                    glStadiumsCDB(tCount).Dome = 0
                End If
                If glStadiumsCDB(tCount).Dome > 1 Then
                    glStadiumsCDB(tCount).Dome = 1
                End If
                If stadium.Name = glStadiumsCDB(tCount).Name Then
                    If stadium.City = glStadiumsCDB(tCount).City Then
                        If stadium.Dome = glStadiumsCDB(tCount).Dome Then
                            If stadium.Surface = glStadiumsCDB(tCount).Surface Then
                                If stadium.Team = glStadiumsCDB(tCount).Team Then
                                    If stadium.Years = glStadiumsCDB(tCount).Years Then
                                        FindStadiumID = tCount
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' With no match, a copy is appended and the whole college list is saved to
            ' Data\StadiumsC.s10.
            If FindStadiumID = -1 Then
                tStadium = New c_StadiumDB
                tStadium.Name = stadium.Name
                tStadium.City = stadium.City
                tStadium.Dome = stadium.Dome
                tStadium.Surface = stadium.Surface
                tStadium.Team = stadium.Team
                tStadium.Years = stadium.Years
                tStadium.Capacity = stadium.Capacity
                tStadium.Weather = stadium.Weather

                glStadiumsCDB.Add(tStadium)
                SerializeBinary(glStadiumsCDB, glUserPath & "Data\StadiumsC.s10")
                SortStadiums(glUserOpt.College)
                ' The returned ID is the last index of the list, read after the sort has run.
                FindStadiumID = glStadiumsCDB.Count - 1
            End If
        Else
            FindStadiumID = -1
            'Lucas Oil Stadium is a dome
            If stadium.Name = "Lucas Oil Stadium" Then
                stadium.Dome = 1
            End If
            'U.S. Bank Stadium is a dome
            If stadium.Name = "U.S. Bank Stadium" Then
                stadium.Dome = 1
            End If
            For tCount = 1 To glStadiumsPDB.Count - 1

                If glStadiumsPDB(tCount).Dome < 0 Then
                    glStadiumsPDB(tCount).Dome = 0
                End If
                If glStadiumsPDB(tCount).Dome > 1 Then
                    glStadiumsPDB(tCount).Dome = 1
                End If
                If glStadiumsPDB(tCount).Name = "Lucas Oil Stadium" Then
                    glStadiumsPDB(tCount).Dome = 1
                End If
                If stadium.Name = glStadiumsPDB(tCount).Name Then
                    If stadium.City = glStadiumsPDB(tCount).City Then
                        If stadium.Dome = glStadiumsPDB(tCount).Dome Then
                            If stadium.Surface = glStadiumsPDB(tCount).Surface Then
                                If stadium.Team = glStadiumsPDB(tCount).Team Then
                                    If stadium.Years = glStadiumsPDB(tCount).Years Then
                                        FindStadiumID = tCount
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' The pro branch saves to Data\StadiumsP.s10 and does not sort, so the appended
            ' entry's index is Count-1.
            If FindStadiumID = -1 Then
                tStadium = New c_StadiumDB
                tStadium.Name = stadium.Name
                tStadium.City = stadium.City
                tStadium.Dome = stadium.Dome
                tStadium.Surface = stadium.Surface
                tStadium.Team = stadium.Team
                tStadium.Years = stadium.Years
                tStadium.Capacity = stadium.Capacity
                tStadium.Weather = stadium.Weather

                glStadiumsPDB.Add(tStadium)
                SerializeBinary(glStadiumsPDB, glUserPath & "Data\StadiumsP.s10")
                FindStadiumID = glStadiumsPDB.Count - 1
            End If
        End If

    End Function

End Module
