''' <summary>
''' Copies the finished game's per-team stats into the game record's team columns and adds to the
''' season totals. For each side t (0 and 1), ArchiveGameTeamsDB moves values from GAStats(t).Data
''' into GATeam(column, t) and takes the defensive columns from the opponent's data at 1 - t. It
''' then adds Data(89) into glTStatsO and glTStatsD and runs SetTeamCalcs for that side, passing t +
''' 1.
''' </summary>
Module ArchiveGame_Game
    Public Sub ArchiveGame()
        Dim s(4) As Single


        'save all the single item stats for both teams
        Call ArchiveGameTeamsDB()

        Dim lPlayers As New c_Stats1_COL(1)
    End Sub

    Public Sub ArchiveGameTeamsDB()
        Dim t, s As Integer
        Dim pWork As c_GA
        Dim bInGame As Boolean


        pWork = glGA(glGlobal.RTSGame)

        For t = 0 To 1
            bInGame = True
            ' In college play with free teams set, a team whose ID is above FreeTeams still gets
            ' its own totals but is kept out of the league row 0 below.
            If glUserOpt.College And _
                    glSeasonOpt.FreeTeams > 0 And _
                    glGA(glGlobal.RTSGame).TeamID(t) > glSeasonOpt.FreeTeams Then
                bInGame = False
            End If

            pWork.GATeam(1, t) = 1
            pWork.GATeam(27, t) = pWork.Pts(0, t)

            pWork.GATeam(34, t) = pWork.GAStats(t).Data(2)
            pWork.GATeam(35, t) = pWork.GAStats(t).Data(3)
            pWork.GATeam(36, t) = pWork.GAStats(t).Data(4)
            pWork.GATeam(38, t) = pWork.GAStats(t).Data(5)
            pWork.GATeam(39, t) = pWork.GAStats(t).Data(6)
            pWork.GATeam(40, t) = pWork.GAStats(t).Data(7)
            pWork.GATeam(41, t) = pWork.GAStats(t).Data(8)
            pWork.GATeam(42, t) = pWork.GAStats(t).Data(9)
            For s = 10 To 14
                pWork.GATeam(33 + s, t) = pWork.GAStats(t).Data(s)
            Next s
            pWork.GATeam(48, t) = pWork.GAStats(t).Data(82)
            pWork.GATeam(49, t) = pWork.GAStats(t).Data(83)

            'rush off
            For s = 68 To 77
                ' These offsets move whole blocks. Data 68 to 77 land in columns 50 to 59 here,
                ' Data 36 to 67 in 61 to 92 below, Data 20 to 27 in 93 to 100, and Data 15 to 19
                ' in 101 to 105.
                pWork.GATeam(s - 18, t) = pWork.GAStats(t).Data(s)
            Next s

            'pass off
            For s = 36 To 67
                pWork.GATeam(s + 25, t) = pWork.GAStats(t).Data(s)
            Next s

            'def
            'rush def
            For s = 20 To 27
                pWork.GATeam(s + 73, t) = pWork.GAStats(t).Data(s)
            Next s

            'pass def
            For s = 101 To 105
                pWork.GATeam(s, t) = pWork.GAStats(t).Data(s - 86)
            Next s

            ' Columns from 129 on read the opponent's data, so they hold what the other side did
            ' against team t.
            pWork.GATeam(129, t) = pWork.GAStats(1 - t).Data(59)
            pWork.GATeam(130, t) = pWork.GAStats(1 - t).Data(60)
            pWork.GATeam(131, t) = pWork.GAStats(1 - t).Data(61)

            '2 point att (def)
            pWork.GATeam(139, t) = pWork.GAStats(1 - t).Data(16)
            pWork.GATeam(140, t) = pWork.GAStats(1 - t).Data(7)

            '------------
            'Misc off stats
            pWork.GATeam(150, t) = pWork.GAStats(t).Data(28)
            pWork.GATeam(151, t) = pWork.GAStats(t).Data(32)
            pWork.GATeam(152, t) = pWork.GAStats(t).Data(33)
            pWork.GATeam(153, t) = pWork.GAStats(t).Data(30)
            pWork.GATeam(154, t) = pWork.GAStats(t).Data(31)
            pWork.GATeam(155, t) = pWork.GAStats(t).Data(29)
            pWork.GATeam(156, t) = pWork.GAStats(t).Data(35)
            pWork.GATeam(157, t) = pWork.GAStats(t).Data(34)

            ' Data(89) is added to the team's own offense row and to its opponent's defense row,
            ' so each game counts it on both sides of the matchup.
            glTStatsO(166, pWork.TeamID(t)) += _
                        pWork.GAStats(t).Data(89)
            If bInGame Then
                glTStatsO(166, 0) += _
                        pWork.GAStats(t).Data(89)
                glTStatsD(166, 0) += _
                        pWork.GAStats(t).Data(89)
            End If
            glTStatsD(166, pWork.TeamID(1 - t)) += _
                     pWork.GAStats(t).Data(89)

            Call Archive_Game.SetTeamCalcs(0, False, t + 1)
        Next t

    End Sub


End Module
