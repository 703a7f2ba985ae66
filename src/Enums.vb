Module enums
    ''' <summary>
    ''' Values count up from 1 and skip 20: PBP_BlockedFG is 19, PBP_FakeFG 21, PBP_PoochPuntBlocked
    ''' 39. Inserting a member renumbers everything after it.
    ''' </summary>
    Public Enum PBP
        PBP_Run = 1
        PBP_Complete
        PBP_Incomplete
        PBP_Intercepted
        PBP_Sack
        PBP_Scramble
        PBP_FG
        PBP_XP
        PBP_Punt
        PBP_FakePunt
        PBP_EAR
        PBP_Sneak
        PBP_Kneel
        PBP_Kickoff
        PBP_KickoffSquib
        PBP_KickoffOS
        PBP_QBRun
        PBP_BlockedPunt
        PBP_BlockedFG
        PBP_FakeFG = 21
        PBP_FGPunt
        PBP_QBPass
        PBP_OLPass
        PBP_PuntIS
        PBP_HailMary
        PBP_FreeKick
        PBP_FakePuntPC
        PBP_FakePuntPI
        PBP_FakePuntRB
        PBP_InterceptedFakePunt
        PBP_FakeFGPC
        PBP_FakeFGPI
        PBP_FakeFGTE
        PBP_InterceptedFakeFG
        PBP_FakeFGN
        PBP_OptionP
        PBP_PoochPunt
        PBP_PoochPuntBlocked
    End Enum
    Public Enum PR
        PR_Normal
        PR_Return
        PR_Rush
        PR_WatchFake
        PR_Roll
    End Enum
    ''' <summary>
    ''' Zero-based, and ordered differently from HelpScreens (Screens.Schedule is 1,
    ''' HelpScreens.SeasonTools is 1), so the two cannot be converted by value.
    ''' </summary>
    Public Enum Screens
        Main
        Schedule
        Standings
        Team
        Options
        Stadium
        BoxScore
        SeasonTools
        Statistics
        Leaders
        Highlights
        SeasonCreation
        RTS
        DraftPool
        Draft
        DraftStart
        DraftReview
        Trades
        AllPro
        Bracket
        Players
        Output
        EncSetup
        EncMain
        EncSummary
        EncStandings
        EncStats
        EncTeam
        EncOptions
        EncCoaches
        EncCoachScreen
        EncPlayer
        EncHighlights
    End Enum
    Public Enum HelpScreens
        Main
        SeasonTools
        Options
        Schedule
        Stadium
        SeasonCreation
        Bracket
        Standings
        AllPro
        Output
        Highlights
        Leaders
        Stats
        Trades
        Draft
        Pool
        DraftStart
        Teams
        DraftReview
        EncSetup
        EncMain
        EncSummary
        EncStandings
        EncStats
        EncTeam
        EncOptions
        EncCoaches
        EncCoachScreen
        EncPlayer
        EncHighlights
    End Enum

    Public Enum DefForm
        Pass = 1
        Neutral
        Run
    End Enum
    Public Enum DefLine
        DL1st1019 = 1
        DL1st01102nd0106
        DL2nd710
        DL1st202nd113rd0819
        DL3rd0407IN20
        DL3rd02031st2ndIN10
        DL3rd011st2ndIN5
        DL3rd20
    End Enum
    ''' <summary>
    ''' QB and Def share 20, so ToString on 20 may give either name. Team works out to 24 * 7 + 12 =
    ''' 180.
    ''' </summary>
    Public Enum GANos
        QB = 20
        RB = 12
        Fumb = 8
        Def = 20
        k = 30
        p = 16
        Retn = 15
        Score = 14
        WR = 11
        Team = 24 * 7 + 12
    End Enum
    ''' <summary>
    ''' The sign gives trail, level or lead, and each Lead member is the negation of its Trail twin:
    ''' LeadFGTD is 3, TrailFGTD is -3.
    ''' </summary>
    Public Enum State
        Level = 0
        TrailFG = -1
        TrailTD = -2
        TrailFGTD = -3
        Trail2TD = -4
        TrailFG2TD = -5
        TrailOther = -6
        LeadFG = 1
        LeadTD
        LeadFGTD
        Lead2TD
        LeadFG2TD
        LeadOther
    End Enum

    Public Enum Plays
        Play_Run = 1
        Play_QBRun
        Play_WRPass
        Play_RBPass
        Play_Punt
        Play_KickOff
        Play_FieldGoal
        Play_XP
        Play_EndAround
        Play_QBSneak
        Play_ShortYards
        Play_Kneel
        Play_FakePunt
        Play_QBPass
        Play_FakeFG
        Play_OLPass
        Play_FakePuntRB
        Play_FakeFGTE
        Play_OptionP
    End Enum

    ''' <summary>
    ''' Nowt is 0; values 1 to 4 are unused.
    ''' </summary>
    Public Enum Wait
        Nowt
        Wait_Snap = 5
        Wait_Defense = 6
        Wait_Pen = 7
        Wait_Stadium = 8
        Wait_CW = 9
        Wait_Punt = 10
    End Enum
    ''' <summary>
    ''' Implicit values run 1 to 27 (SoundClick); the rest are set explicitly and out of order, so a
    ''' member added after SoundDefense would get 51.
    ''' </summary>
    Public Enum Sound
        SoundHut = 1
        SoundKick
        SoundTackle
        SoundCatch
        SoundBlock
        SoundWhistle
        SoundSet
        SoundCall
        SoundD1
        SoundEOQ
        SoundUrge
        SoundTD
        SoundStatApp
        SoundFumble
        SoundGameStart
        SoundHomeWin
        SoundAwayWin
        SoundTie
        SoundIntoIt
        SoundRunUrge
        SoundRunApplause
        SoundVGRunUrge
        SoundPunt
        SoundPen
        SoundSwoosh
        SoundPageTurn
        SoundClick
        SoundCatchClap = 44
        SoundReactOldPoss = 31
        SoundRTS = 555
        SoundDefense = 50
    End Enum
End Module
