''' <summary>
''' Reports the previous play in the commentary area, always reading the second-to-last entry of the
''' current game's GAPBP list. ShowLastPBP decides from that entry whether to report a score. If so,
''' it prints the latest GAScoreline description and, for most scores, a drive summary. Otherwise it
''' calls ShowLastPBPDown for the down, distance and field position, then ShowPBPDetail for the play
''' itself. Both subs index GAPBP at Count - 2, so the list needs at least two entries.
''' </summary>
Module Stadium_LastPBP
    Public Sub ShowLastPBP()

        ClearComm()

        StraightComm("Previous Play", 0, 0)

        Dim blShowScore As Boolean
        'no PBP normal
        With glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 2)
            ' Play code 8 or a set PT2 flag sends the play down the scoreline path; after the game
            ' is over, a touchdown does too.
            If .Play = 8 Or .PT2 = True Then
                blShowScore = True
            End If
            If glGame(glGlobal.RTSGame).AllOver Then
                If .TD = True Then
                    blShowScore = True
                End If
            End If

            'ignore long time TV TOs
            If .Play = 7 And .Good = True Then blShowScore = True
        End With

        If blShowScore = True Then

            ' The newest scoreline entry is taken to describe the scoring play just reported.
            Dim NumScoreline As Integer = glGA(glGlobal.RTSGame).GAScoreline.Count - 1
            Dim Desc As String = glGA(glGlobal.RTSGame).GAScoreline(NumScoreline).Desc
            StraightComm(Desc, 0, 1)
            Desc = ""
            With glGA(glGlobal.RTSGame).GAScoreline(NumScoreline)
                ' Descriptions mentioning safety, blocked or return, in any letter case, get no
                ' drive summary.
                If InStr(LCase(.Desc), "safety") = 0 And InStr(LCase(.Desc), "blocked") = 0 And InStr(LCase(.Desc), "return") = 0 Then
                    If .Plays > 0 Or InStr(.Desc, "Kickoff Return") <> 0 Then
                        'attach "Plays"
                        If .Plays > 0 Then Desc = Format(.Plays, "") & " plays, " & Format(.Yds, "") & " yards, "
                        ' College overtime quarters (Qtr above 4) show no drive duration.
                        If glUserOpt.College = True And .Qtr > 4 Then
                        Else
                            Desc = Desc & " lasting "
                            ' DTime is in seconds and printed as m:ss, so 185 gives Int(185/60) =
                            ' 3 and 185 - 180 = 5, which prints as "3:05".
                            Desc = Desc & Format(Int(.DTime / 60), "#0")
                            Desc = Desc & ":"
                            Desc = Desc & Format(.DTime - Int(.DTime / 60) * 60, "00")
                        End If
                    End If
                End If
            End With
            If Desc <> "" Then
                StraightComm(Desc, 0, 1)
            End If
        Else
            ShowLastPBPDown()

            ShowPBPDetail(-1, glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 2))
        End If
    End Sub
    Public Sub ShowLastPBPDown()

        Dim PBPDes As String = ""

        Dim HalfOver As Boolean
        With glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 2)

            'halftime instant replay messes this up
            '     Sorry winds delayed on pass attempt from the 5 down by PLAYER

            'get down & yardage
            Select Case .Play
                ' These play codes set HalfOver, which leaves out the down and distance, but the
                ' field position is still appended.
                Case 14, 27
                    HalfOver = True
                Case 16
                    HalfOver = True
                Case 15
                    HalfOver = True
                Case 8
                    HalfOver = True
            End Select

            If HalfOver = False Then
                PBPDes = fGetTH(.Down)

                ' Distance that reaches the goal line reads as goal, so YardLine 95 with ToGo 5
                ' gives "1st and goal".
                If .ToGo + .YardLine = 100 Then
                    PBPDes = PBPDes & " and goal"
                Else
                    PBPDes = PBPDes & " and " & Format(.ToGo, "")
                End If
            End If

            'get yardline
            If .YardLine = 50 Then
                PBPDes = PBPDes & " from Midfield"
            ' Below 50 the ball sits in the own half of .Team, so that team is named. Otherwise
            ' the other team (1 - .Team) is named with 100 - YardLine, so YardLine 70 gives that
            ' team's 30.
            ElseIf .YardLine < 50 Then
                PBPDes = PBPDes & " from "
                'use team at water cooler
                If glGame(glGlobal.RTSGame).YearGame = True Then
                    PBPDes = PBPDes & "'" & fGetYearRight(CInt(glTeamDB(glGame(glGlobal.RTSGame).Teams(.Team).ID).Year), 2, glGame(glGlobal.RTSGame).Poss) & " " & Trim(glTeamDB(glGame(glGlobal.RTSGame).Teams(.Team).ID).aka) & "'s " & Format(.YardLine, "")
                Else
                    PBPDes = PBPDes & Trim(glTeamDB(glGame(glGlobal.RTSGame).Teams(.Team).ID).aka) & "'s " & Format(.YardLine, "")
                End If
            Else
                PBPDes = PBPDes & " from "
                'use team at water cooler
                If glGame(glGlobal.RTSGame).YearGame = True Then
                    PBPDes = PBPDes & "'" & fGetYearRight(CInt(glTeamDB(glGame(glGlobal.RTSGame).Teams(1 - .Team).ID).Year), 2, glGame(glGlobal.RTSGame).Poss) & " " & Trim(glTeamDB(glGame(glGlobal.RTSGame).Teams(1 - .Team).ID).aka) & "'s " & Format(100 - .YardLine, "")
                Else
                    PBPDes = PBPDes & Trim(glTeamDB(glGame(glGlobal.RTSGame).Teams(1 - .Team).ID).aka) & "'s " & Format(100 - .YardLine, "")
                End If
            End If

            ' Trim drops the leading space left when HalfOver starts the text with " from".
            StraightComm(Trim(PBPDes), 0, 0)

        End With
    End Sub


End Module
