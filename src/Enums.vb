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

    ''' <summary>
    ''' Quarter numbers as glGA().Quarter holds them; overtime is quarter 5.
    ''' </summary>
    Public Const Q1 As Integer = 1
    Public Const Q2 As Integer = 2
    Public Const Q3 As Integer = 3
    Public Const Q4 As Integer = 4
    Public Const OT1 As Integer = 5

    ''' <summary>
    ''' Indexes of glGame().Dice as the kickoff code reads them: d1 and d2 are both the 1-100 roll
    ''' Dice(1) (d2 where its digits are tested), d3 and d4 the 0-9 dice Dice(2) and Dice(3), the
    ''' same checks Engine_Kick makes on Dice(1) to Dice(3).
    ''' </summary>
    Public Enum eDice
        d1 = 1
        d2 = 1
        d3 = 2
        d4 = 3
    End Enum
    ''' <summary>
    ''' Sides as index of the two-team arrays: TeamID(0) is the visitor, TeamID(1) the home team.
    ''' </summary>
    Public Enum Team
        vis = 0
        Home = 1
    End Enum
    ''' <summary>
    ''' Kickoff codes stored in GAPBP().Play, the same numbers as PBP.
    ''' </summary>
    Public Enum Play
        KickoffDeep = PBP.PBP_Kickoff
        KickoffSquib = PBP.PBP_KickoffSquib
        KickoffOnside = PBP.PBP_KickoffOS
        KickoffFreeKick = PBP.PBP_FreeKick
    End Enum
    ''' <summary>
    ''' Rows of glGame().Weather(row, part) and columns of the team Weather(): 6 fumbles, 7
    ''' kickoffs, 8 punts, 9 field goals.
    ''' </summary>
    Public Enum eStat
        KOKick = 7
        FGKick = 9
    End Enum
    Public Enum eKickAdj
        Punt = 8
    End Enum
    Public Enum eWTR
        Fumbles = 6
    End Enum
    ''' <summary>
    ''' AdjLGSOS takes 1 for runs, 2 for passes and 4 for kick returns; punt returns take 3.
    ''' </summary>
    Public Enum eLGSOS
        PR = 3
    End Enum
    ''' <summary>
    ''' Slots of c_Stats1_COL.Data as Engine_Stats fills them.
    ''' </summary>
    Public Enum eGAS
        PR = 63
    End Enum
    Public Enum Stat
        Player = 0
        passA = 2
        passC = 3
        passYD = 4
        RushYD = 11
        Int = 20
        Sack = 24
        rcv = 78
    End Enum
    ''' <summary>
    ''' Values of RB.Pos and Rec.Pos: 0 none, 5 tight end, 6 wide receiver.
    ''' </summary>
    Public Enum eFB
        tNone = 0
        tTE = 5
    End Enum
    Public Enum Types
        TE = 5
        WR = 6
    End Enum
    ''' <summary>
    ''' Index of Defense.DC(): two covered receivers.
    ''' </summary>
    Public Enum DefP
        DC = 1
        DC2 = 2
    End Enum

    ''' <summary>
    ''' Values of Play.ThisPlay, the same numbers as Plays.
    ''' </summary>
    Public Enum NormalPlay
        Run = Plays.Play_Run
        Dive_Play = Plays.Play_QBRun
        PassPlay = Plays.Play_WRPass
        PassPlay_PA = Plays.Play_RBPass
        Punt = Plays.Play_Punt
        FG = Plays.Play_FieldGoal
        XP = Plays.Play_XP
        End_Around = Plays.Play_EndAround
        QB_Sneak = Plays.Play_QBSneak
        PassPlay_SY = Plays.Play_ShortYards
        QB_Kneel = Plays.Play_Kneel
        Blocked_Kick = Plays.Play_FakePunt
        Fake_FG = Plays.Play_FakeFG
        Spike_Ball = Plays.Play_OptionP
    End Enum
    Public Enum WhatPlay
        FP = Plays.Play_KickOff
    End Enum
    ''' <summary>
    ''' Values of Play.PlayType: 0 kickoff or no snap, 1 run, 3 pass, 9 end around, 10 QB run,
    ''' 11 punt, 17 fake punt run.
    ''' </summary>
    Public Enum PlayTypes
        KickOff = 0
        PuntReturn = 11
    End Enum
    Public Enum PlayTypeEnum
        pArtificial = 0
        pRun = 1
        pPass = 3
        pTrick = 9
        pQB = 10
        pDraw = 17
    End Enum
    ''' <summary>
    ''' The p members are play codes, the d members Defense.DDefense numbers, as the play-calling
    ''' tallies read them. pFG, pKR, pPR, pPunt and pXP2 are compared with ThisPlay (Plays), the
    ''' other p members with GAPBP().Play (PBP); where pPunt and pKR meet GAPBP().Play, earlier
    ''' cases with their numbers come first. dPass, dPassRB and dBrokenRun are the blitzes whose
    ''' PCDefEnum key is the defense less 3.
    ''' </summary>
    Public Enum PlaysEnum
        pQB = PBP.PBP_Run
        pRun = PBP.PBP_Complete
        pDraw = PBP.PBP_Incomplete
        pTrick = PBP.PBP_Intercepted
        pPR = Plays.Play_Punt
        pOnSide = PBP.PBP_Scramble
        pKR = Plays.Play_KickOff
        pFG = Plays.Play_FieldGoal
        pXP2 = Plays.Play_XP
        pPassRB = PBP.PBP_EAR
        pPunt = Plays.Play_ShortYards
        pHail = PBP.PBP_Sneak
        pCatchUp = PBP.PBP_QBRun
        pTrickPass = PBP.PBP_OptionP
        dRun = 2
        dRunRB = 2
        dAllPass = 3
        dKickCounter = 4
        dShovel = 5
        dSpikeDef = 6
        dCatchUp = 7
        dPass = 8
        dPassRB = 9
        dBrokenRun = 10
        dBallHawk = 10
        dBomb = 11
        dBlitz = 12
        dTFL = 13
        dTFLRB = 14
        dOnSide = 15
        dPeek = 16
    End Enum
    ''' <summary>
    ''' Situation rows of the play-calling tallies in the order the screens label them, "1:1-9"
    ''' as 1 to "3:In20" as 17. Row 0 is the total.
    ''' </summary>
    Public Enum DownTypeEnum
        d11024 = 1
        d1024
        d10_2024
        zdFar
        d825
        d1Goal
        d21024
        d7_1024
        d11_2024
        d24825
        d2024
        d31024
        d2_35_10
        d4_7510
        d810_2024
        d3Far
        d1720
    End Enum
    ''' <summary>
    ''' Offensive tally columns 1 to 16, headed SYD RUN DRW QBR SCR SN EAR SC S MS M ML L SCK PA
    ''' OTH. UpdateFinalPC works out 10 to 13 itself.
    ''' </summary>
    Public Enum PCOffEnum
        pcOffSpike = 1
        pcOffQB = 2
        pcOffKneel = 3
        pcOffCatchUp = 4
        pcOffOnSide = 5
        pcOffHail = 6
        pcOffPassRB = 7
        pcOffHBSmash = 8
        pcOffHBDive = 9
        pcOffPass = 14
        pcOffPA = 15
        pcOffMisc = 16
    End Enum
    ''' <summary>
    ''' Defensive tally columns 0 to 18, headed SY RUN RNB AP APT BLB BFS BAL B&amp;R STM SFM STZ
    ''' SFZ PRV RK PK DC 2DC xDB. SY is the default 0, and BLB to BAL come from the defense less 3.
    ''' </summary>
    Public Enum PCDefEnum
        pcDefGF = 1
        pcDefBlitz = 2
        pcDefAllPass = 3
        pcDefShovel = 4
        pcDefBallHawk = 7
        pcDefKickCounter = 8
        pcDefOnSide = 9
        pcDefPunt12 = 10
        pcDefPeek = 11
        pcDefCatchUp = 12
        pcDefBomb = 13
        pcDefRK = 14
        pcDefPK = 15
        pcDefDC = 16
        pcDef2DC = 17
        pcDefD2DB = 18
    End Enum
    ''' <summary>
    ''' Rows of glGA().GATeam as the box scores read them. 159 and 160 add up to 164, the red zone
    ''' scores over the 161 trips.
    ''' </summary>
    Public Enum EnumGA_Team
        gaGoodRun = 12
        gaGoodPass = 13
        gaTurnover = 14
        gaThirdDown = 15
        gaThirdDownConv = 16
        gaFourthDown = 17
        gaFourthDownMade = 18
        gaFirstDowns = 22
        gaSAF = 25
        gaSuccess2pt = 26
        gaTD1St = 159
        gaFGDr1st = 160
    End Enum
    Public Enum EnumGA_MVP
        mvpFGL = 25
    End Enum
    ''' <summary>
    ''' GADrive().Result, read from the drive result list at Result + 1: -1 TurnoverTD, 1
    ''' Touchdown, 2 Field Goal, 3 Missed FG, 9 Safety, 10 Downs, 17 Return-TD.
    ''' </summary>
    Public Enum DriveEnum
        dDefTD = -1
        dOffTD = 1
        dFG = 2
        dMissedFG = 3
        dSafety = 9
        dDowns = 10
        dReturnTD = 17
    End Enum

    ''' <summary>
    ''' Play.SpeechNo, the referee recording PlaySoundPen plays.
    ''' </summary>
    Public Enum SpeechNos
        Encroachment = 1
        Offsides = 2
        EncroachmentB = 2
        Holding = 3
        HoldingB = 4
        PI = 5
        PIOff = 6
        TwelveMen = 7
        IllegalRec = 8
        RoughPasser = 9
        Sack = 10
        Facemask = 11
        FacemaskFlag = 12
        RunningK = 13
        RoughingK = 14
        PersonalF = 15
        UpBack = 16
        Clipping = 17
        IllegalMan = 18
        IllegalPass = 20
        Delay = 21
        OSK = 22
        DoublePF = 23
        RoughingP = 24
        KOOB = 25
        Excessive = 27
        EncroachmentC = 28
        OffsidesA = 29
        OffsidesB = 30
        OffsidesC = 31
        OffsidesD = 32
        OffsettingOffNewA = 35
        OffsettingOffNewB = 37
        OffsettingOffNewC = 39
        OffsettingOffNewD = 41
        IllegalContact = 43
    End Enum
    ''' <summary>
    ''' Play.SpeechPen, the side PlaySoundPenT names.
    ''' </summary>
    Public Enum SpeechPens
        Off = 1
        Def = 2
        Kick = 3
        penalized = 4
        Offsetting = 6
    End Enum
    Public Enum NoYes
        No = 0
    End Enum
    ''' <summary>
    ''' Codes SetFilmColor stores with a commentary line. TDCheer is the -4 of scores; the penalty
    ''' codes sit below -6 (-3 timeout, -5 no good, -6 safety), so CommLine paints them plain.
    ''' </summary>
    Public Enum FilmSpots
        TDCheer = -4
        Stupid = -7
        TurnoverNormal = -8
        Holding = -9
        HoldingB = -10
        HoldingC = -11
        HoldingD = -12
        HoldSaf = -13
        Illegal = -14
        TwelveMen = -15
        IG = -16
        RoughPasser = -17
        Facemask = -18
        RoughKick = -19
        Clipping = -20
        IllegalMan = -21
        IllegalPass = -22
        DelaySubs = -23
        OSK = -24
        LOD = -25
    End Enum

    ''' <summary>
    ''' Screen numbers HideShow handles, the same as Screens.
    ''' </summary>
    Public Enum HSS
        MainScreen = Screens.Main
        DraftPlayerScreen = Screens.Draft
        Trading = Screens.Trades
    End Enum
    Public Enum ScreenEnum
        Season_Main_Boxscore = Screens.BoxScore
        Season_Main_RTS = Screens.RTS
    End Enum
    ''' <summary>
    ''' AddButton types that Display_WPF wires to the season tools handlers.
    ''' </summary>
    Public Enum title
        SATClose = 21
        SingleBackup = 22
        RestoreSingle = 23
        CopySeason = 24
        RenameSeason = 25
        DeleteSeason = 27
        ConfirmDelete = 26
        CancelDelete = 28
        EditStadium = 43
        NewStadium = 44
        CreateSeason = 62
        EditSeason = 66
        ImportSingleSeason = 100
        ImportAllSeasons = 102
        ConvertTeams = 108
        UpdateMaster = 112
        RestoreMaster = 114
        ImportV9 = 122
    End Enum
    ''' <summary>
    ''' RooMessage Type: 2 shows a single OK button.
    ''' </summary>
    Public Enum buttonStyle
        OK_Only = 2
    End Enum
    ''' <summary>
    ''' Season kinds: creation types 2 single team, 3 tournament and 12 head to head (the one with a
    ''' game count), and glSeasons().Type 8, the first type the season pickers leave out.
    ''' </summary>
    Public Enum SType
        Single_Schedule = 2
        Tournament = 3
        Pro_World_Cup = 8
        Exhibition = 12
    End Enum
    ''' <summary>
    ''' Index of a schedule game's t(): t(0) visitor, t(1) home.
    ''' </summary>
    Public Enum countType
        vt = 0
        ht = 1
    End Enum
    ''' <summary>
    ''' Encyclopedia player view: 0 regular season, 1 playoffs.
    ''' </summary>
    Public Enum EncSumID
        Player = 0
    End Enum
    ''' <summary>
    ''' ShowHelp menu group; 1 is Introduction.
    ''' </summary>
    Public Enum eHelpType
        Help = 1
    End Enum
End Module
