''' <summary>
''' Sets the season rules in glSeasonRules and the related options in glSeasonOpt from a base year,
''' with one routine for the professional game and one for college. OptionsFromYearSet chooses
''' between them by glUserOpt.College and passes glSeasonRules.BaseYear, so BaseYear and Playoff
''' must be set before it runs. Most values come from year thresholds and some are forced to fixed
''' values. A field that the chosen routine does not assign, such as OT2010 in the college case,
''' keeps whatever value it had.
''' </summary>
Module Database_Options

    Public Sub OptionsFromYearSet()
        If glUserOpt.College = True Then
            OptionsFromYearC(glSeasonRules.BaseYear)
        Else
            OptionsFromYear(glSeasonRules.BaseYear)
        End If
    End Sub

    ''' <summary>
    ''' Professional rules. Select Case takes the first branch that matches, so Is &lt; 1974 catches
    ''' years up to 1973 and Is &lt; 1994 catches only 1974-1993.
    ''' </summary>
    Public Sub OptionsFromYear(ByVal sYear As Integer)

        Dim YearNum As Integer

        Select Case sYear
            Case Is < 1974 : glSeasonRules.KOYL = 1 '20 Minutes Kick from 20 & in 1961 KOL
            Case Is < 1994 : glSeasonRules.KOYL = 2 '20 Minutes Kick from 15 in 1967 KOL
            Case 1994 To 2012 : glSeasonRules.KOYL = 3 '20 Minutes Kick from 20
            Case Else : glSeasonRules.KOYL = 2 '20 Minutes Kick from 15 in 1967 KOL
        End Select

        Select Case sYear
            Case Is < 1974 : glSeasonRules.FGYL = 1 'FG Spot used from 40 in 1959 FG
            Case Is < 1994 : glSeasonRules.FGYL = 2 'FG back 7 in 1961 FG
            Case Else : glSeasonRules.FGYL = 3 'FG stream line spot in 1978
        End Select

        ' OT2010 holds from 2011 on, and in 2010 only for playoff play, while OT2022 needs both a
        ' year from 2022 on and Playoff.
        glSeasonRules.OT2010 = ((sYear = 2010 And glSeasonOpt.Playoff = True) _
                                    Or sYear > 2010)
        glSeasonRules.OT2022 = sYear > 2021 And glSeasonOpt.Playoff = True

        glSeasonRules.OSK2018 = (sYear > 2017)

        glSeasonRules.KO2024 = (sYear > 2023)

        glSeasonRules.IncTo20 = (sYear < 1975) 'Kicks out of end zone from 20 or 25

        glSeasonRules.TB25 = (sYear >= 2016) 'Touchbacks from 25 yd line

        glSeasonRules.TB35 = (sYear >= 2025) 'Touchbacks from 35 yd line
        ' From 2025 on TB35 takes over and TB25 is cleared, so the two are never both set here.
        If glSeasonRules.TB35 = True Then glSeasonRules.TB25 = False

        glSeasonRules.XPKO = (sYear > 1975) 'XP Preference on KO if TD

        glSeasonOpt.GFI2020 = (sYear >= 2020)

        If sYear > 1993 Then
            glSeasonRules.KOOBRule = 1 'Nothing
        Else
            glSeasonRules.KOOBRule = 3 '1 Yard
        End If

        glSeasonRules.OT10 = (sYear > 2016)

        glSeasonRules.Pat2015 = (sYear > 2014)

        glSeasonRules.Holding10 = (sYear > 1973)

        glSeasonRules.Facemask15 = (sYear < 1972 Or sYear > 2007)

        glSeasonRules.RunningK1 = (sYear < 1994) 'No running restrains on KO before 94

        glSeasonRules.Facemask1 = (sYear < 1994)

        glSeasonRules.RoughingD1 = True

        glSeasonRules.KOPen = (sYear >= 2006)

        Select Case sYear
            Case Is < 1969 : glSeasonRules.PenCheck = 6 'Pre changed in 68
            Case Is < 1989 : glSeasonRules.PenCheck = 7
            Case Else : glSeasonRules.PenCheck = 7 'PC When Inspired till 93
        End Select

        glSeasonRules.TimeStopNo = (sYear > 1989)

        glSeasonRules.PT2 = (sYear > 1993)

        glSeasonRules.Defer = (sYear > 2007)

        glSeasonRules.OT = (sYear >= 1974 Or glSeasonOpt.Playoff = True)

        glSeasonRules.Spike = (sYear >= 1987)

        ' Year table lookup: 1950 maps to position 1 and the position is clamped to 1-59, so years
        ' before 1950 use the first digit and 2008 or later use the last one. Mid$ takes that
        ' single character and Val turns it into a number; for example, 1960 reads position 11 of
        ' each string.
        YearNum = sYear - 1949
        If YearNum < 1 Then YearNum = 1
        If YearNum > 59 Then YearNum = 59
        glSeasonRules.SlowTime = Val(Mid$("35005522221111142111111003355555555000622253333333333333337", YearNum, 1))
        glSeasonRules.PenCheck = Val(Mid$("78767566656555666666766667888777777778777777888898778899776", YearNum, 1))

        glSeasonRules.GPBack = (sYear >= 1974)

        glSeasonRules.HoldingLOS = True

        glSeasonRules.Kneel = (sYear > 1984)

        glSeasonOpt.ReducedxDB = (sYear < 1978) '1977 was 3 back system 49-77
        glSeasonOpt.Wildcat = (sYear > 1999)
        glSeasonOpt.TE3 = (sYear > 1959)
        glSeasonOpt.SOS = True
        glSeasonOpt.FBNeeded = True

        glSeasonOpt.OptionPlay = False

        ' TBAdj is filled in only when it is still zero, so an existing setting survives a change
        ' of year.
        If glSeasonOpt.TBAdj = 0 Then glSeasonOpt.TBAdj = 3 'Default Setting

        glSeasonOpt.BB = True
        glSeasonOpt.GameFilm = False
        glSeasonOpt.InternetUpdate = False
        glSeasonOpt.Weather = True

        glSeasonRules.FumbleRet = 3

    End Sub

    ''' <summary>
    ''' College rules. OptionPlay is set to True first, but the year-based assignment further down
    ''' decides its final value.
    ''' </summary>
    Public Sub OptionsFromYearC(ByVal sYear As Integer)

        glSeasonOpt.OptionPlay = True

        glSeasonRules.TB25 = (sYear >= 2012)

        glSeasonRules.FCKO = (sYear >= 2018)

        glSeasonRules.OTC2019 = (sYear = 2019 Or sYear = 2020)
        glSeasonRules.OTC2021 = (sYear > 2020)

        Select Case sYear
            Case Is < 1986 : glSeasonRules.KOYL = 1
            Case Is < 2007 : glSeasonRules.KOYL = 2
            Case Else : glSeasonRules.KOYL = 3
        End Select
        ' From 2012 on, KOYL is reset to 2 after the Select, so those years end with the same
        ' value as 1986-2006.
        If sYear >= 2012 Then glSeasonRules.KOYL = 2

        glSeasonRules.IncTo20 = False

        ' Years before 2007 get KOOBRule 3 and years from 2007 on get 2.
        If sYear < 2007 Then
            glSeasonRules.KOOBRule = 3
        ElseIf sYear > 2006 Then
            glSeasonRules.KOOBRule = 2
        Else
            glSeasonRules.KOOBRule = 1
        End If

        glSeasonOpt.OptionPlay = (sYear > 1967)

        glGlobalOpt.OutRun = True

        If sYear < 1981 Then glSeasonRules.Holding10 = False Else glSeasonRules.Holding10 = True

        glSeasonRules.Facemask15 = (sYear > 2007)

        glSeasonRules.TimeStopNoC = (sYear > 2007)

        glSeasonRules.Facemask1 = False

        glSeasonRules.RunningK1 = False

        glSeasonRules.RoughingD1 = (sYear >= 1983)

        glSeasonRules.PI15 = (sYear >= 1984)

        glSeasonRules.HoldingLOS = (sYear >= 1988)

        glSeasonRules.KOPen = (sYear >= 2006)

        glSeasonRules.PenCheck = 8

        glSeasonRules.ClockD1 = (sYear >= 1968 And sYear < 2023)

        glSeasonRules.ClockD1M2 = (sYear >= 2003)

        glSeasonRules.ClockPen = (sYear >= 1977)

        glSeasonRules.FS10 = (sYear >= 1980)

        glSeasonRules.Time06 = (sYear = 2006)

        glSeasonRules.OT = (sYear >= 1996)

        glSeasonRules.Spike = (sYear >= 1982)

        glSeasonRules.Kneel = True

        If sYear > 2006 Then
            glSeasonRules.SlowTime = 3
        Else
            glSeasonRules.SlowTime = 8
        End If

        Select Case sYear
            Case Is < 1990 : glSeasonRules.FumbleRet = 1
            Case Is < 1993 : glSeasonRules.FumbleRet = 2
            Case Else : glSeasonRules.FumbleRet = 3
        End Select

        glSeasonRules.LateralRet = sYear >= 1998

        Select Case sYear
            Case Is < 1978 : glSeasonRules.FGYL = 1
            Case Else : glSeasonRules.FGYL = 2
        End Select

        glSeasonRules.XPTD = (sYear >= 1987)

        glSeasonRules.PT2 = (sYear > 1957)

        glSeasonRules.IG5Yards = (sYear < 1999)

        ' Playoff play forces OT on whatever the year.
        If glSeasonOpt.Playoff = True Then glSeasonRules.OT = True

        glSeasonOpt.BB = True
        glGlobalOpt.DummyBB = False
        glSeasonOpt.ReducedxDB = (sYear <= 1963)
        glSeasonOpt.NoDB = (sYear <= 1963)
        glSeasonRules.GPBack = True
        glSeasonRules.Defer = True
        ' Years before 1960 end with TBAdj 1, because the second test also covers years before
        ' 1950, while later years keep their current TBAdj.
        If sYear < 1950 Then glSeasonOpt.TBAdj = 0
        If sYear < 1960 Then glSeasonOpt.TBAdj = 1
        glSeasonOpt.FBNeeded = True
        glSeasonOpt.Wildcat = (sYear > 1999)
        glSeasonOpt.TE3 = (sYear > 1959)
        glSeasonOpt.SOS = True
        glSeasonOpt.FBNeeded = True
        glSeasonOpt.GameFilm = False
        glSeasonOpt.InternetUpdate = False
        glSeasonOpt.Weather = True
        ' CollegePoll is on only when glTeamDB has more than 60 entries and Playoff is off.
        glSeasonOpt.CollegePoll = (glTeamDB.Count > 60 And glSeasonOpt.Playoff = False)

    End Sub

End Module
