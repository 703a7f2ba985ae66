' Adjusts ratings for the two teams in the current game, glGame(RTSGame), when they come from
' different seasons. AdjustDefenses checks options and data, then fills the module-level mStats(0)
' with the mean of both teams' average stats. It then calls RerateKickers and SetTeamDefense for
' each side; SetTeamDefense reads mStats(0), so it must run after that setup. Both rerating steps
' check each team's Recalculated flag, but only SetTeamDefense sets it, so kickers are shifted
' first and neither step repeats for that team. Adjust2015XP stands apart with its own
' RecalculatedXP flag.
Imports System.IO
Module Game_AdjustDefenses
    ' This function is used to tweak defensive stats issues which exist in  prior seasons
    'WARNING: Edit at your own risk
    Private glS3 As Single, glR3 As Single, glU3 As Single, glV3 As Single, glGames As Integer, mYPP As Single
    ''' <summary>
    ''' mStats(0) holds the combined average used by SetTeamDefense. mStats(1) only stages the
    ''' second team's values until they are averaged in.
    ''' </summary>
    Private mStats(1) As c_RatingStats
    Public Sub Adjust2015XP()
        Dim i As Integer
        ' Pro games only. Each team is handled once per game through RecalculatedXP.
        If glUserOpt.College Then Exit Sub
        Dim lGame As c_Game = glGame(glGlobal.RTSGame)
        For t = 0 To 1
            If Not lGame.Teams(t).RecalculatedXP Then
                lGame.Teams(t).RecalculatedXP = True
                ' KickNos is read from index 1, so entry 0 is never adjusted.
                For k = 1 To lGame.Teams(t).KickNos.Count - 1
                    Dim lKick As c_KDB = lGame.Players(t).Players(lGame.Teams(t).KickNos(k)).K
                    If lKick.XP_Att > 0 Then
                        ' Kickers drafted in 2015 or later gain 5 XP when the season rules lack
                        ' Pat2015, and earlier kickers lose 5 when the rules have it. The result
                        ' is clamped to 50..100, so 97 + 5 = 102 becomes 100.
                        If glGame(glGlobal.RTSGame).Players(t).Players(glGame(glGlobal.RTSGame).Teams(t).KickNos(k)).DraftYear >= 2015 Then
                            If Not glSeasonRules.Pat2015 Then lKick.XP += 5
                        End If
                        If glGame(glGlobal.RTSGame).Players(t).Players(glGame(glGlobal.RTSGame).Teams(t).KickNos(k)).DraftYear < 2015 Then
                            If glSeasonRules.Pat2015 Then lKick.XP -= 5
                        End If
                        If lKick.XP > 100 Then lKick.XP = 100
                        If lKick.XP < 50 Then lKick.XP = 50
                    End If
                    lKick = Nothing
                Next k
            End If
        Next
        lGame = Nothing
    End Sub
    Public Sub AdjustDefenses()

        If Not glGlobalOpt.RecalcDef Then Exit Sub
        Dim lGame As c_Game = glGame(glGlobal.RTSGame)

        ' The routine stops unless both teams have a nonzero StatsO(10) and their seasons differ;
        ' with equal years there is nothing to normalise.
        If glTeamDB(lGame.Teams(0).ID).StatsO(10) = 0 Then Exit Sub
        If glTeamDB(lGame.Teams(1).ID).StatsO(10) = 0 Then Exit Sub
        If lGame.Teams(0).Year = lGame.Teams(1).Year Then Exit Sub

        mStats(0) = New c_RatingStats
        mStats(1) = New c_RatingStats
        'Get average rating and avg defensive stats for the team and the opponent
        Dim lTDB As c_TeamDB = glTeamDB(lGame.Teams(0).ID)
        mStats(0).RPC = lTDB.Avg_Stats(0)
        mStats(0).PC = lTDB.Avg_Stats(1)
        mStats(0).YPC = lTDB.Avg_Stats(2)
        mStats(0).IntP = lTDB.Avg_Stats(3)
        mStats(0).SackP = lTDB.Avg_Stats(4)
        mStats(0).FumbAvg = lTDB.Avg_Stats(6)
        mStats(0).FumbLost = lTDB.Avg_Stats(7)
        mStats(0).PenG = lTDB.Avg_Stats(8)
        lTDB = Nothing
        Dim lTDB2 As c_TeamDB = glTeamDB(lGame.Teams(1).ID)
        Dim lPPR1 As Double, lPY1 As Double
        mStats(1).RPC = lTDB2.Avg_Stats(0)
        mStats(1).PC = lTDB2.Avg_Stats(1)
        mStats(1).YPC = lTDB2.Avg_Stats(2)
        mStats(1).IntP = lTDB2.Avg_Stats(3)
        mStats(1).SackP = lTDB2.Avg_Stats(4)
        mStats(1).FumbAvg = lTDB2.Avg_Stats(6)
        mStats(1).FumbLost = lTDB2.Avg_Stats(7)
        mStats(1).PenG = lTDB2.Avg_Stats(8)
        lTDB2 = Nothing
        'Average averages.  This allows us to compare future years to old year data
        mStats(0).RPC = (mStats(0).RPC + mStats(1).RPC) / 2
        mStats(0).PC = (mStats(0).PC + mStats(1).PC) / 2
        mStats(0).YPC = (mStats(0).YPC + mStats(1).YPC) / 2
        mStats(0).IntP = (mStats(0).IntP + mStats(1).IntP) / 2
        mStats(0).SackP = (mStats(0).SackP + mStats(1).SackP) / 2
        mStats(0).TDP = (mStats(0).TDP + mStats(1).TDP) / 2
        mStats(0).FumbAvg = (mStats(0).FumbAvg + mStats(1).FumbAvg) / 2
        mStats(0).FumbLost = (mStats(0).FumbLost + mStats(1).FumbLost) / 2
        mStats(0).PenG = (mStats(0).PenG + mStats(1).PenG) / 2
        'PPR exists for offenses only.  
        mYPP = (glTeamDB(lGame.Teams(0).ID).Avg_Stats(12) + glTeamDB(lGame.Teams(1).ID).Avg_Stats(12)) / 2


        RerateKickers()
        SetTeamDefense(0)
        SetTeamDefense(1)
        lGame = Nothing
    End Sub
    Public Sub RerateKickers()
        Dim PY(2) As Single, PFG(2) As Single, Y As Integer, Y2 As Integer, NOLoop As Boolean, lPath As String, lFile As Integer, lAvg As Single, l1 As Single, lText As String, lLine() As String

        Dim lGame As c_Game = glGame(glGlobal.RTSGame)
        ' Either team having year 0 skips the rerate, and the kickers keep their ratings.
        If lGame.Teams(0).Year = 0 Or lGame.Teams(1).Year = 0 Then Exit Sub
        If glUserOpt.College Then
            lPath = glPath & "data\stats\CollegeFGPct.txt"
        Else
            lPath = glPath & "data\stats\ProFGPct.txt"
        End If
        lFile = FreeFile()
        Y = lGame.Teams(1).Year
        Y2 = lGame.Teams(0).Year
        ' Years outside 1932..2015 are read as the nearest end of that range before the file
        ' lookup.
        If Y < 1932 Then Y = 1932
        If Y > 2015 Then Y = 2015
        If Y2 < 1932 Then Y2 = 1932
        If Y2 > 2015 Then Y2 = 2015
        'Open text file and import data.  
        Dim stfile As New FileStream(lPath, FileMode.Open, FileAccess.Read)
        Dim strdreader As New StreamReader(stfile)
        NOLoop = True
        Do Until strdreader.EndOfStream = True Or NOLoop = False
            lText = strdreader.ReadLine()
            lLine = Split(lText, ",")
            ' Each line is parsed as year, FG value and XP value. If both teams have the same
            ' clamped year, one line fills both slots.
            If Val(lLine(0)) = Y2 Then 'Ok read and save the pct for this year
                PFG(0) = Val(lLine(1))
                PY(0) = Val(lLine(2))
            End If
            If Val(lLine(0)) = Y Then 'Ok read and save the pct for this year
                PFG(1) = Val(lLine(1))
                PY(1) = Val(lLine(2))
            End If
            If PFG(1) > 0 And PFG(2) > 0 Then NOLoop = False
        Loop
        strdreader.Close()
        stfile.Close()

        'Ok we do not need to do the stupid offense averaging we have done in the past because we are looking at regression analsyis between positions
        'We just base it on the absolute difference between the two years of pct
        For t = 0 To 1
            If lGame.Teams(t).Recalculated = False Then
                Dim lFG As Single, lPY As Single
                If PFG(2) > 0 Then
                    lFG = (PFG(t) - PFG(2)) * 100
                    lPY = (PY(t) - PY(2)) * 100
                Else
                    ' Each team moves by half the gap between its year's value and the opponent's,
                    ' scaled by 100. For example, with FG values 0.80 and 0.70, team 0 gets lFG =
                    ' 5 and its R30 drops by 5, while team 1 gets -5 and rises by 5.
                    lFG = (PFG(t) - PFG(1 - t)) / 2 * 100
                    lPY = (PY(t) - PY(1 - t)) / 2 * 100
                End If


                For k = 1 To lGame.Teams(t).KickNos.Count - 1
                    Dim lKick As c_KDB = lGame.Players(t).Players(lGame.Teams(t).KickNos(k)).K
                    If lKick.FG_Att > 0 Then
                        ' R30 is clamped to 25..100 and XP to 50..100 after the shift. A kicker
                        ' with no attempts in a category keeps that rating.
                        lKick.R30 -= lFG
                        If lKick.R30 > 100 Then lKick.R30 = 100
                        If lKick.R30 < 25 Then lKick.R30 = 25
                    End If
                    If lKick.XP_Att > 0 Then
                        lKick.XP -= lPY
                        If lKick.XP > 100 Then lKick.XP = 100
                        If lKick.XP < 50 Then lKick.XP = 50
                    End If
                    lKick = Nothing
                Next k
            End If

        Next
        lGame = Nothing
    End Sub
    Public Sub SetTeamDefense(ByVal sT As Integer)
        Dim lPos As Integer, lOverall As Single, lPAge As Single, lNoUpdate As Boolean, lValue As Single, l1 As Single, l2 As Single, l3 As Single
        With glGame(glGlobal.RTSGame).Teams(sT)
            ' The flag is set before any rating changes, so a second call for the same team
            ' returns at once.
            If .Recalculated = True Then Exit Sub
            If glTeamDB(.ID).StatsO(10) = 0 Then Exit Sub
            .Recalculated = True
            ' Each rating moves by the team's gap from the combined average divided by a step
            ' size. For example, 4.4 against an average of 4.0 with a step of 0.2 adds 2 to
            ' RunDef.
            lValue = (glTeamDB(.ID).Avg_Stats(0) - mStats(0).RPC) / 0.2
            RoundMe(lValue, 2)
            .Ratings.RunDef += lValue
            lValue = (glTeamDB(.ID).Avg_Stats(1) - mStats(0).PC) / 0.01
            RoundMe(lValue, 2)
            .Ratings.PC += lValue
            lValue = (glTeamDB(.ID).Avg_Stats(3) - mStats(0).IntP) / 0.01
            RoundMe(lValue, 2)
            .Ratings.Intercept += lValue
            lValue = (glTeamDB(.ID).Avg_Stats(4) - mStats(0).SackP) / 0.2
            RoundMe(lValue, 2)
            .Ratings.Sack += lValue
            lValue = (glTeamDB(.ID).Avg_Stats(2) - mStats(0).YPC) / 0.5
            RoundMe(lValue, 0)
            .Ratings.LPD += lValue
            ' MLPD and Yds are derived from the updated LPD, so they must follow its adjustment.
            .Ratings.MLPD = fGetMLPD(.Ratings.LPD)
            .Ratings.Yds = fGetYDS(.Ratings.LPD)
            l1 = 0
            l1 = glTeamDB(.ID).StatsD(20)
            RoundMe(l1, 2)
            Dim lValue2 As Single = 0
            ' The rating is scaled so that matching the expected count gives 0. For example, with
            ' l1 = 30 and FumbAvg × StatsO(60) = 20, the result is 30 × 50 / 20 − 50 = 25. A
            ' product of zero or less leaves it at 0.
            If mStats(0).FumbAvg * glTeamDB(.ID).StatsO(60) > 0 Then lValue2 = (l1 * 50 / (mStats(0).FumbAvg * glTeamDB(.ID).StatsO(60))) - 50
            RoundMe(lValue2, 0)
            .Ratings.DefFumb = lValue2
            lValue2 = 0
            ' The guard requires StatsD(20) to exceed FumbLost before dividing. For example, 10 /
            ' 20 = 0.5 against 0.45 gives 5.
            If glTeamDB(.ID).StatsD(20) - mStats(0).FumbLost > 0 Then lValue2 = ((glTeamDB(.ID).StatsD(21) / glTeamDB(.ID).StatsD(20)) - mStats(0).FumbLost) * 100
            RoundMe(lValue2, 0)
            .Ratings.DefFumbL = lValue2
            ' NewRatings mirrors Ratings field by field, including offensive values this routine
            ' does not change.
            .NewRatings.DefFumbL = .Ratings.DefFumbL
            .NewRatings.DefFumb = .Ratings.DefFumb
            .NewRatings.Intercept = .Ratings.Intercept
            .NewRatings.LPD = .Ratings.LPD
            .NewRatings.MLPD = .Ratings.MLPD
            .NewRatings.OffFumb = .Ratings.OffFumb
            .NewRatings.OffFumbL = .Ratings.OffFumbL
            .NewRatings.PC = .Ratings.PC

            .NewRatings.Pen = .Ratings.Pen
            .NewRatings.RunDef = .Ratings.RunDef
            .NewRatings.Sack = .Ratings.Sack
            .NewRatings.Yds = .Ratings.Yds
            .NewRatings.YPP = .Ratings.YPP
        End With
    End Sub
End Module
