Imports Xunit
Imports Second_and_Ten

''' <summary>
''' Ratings from a player's real stats (Database_Rate_Players) on the scales the engine reads,
''' through the cards that RatePlayersK and RatePlayerRec/RatePlayerRB fill.
''' </summary>
Public Class RatingsTests

    ''' <summary>
    ''' Engine_Kickoff kicks 71 - (KOR + d4) yards (d4 0 to 9): 63.5 yards a kick is KOR 3, a
    ''' 69.5-yard kicker -3.
    ''' </summary>
    <Fact> Public Sub KickoffRatingIsYardsShortOfTheEnginesKick()
        Dim p As New c_PlayersDB
        p.RealStatsT(58) = 20 : p.RealStatsT(60) = 1270
        SetKickCard(p)
        Assert.Equal(3, p.K.KOR)
        p.RealStatsT(60) = 1390
        SetKickCard(p)
        Assert.Equal(-3, p.K.KOR)
    End Sub

    ''' <summary>
    ''' Yds is the pass-length index 1 (short) to 5 (long): 16 yards a catch opens the long pass
    ''' (5, band 3-5), 8 yards a catch is 3 (band 1-3).
    ''' </summary>
    <Fact> Public Sub ReceiverYardageOnPassLengthsOneToFive()
        Dim p As New c_PlayersDB
        p.RealStatsT(1) = 16 : p.RealStatsT(17) = 50 : p.RealStatsT(18) = 800
        SetRecCard(p)
        Assert.Equal(5, p.Rec.Yds(1))
        Assert.Equal(3, p.Rec.Yds(0))
        p.RealStatsT(18) = 400
        SetRecCard(p)
        Assert.Equal(3, p.Rec.Yds(1))
        Assert.Equal(1, p.Rec.Yds(0))
    End Sub

    ''' <summary>
    ''' The engine reads CPG as catches a team game (a season is CPG * Games) and, with CPGS set,
    ''' as the season count: 48 catches in 10 of 16 games is 3 a game, 7 catches a spot 7.
    ''' </summary>
    <Fact> Public Sub CatchesOverTeamGamesAndSpotKeepsSeasonCount()
        Dim p As New c_PlayersDB
        p.Games = 16 : p.InjRat = 6
        p.RealStatsT(1) = 10 : p.RealStatsT(17) = 48 : p.RealStatsT(18) = 480
        SetRecCard(p)
        Assert.Equal(3, p.Rec.CPG)
        p.RealStatsT(17) = 7 : p.RealStatsT(18) = 70
        SetRecCard(p)
        Assert.Equal(7, p.Rec.CPG)
        Assert.Equal(1, p.Rec.CPGS)
    End Sub

End Class
