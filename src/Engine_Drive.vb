''' <summary>
''' Keeps the game's list of drive records, GADrive, in step with the current play state. A new
''' record is started after a kickoff, or when possession changes or EndDrive is set. An empty last
''' record is reused rather than a new one appended. A kickoff whose penalty has not been returned,
''' or that is recovered by the kicking team, gets special handling. Afterwards the start yard line
''' of the current record is adjusted for some penalties on the latest play-by-play entry, and
''' EndDrive is cleared.
''' </summary>
Module Engine_Drive

    Sub UpdateDrive()

        With glGame(glGlobal.RTSGame)
        Dim B As Boolean
        ' This is the index of the last drive record. The checks on i > 0 below never inspect
        ' entry 0.
        Dim i As Integer = glGA(glGlobal.RTSGame).GADrive.Count - 1

        ' After a kickoff a new drive is wanted, unless the last drive was marked KOPen. In that
        ' case the last drive is moved to the current team, yard line and quarter instead.
        If .JustKickedOff = True Then
            B = True

            If i > 0 Then
                If glGA(glGlobal.RTSGame).GADrive(i).KOPen = True Then
                    B = False
                    glGA(glGlobal.RTSGame).GADrive(i).Team = .Poss
                    glGA(glGlobal.RTSGame).GADrive(i).DriveBegan = .YardLine
                    glGA(glGlobal.RTSGame).GADrive(i).Qtr = glGA(glGlobal.RTSGame).Quarter
                End If
            End If

        Else
            B = False
            ' Outside a kickoff, a new drive starts on a change of possession or on EndDrive,
            ' unless the game is over or NoEndDrive is set.
            If ((.Poss <> .OldPoss) Or .EndDrive) And .AllOver = False And .NoEndDrive = False Then B = True
        End If



        If B = True Then

            If i > 0 Then
                ' A drive that ends with no plays loses its start yard line, which becomes -1, and
                ' its yardage, which becomes 0.
                If glGA(glGlobal.RTSGame).GADrive(i).NoOfPlays = 0 Then
                    glGA(glGlobal.RTSGame).GADrive(i).DriveBegan = -1
                    glGA(glGlobal.RTSGame).GADrive(i).YardsGained = 0
                End If
            End If

            ' When the last drive has both zero time and zero plays, it is reused as the new drive
            ' instead of appending another.
            If i > 0 And glGA(glGlobal.RTSGame).GADrive(i).TimePoss = 0 And glGA(glGlobal.RTSGame).GADrive(i).NoOfPlays = 0 Then

            Else

                glGA(glGlobal.RTSGame).GADrive.Add(New c_BigDrive)
                i += 1
                glGA(glGlobal.RTSGame).GADrive(i).Kneel = True

            End If


            If .JustKickedOff = True Then
                ' After a kickoff the drive belongs to the side other than OldPoss. For example,
                ' OldPoss 0 gives team 1.
                glGA(glGlobal.RTSGame).GADrive(i).Team = 1 - .OldPoss
            Else
                glGA(glGlobal.RTSGame).GADrive(i).Team = .Poss
            End If

            glGA(glGlobal.RTSGame).GADrive(i).DriveBegan = .YardLine
            glGA(glGlobal.RTSGame).GADrive(i).Qtr = glGA(glGlobal.RTSGame).Quarter
            If glGA(glGlobal.RTSGame).GADrive(i).StartTime = 0 Then glGA(glGlobal.RTSGame).GADrive(i).StartTime = .Seconds

            If .JustKickedOff = True Then
                ' A kickoff penalty with no return marks the drive KOPen, so the next kickoff call
                ' re-targets this record instead of adding one.
                If .Play.PenNo > 0 And .Play.PenReturn = 0 Then glGA(glGlobal.RTSGame).GADrive(i).KOPen = True
            End If

            If .JustKickedOff = True Then


                If .Poss = .OldPoss Then 'Fumbled recovered by kicking team so send a new drive to the team possession
                    glGA(glGlobal.RTSGame).GADrive.Add(New c_BigDrive)
                    i = i + 1
                    glGA(glGlobal.RTSGame).GADrive(i).Kneel = True
                    glGA(glGlobal.RTSGame).GADrive(i).Team = .Poss
                    glGA(glGlobal.RTSGame).GADrive(i).DriveBegan = .YardLine
                    glGA(glGlobal.RTSGame).GADrive(i).Qtr = glGA(glGlobal.RTSGame).Quarter
                    ' The receiving drive is given LastTime as its time of possession. The new
                    ' drive's start time is moved back by that same amount.
                    glGA(glGlobal.RTSGame).GADrive(i - 1).TimePoss = .LastTime

                    glGA(glGlobal.RTSGame).GADrive(i).StartTime = .Seconds - .LastTime
                    glGA(glGlobal.RTSGame).GADrive(i).TimePoss = -1
                    ' The result is set only if the receiving drive has none yet: 16 when the
                    ' current play is 16, otherwise 11.
                    If glGA(glGlobal.RTSGame).GADrive(i - 1).Result = 0 Then
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 16 Then
                            glGA(glGlobal.RTSGame).GADrive(i - 1).Result = 16
                        Else
                            glGA(glGlobal.RTSGame).GADrive(i - 1).Result = 11
                        End If
                        glGA(glGlobal.RTSGame).GADrive(i - 1).DriveBegan = -1
                    End If

                End If

            End If

        End If


        With glGame(glGlobal.RTSGame)
            ' j keeps the drive index, because i is reused for the last play-by-play entry.
            Dim j As Integer = i
            i = glGA(glGlobal.RTSGame).GAPBP.Count - 1
            Select Case glGA(glGlobal.RTSGame).GAPBP(i).Play

                Case 14, 15, 16, 27

                    If glGA(glGlobal.RTSGame).GAPBP(i).PenRet = 1 Then
                        ' For play types 14, 15, 16 and 27 with PenRet = 1, the penalty length is
                        ' added to the current drive's start yard line.
                        glGA(glGlobal.RTSGame).GADrive(j).DriveBegan += glGA(glGlobal.RTSGame).GAPBP(i).PenLength
                    End If

            End Select
        End With
        glGame(glGlobal.RTSGame).EndDrive = 0 'Don't want to be fooled by this at all...
        End With
    End Sub

End Module
