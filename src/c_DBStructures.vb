' Declares the plain data containers the rest of the game fills and reads: player records built
' from per-position sub-records, team files, season setup, weekly summaries, tuning options,
' lookup tables, skin colours and screen-wide state. Apart from field initializers and the one
' constructor on c_Stats1_COL, none of these types has behaviour, so whatever a value means is
' settled by the code that writes it. Arrays are declared by upper bound, so Injured(20) holds 21
' elements, indexes 0 through 20. Fields created with New exist as soon as their owner is
' constructed, while unsized arrays and object fields without New start as Nothing.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Player record that carries the same position sub-records as c_PlayersDB (QB through PR) and the
''' Def record that c_PlayersDefDB carries, plus many per-game and per-season counters for plays,
''' rest, injuries and yardage. It is marked Serializable, and every sub-record type it holds is
''' also marked Serializable in this file, so a formatter-based serializer can write a whole
''' instance. Renaming, retyping or removing a field changes the layout that saved data of this kind
''' maps onto.
''' </summary>
<Serializable()> _
Public Class c_PlayerStats
    Public OnRoster As Integer
    Public AlreadyInjured As Boolean
    Public InjTemp As Integer
    Public OffID As Integer
    Public DefID As Integer
    Public UID As Integer
    Public Team As Integer
    Public sName As String
    Public cName As String
    Public Age As Integer
    Public PickedRB As Boolean
    Public PickedRec As Boolean
    ''' <summary>
    ''' Twenty-one integer slots, indexes 0 through 20, the same bounds as the Injured arrays on
    ''' c_PlayersDB and c_PlayersDefDB, so one index addresses the matching slot in each.
    ''' </summary>
    Public Injured(20) As Integer
    Public DraftYear As Integer
    Public InjRat As Integer
    Public InjThisSeason As Integer
    Public GIn As Integer
    Public Rest As Boolean
    Public GOut As Integer
    Public Games As Integer
    Public DV As Integer
    Public PV As Integer
    'Answer to questions are Roster Position
    'Pick for AI is the previous position
    Public QB As c_QBDB = New c_QBDB
    ''' <summary>
    ''' Like QB above, each record declared with New is built along with the instance, so none is
    ''' Nothing on a fresh object. Assigning this object to another variable shares these
    ''' sub-records rather than copying them.
    ''' </summary>
    Public QBRB As c_QBRBDB = New c_QBRBDB
    Public RB As c_RBDB = New c_RBDB
    Public Rec As c_WRDB = New c_WRDB
    Public K As c_KDB = New c_KDB
    Public P As c_PDB = New c_PDB
    Public KR As c_KRDB = New c_KRDB
    Public PR As c_PRDB = New c_PRDB
    Public StatID As Integer
    ''' <summary>
    ''' RealStatsT and RealStatsS have 71 Single slots each, indexes 0 through 70, the same bounds
    ''' as the RealStats arrays on the two stored player types.
    ''' </summary>
    Public RealStatsT(70) As Single
    Public RealStatsS(70) As Single
    Public LegacyDB(6) As Integer
    Public Def As c_DefDB = New c_DefDB
    Public NewInj As Boolean
    Public DCNew As Integer
    Public SeasonRB As Boolean
    Public SeasonWR As Boolean
    Public MustBeInjured As Integer
    Public EARAI As Integer
    Public EARed As Integer
    Public Doubled As Integer
    Public Plays As Integer
    Public Resting As Integer
    Public Rest_Plays As Integer
    Public Key As Boolean
    Public PCT90 As Boolean
    Public WHFactor As Single
    Public OldRPG As Integer
    Public OriginalRPG As Integer
    Public OriginalCPG As Integer
    Public OriginalPRR As Integer
    Public id As Integer
    ''' <summary>
    ''' Six slots, indexes 0 through 5, which start at zero like every Integer array here.
    ''' </summary>
    Public Intended(5) As Integer
    Public RedPlays As Integer
    Public OptionPass As Integer
    Public OptionPassS As Integer
    Public CalledRuns As Integer
    Public SeasonYds As Single
    Public SeasonRYds As Single
    Public SeasonPYds As Single
    Public ORun As Integer
    Public QBRun As Integer
    Public InjNew_Inj As Boolean
    Public InjNew_Pre As Boolean
    Public InjNew_During As Boolean
    Public InjNew_Out As Integer
    Public Squib As Boolean
    Public SeasonAtts As Integer  'Offense
    Public TeamAtts As Integer
    Public SeasonRushes As Integer 'Rushing Offense
    Public TeamRushes As Integer
    Public NoDef As Boolean

End Class

''' <summary>
''' Pairs one offensive and one defensive game profile, both created with the instance so neither is
''' Nothing on a new object.
''' </summary>
<Serializable()> _
Public Class c_TeamProfile
    Public ProfileO As c_GameProfile = New c_GameProfile
    Public ProfileD As c_GameProfileD = New c_GameProfileD
End Class

''' <summary>
''' A name and an IP string, both Nothing until assigned.
''' </summary>
<Serializable()> _
Public Class c_Contacts
    Public Name As String
    Public IP As String
End Class

''' <summary>
''' Season descriptor made of a name, flags and two integers, Type and FreeTeams. Their allowed
''' values are set by the code that reads them.
''' </summary>
<Serializable()> _
Public Class c_Seasons
    Public Name As String
    Public Pro As Boolean
    Public InP As Boolean
    Public Comp As Boolean
    Public Type As Integer
    Public FreeTeams As Integer
    Public Tourney As Boolean
    Public playoff As Boolean
    Public HTH As Boolean
End Class

''' <summary>
''' Registration state: an MID string and one Boolean per named season set. Every flag defaults to
''' False, so a new instance reports nothing registered until the fields are set.
''' </summary>
<Serializable()> _
Public Class c_Register
    Public MID As String
    Public Registered As Boolean
    Public Evaluation As Boolean
    Public Demo As Boolean
    Public Register1988 As Boolean
    Public Register2012 As Boolean
    Public Register2013 As Boolean
    Public Register2014 As Boolean
    Public Register2015 As Boolean
    Public Register1973 As Boolean
    Public Register2016 As Boolean
    Public Register1968 As Boolean
    Public Register1962 As Boolean
    Public Register2017 As Boolean
    Public Register1992 As Boolean
    Public Register1982 As Boolean
    Public Register2018 As Boolean
    Public Register2019 As Boolean
    Public Register1964 As Boolean
    Public Register1987 As Boolean
    Public Register2020 As Boolean
    Public Register1980 As Boolean
    Public Register2021 As Boolean
    Public Register1967 As Boolean
    Public Register1971 As Boolean
    Public Register1993 As Boolean
    Public Register2022 As Boolean
    Public Register2023 As Boolean
    Public Register1981 As Boolean
End Class



''' <summary>
''' Settings gathered while building a season: playoff layout, head-to-head options, the team list
''' and a start date, followed by a second group of fields for custom seasons. Only TitleGame and
''' Name get an empty-string default; Template and every RoundName entry start as Nothing, so string
''' handling on them must allow for that.
''' </summary>
<Serializable()> _
Public Class c_SeasonCreation
    Public FreeTeams As Integer
    Public NoSeasonteams As Integer
    Public ChampStadium As Integer
    Public WC As Integer
    Public TitleGame As String = ""
    Public Bye As Boolean
    Public Edit As Boolean
    Public PlayoffStadium As Integer
    Public HTHGames As Integer
    Public HTHHome As Boolean
    Public Draw As Integer
    Public Seeding As Boolean
    ''' <summary>
    ''' Sixty-three seed slots, indexes 0 through 62.
    ''' </summary>
    Public Seeds(62) As Integer
    Public RoundName(5) As String
    Public Template As String 'Used to mark the template when creating a seasons in HTML (Stored as Name in manager, HTML doesn't have enough names for all conf)
    Public Type As Integer
    ''' <summary>
    ''' Two-dimensional, 17 rows by 5 columns, indexes (0..16, 0..4).
    ''' </summary>
    Public TeamNo(16, 4) As Integer
    ''' <summary>
    ''' TeamID, TeamYear, TeamConf and TeamDiv share the bound 320, which gives 321 string slots
    ''' each, so one index reaches the matching entry in all four. NoTeams is a separate count, and
    ''' nothing here ties it to that bound.
    ''' </summary>
    Public TeamID(320) As String
    Public TeamYear(320) As String
    Public TeamConf(320) As String
    Public TeamDiv(320) As String
    Public NoTeams As Integer
    ''' <summary>
    ''' Day, Month and Year are separate integers that start at zero; nothing in this type checks
    ''' that together they form a real date.
    ''' </summary>
    Public Day As Integer
    Public Month As Integer
    Public Year As Integer

    'Custom Seasons
    Public Name As String = ""
    Public BaseYear As Integer
    Public HR As Boolean
    Public CollegePoll As Boolean
    ''' <summary>
    ''' Neutral, Home and Stadium share the bound 21, giving 22 slots each that one index can
    ''' address together.
    ''' </summary>
    Public Neutral(21) As Boolean
    Public Home(21) As Boolean
    Public Stadium(21) As Integer
End Class

''' <summary>
''' All fourteen integer settings start at zero until assigned.
''' </summary>
<Serializable()> _
Public Class c_Timing
    Public S36 As Integer
    Public S36R As Integer
    Public S24 As Integer
    Public S24R As Integer
    Public S12 As Integer
    Public S12R As Integer
    Public S36SD As Integer
    Public S36SDR As Integer
    Public Hurry1 As Integer
    Public Hurry2 As Integer
    Public NoPlay As Integer
    Public ForcedTO As Integer
    Public ForcedTODef As Integer
    Public Kneel As Integer
End Class

''' <summary>
''' Lookup tables held as fixed-size arrays, mostly of strings, plus two penalty collections. Each
''' bound is an upper index, so Blitz(12) has 13 entries. Code that fills a table from stored data
''' must stay inside these bounds or it raises IndexOutOfRangeException.
''' </summary>
<Serializable()> _
Public Class c_Tables
    Public Blitz(12) As String
    Public EAR(14) As String
    Public AIRec(5) As String
    Public SOSCollege(60) As String
    Public KOR(19) As String
    ''' <summary>
    ''' Both collections start empty. Each row added is a c_Stats1_COL whose Data length is fixed by
    ''' the bound passed to its constructor.
    ''' </summary>
    Public OffPen As New Collection(Of c_Stats1_COL)
    Public DefPen As New Collection(Of c_Stats1_COL)
    Public Kicker(4) As String
    Public KickerAvg(6) As Integer
    Public PassD(10, 3) As Integer
    Public AIRP(12, 4) As String
    Public APDef(10) As Integer
    Public SY(21) As String
    Public Rush(34) As String
    Public Def(11) As String
    Public Punt(32) As String
    Public PR(18) As String
    Public PComp(12) As String
    Public Scramble(11) As String
    Public Sack(8) As String
    ''' <summary>
    ''' Single table of 51 by 11 cells, indexes (0..50, 0..10).
    ''' </summary>
    Public HGFGFI(50, 10) As Single
    Public HGFPunt(21) As Single
    Public AIFormation(32) As String
    ''' <summary>
    ''' Integer table of 10 by 14 cells, indexes (0..9, 0..13).
    ''' </summary>
    Public Profile(9, 13) As Integer
    Public TSRep(30) As String
    Public TSRepTeam(34) As String
    Public BestTeams(24) As String
    Public BestPlayers(52) As String
    Public BestGames(115) As String
    ''' <summary>
    ''' Declared without a size, so it is Nothing until ReDim or an assignment creates it; indexing
    ''' it before then raises NullReferenceException.
    ''' </summary>
    Public GoForIt() As String
End Class

''' <summary>
''' Numeric tuning values read by the simulation. Every field except RZDivisor starts at zero, or at
''' Nothing in the case of PenCheck and each Tackle entry, so a new instance behaves as if every
''' option were zero until real values are loaded.
''' </summary>
<Serializable()> _
Public Class c_Options
    Public RZDivisor As Integer = 1 '0-=Random
    Public Draft_Min As Integer
    Public EARFactor As Integer
    Public QBRun As Integer
    Public Critical1 As Single
    Public Critical2 As Single
    Public Critical3 As Single
    Public AI2PT As Integer  'Past 85%
    Public StopHurry As Integer
    Public DConMLL As Integer
    Public WRRest As Integer
    Public SR_HurSwitch As Integer
    Public SR_DCSwitch As Integer
    Public SR_0Switch As Integer
    Public IntL As Integer
    Public IntML As Integer
    Public IntM As Integer
    Public IntMS As Integer
    Public IntS As Integer
    ''' <summary>
    ''' Six slots, indexes 0 through 5; NewDC and YPPPct below have five each (bound 4).
    ''' </summary>
    Public IntDC(5) As Integer
    Public IllegalContact As Integer
    Public PAMix As Integer
    Public PassMixAdj As Integer
    Public RZRec As Single
    Public RZRecP As Single
    Public RZRecPP As Single
    Public IG As Integer
    Public PAML As Integer
    Public PAL As Integer
    Public DCSack As Integer
    Public PARun As Integer
    Public PAAP As Integer
    Public PAWrong As Integer
    Public Hur_PA_RD As Integer
    Public Hurr_PA_APRK As Integer
    Public Hurr_Pass_RD As Integer
    Public Tackle_Assist10C As Integer
    Public Tackle_Assist11C As Integer
    Public Tackle_Assist10 As Integer
    Public Tackle_Assist11 As Integer
    Public Tackle_AssistDouble As Integer
    Public Tackle(4) As String
    Public NickNames As Integer
    Public Rest_Rested As Integer
    Public NewDC(4) As Integer
    Public HumanFix As Integer
    Public SOSAdj As Integer
    Public Hur_SackAdj As Single
    Public ClutchPts As Integer
    Public YPPPct(4) As Integer
    Public Rest_Pct As Integer
    Public ClutchFumbMult As Integer
    Public SHU As Integer
    Public TBReturn As Integer
    Public PenCheck As String
    Public Excessive As Integer
    Public DummyFumbleNo As Integer
    Public DummyFumbleYes As Integer
    Public FumbleDes As Integer
    Public D1Measure As Integer
    Public CompDes As Integer
    Public FGMin50 As Integer
    Public FGMin As Integer
    Public PoorQB As Integer
    ''' <summary>
    ''' PVMean, PVSTD and PVAdj share the bound 20, giving 21 Single slots each, so one index
    ''' addresses the matching entry in all three.
    ''' </summary>
    Public PVMean(20) As Single
    Public PVSTD(20) As Single
    Public PVAdj(20) As Single
    Public TimeoutBase As Integer
    Public Poll As Integer
    Public TimingInc As Integer
    Public TimingIncR As Integer
    Public TimingAdj As Integer
    Public FumbledSnap As Integer
    Public APRunKey As Integer
    Public CollegeBlitz As Integer
    Public DefRPMixAdj As Single
    Public Pass21st As Integer
    Public Pass22nd As Integer
    Public Pass23rd As Integer
    Public Pass24th As Integer
    Public RedZoneP As Integer
    Public RedZoneI As Integer
    Public College_20 As Integer
    Public College_15 As Integer
    Public College_10 As Integer
    Public RCPA As Integer
    Public DCRZ0 As Integer
    Public DCRZ1 As Integer
    Public DCRZ2 As Integer
    Public DefLastPlay As Integer
    Public QBInjury As Integer
    Public BlitzRunDown As Integer
    Public BB As Integer
    Public NotInjured As Integer
    Public TONotInj As Integer
    Public FakeWL As Integer
    Public FakeYL As Integer
    Public PR_Rush_Block As Integer
    Public PR_Rush_Line As Integer
    Public PR_Fake_Line As Integer
    Public PR_Return_Line As Integer
    Public BPTD As Integer
    Public PR_Rush_FC As Integer
    Public PR_Fake_FC As Integer
    Public PR_Return_FC As Integer
    Public PR_Rush_50 As Integer
    Public PR_Return_50 As Integer
    Public LPDDiceModGood As Integer
    Public LPDDiceModBad As Integer
    Public PassP As Integer
    Public PassPP As Integer
    Public PassPPP As Integer
    Public YPP_YL1 As Integer
    Public YPP_YL2 As Integer
    Public Stat_PD As Integer
    Public Stat_Hurry As Integer
    Public Throwaway As Integer
    Public IncDes As Integer
    Public PR_Return_Fake50 As Integer
    Public PR_Fake_50 As Integer
End Class

''' <summary>
''' Report selection settings. This type and the next several are not marked Serializable, so a
''' formatter-based serializer rejects them.
''' </summary>
Public Class c_Report
    Public ID As Integer
    Public Real As Boolean
    Public Sort As Integer
    Public Team As Boolean
    Public Filter As Integer
    Public Off As Boolean
    Public Year As Integer
End Class

''' <summary>
''' Report layout: a title, two header strings (bound 1) and text fields. ColSort has no size and
''' stays Nothing until created.
''' </summary>
Public Class c_Rep
    Public Title As String
    Public Header(1) As String
    Public Stats As String
    Public TStats As String
    Public DP As String
    Public Sort As Integer
    Public Qualify As Integer
    Public ColSort() As Integer
End Class

''' <summary>
''' Application-wide state for screens, menus, sound channels, images, brushes and output streams,
''' read and written from many places. It holds WPF objects, a FileStream and a StreamWriter, none
''' of which a formatter-based serializer can write, and it is not marked Serializable.
''' </summary>
Public Class c_Globals
    Public ShowWC As Boolean
    Public HillOut(1) As Boolean
    Public EncHighShowingID As Integer
    Public EncHighFor As Integer
    Public EncHighAgainst As Integer
    Public EncSummaryShowing As Integer
    Public EncTeamShowing As Integer
    Public EncStatsShowing As Integer
    Public EncPlayerShowing As Integer
    Public EncHighShowing As Integer
    Public EncLoaded As Boolean
    Public Player As Long
    ''' <summary>
    ''' EncVisited, PenCount and TeamSort have no size and are Nothing until created with ReDim or
    ''' an assignment.
    ''' </summary>
    Public EncVisited() As Boolean
    Public EncMenu As Integer
    Public Enc As String
    Public Coach As Integer
    Public CoachMenu As Integer
    Public PenCount(,) As Integer
    Public HelmetW As Single
    Public FontOverRide As Boolean
    ''' <summary>
    ''' Created along with the owning instance. WPF elements need an STA thread and belong to the
    ''' Dispatcher of the thread that built them, so an instance must be constructed on an STA
    ''' thread, and the panel can then be used only from that thread.
    ''' </summary>
    Public PuntStk As StackPanel = New StackPanel
    Public HelpScreen As Integer = 0
    Public Trading As Boolean = False
    Public GoodGame As Boolean = True 'False once fPlayNext finds a roster too short to play
    Public TeamHTML As Boolean
    Public ConfFilter As Integer
    Public PCNameS As String
    Public PCNameC As String
    Public SingleTeamDoing As Integer
    ''' <summary>
    ''' Both start as Nothing. Each holds an operating-system file handle once opened, so whoever
    ''' opens them is responsible for closing them.
    ''' </summary>
    Public htmlFS As System.IO.FileStream
    Public htmlSW As System.IO.StreamWriter
    Public Drafting As Boolean = False
    Public RosterImbalance As Boolean = False
    Public ToOptions As Boolean = False
    Public TeamFromGame As Boolean
    Public CommercialChannel As Long
    Public SATIntroChannel As Long
    Public SATGameLoopChannel As Long
    Public HTMLOutput As Boolean
    Public GameIntroChannel As Long
    Public GameRTSChannel As Long
    Public Channel As Long
    Public FightChannel As Long
    Public TDChannel As Long
    Public PauseCommentary As Boolean
    Public MessageReturn As Integer
    Public TeamStatsMenu As Integer
    Public RosterMenu As Integer
    Public PreviewGame As Boolean
    Public Sent As Integer
    Public ShowDice As Boolean
    Public APStop As Boolean
    Public Lock As Boolean = False
    Public TeamCreation As Boolean
    ''' <summary>
    ''' Nothing until a Stopwatch is assigned; calling Start or reading Elapsed before that raises
    ''' NullReferenceException.
    ''' </summary>
    Public StopWatch As System.Diagnostics.Stopwatch
    Public Preview As Boolean
    Public BoxFrom As Integer
    Public OptionsFrom As Integer
    Public LastScreen As Integer
    ''' <summary>
    ''' Five lines, indexes 0 through 4.
    ''' </summary>
    Public DiceLines(4) As String
    Public fBrush As System.Windows.Media.Brush
    Public hbrush As System.Windows.Media.Brush
    Public bBrush As System.Windows.Media.Brush
    Public Temp As Integer
    Public Year As String
    Public Menu As Integer
    Public SubMenu As Integer
    Public SATWeekly As Boolean
    Public AP As Boolean
    Public ShowTB As Boolean
    Public Weekly As Boolean
    Public RTSGame As Integer
    Public Team As Integer
    Public PlayerMenu As Integer
    Public LastScreenHold As Integer
    Public pUID As Integer
    Public pTeam As Integer
    Public TeamSort() As Integer
    Public TeamMenu As Integer
    Public ForceTID As Integer
    Public OptionNo As Integer
    Public StadiumHeight As Single
    ''' <summary>
    ''' Three BitmapImage slots (bound 2). TeamLogo, TeamUniform, TeamCoach and TeamHelmet below
    ''' each hold two, indexes 0 and 1, and every slot starts as Nothing.
    ''' </summary>
    Public Mud(2) As System.Windows.Media.Imaging.BitmapImage
    Public Ball As System.Windows.Media.Imaging.BitmapImage
    Public Flag As System.Windows.Media.Imaging.BitmapImage
    Public TeamLogo(1) As System.Windows.Media.Imaging.BitmapImage
    Public TeamUniform(1) As System.Windows.Media.Imaging.BitmapImage
    Public TeamCoach(1) As System.Windows.Media.Imaging.BitmapImage
    Public TeamHelmet(1) As System.Windows.Media.Imaging.BitmapImage
    Public RollDiceTitle As String
    Public TempTime As Integer
    Public V9Msg As TextBlock
    Public ResetMsg As TextBlock
    Public IntroSound As Boolean
    Public CommercialPlaying As Boolean
    Public Test As Boolean
    Public BallW As Single
    ''' <summary>
    ''' The only Integer field here given a non-zero start value, -1.
    ''' </summary>
    Public BallC As Integer = -1
    Public MainToOpt As Boolean
    Public PlanB As Boolean
End Class

''' <summary>
''' AI defence tables, all fixed-size integer arrays that start at zero.
''' </summary>
Public Class c_AIDef
    Public Blitz(8) As Integer
    ''' <summary>
    ''' Three-dimensional, 9 by 9 by 3 cells, indexes (0..8, 0..8, 0..2).
    ''' </summary>
    Public DefMix(8, 8, 2) As Integer
    Public BlitzMix(8) As Integer
    Public BlitzDefMix(5, 2) As Integer
    Public PassMix(8) As Integer
    Public PassDefMix(10, 4) As Integer
    Public RunMix(8) As Integer
    Public RunDefMix(10, 2) As Integer
    Public NewBlitzChance(3) As Integer

    Public BLT(5) As Integer '5-2 Zone Blitz Chance
End Class

''' <summary>
''' Three text fields, each Nothing until assigned.
''' </summary>
Public Class c_Test
    Public DefenseText As String
    Public OffenseText As String
    Public GFIText As String
End Class

''' <summary>
''' Colour set for the interface. System.Windows.Media.Color is a structure, so until assigned each
''' field has all channels at zero, which is fully transparent black.
''' </summary>
Public Class c_Skin
    Public Back_VD As Color
    Public Back_D As Color
    Public Back_SD As Color
    Public Back_L As Color
    Public Fore As Color
    Public High As Color
    Public Disable As Color
    Public Red As Color
    Public Green As Color
    Public Yellow As Color
    Public Orange As Color
End Class

''' <summary>
''' Per-stadium weather figures. Each array has bound 12, giving 13 integer slots, indexes 0 through
''' 12, all zero until filled.
''' </summary>
<Serializable()> _
Public Class c_WeatherProfile
    Public Name As String 'Name of Stadium
    Public State As String
    Public Wind(12) As Integer
    Public Rain(12) As Integer
    Public sNoW(12) As Integer
    Public RainPct(12) As Integer
    Public Wet(12) As Integer
    Public Clear(12) As Integer
    Public Cloudy(12) As Integer
    Public Humidity(12) As Integer
    Public MinTemp(12) As Integer
    Public MaxTemp(12) As Integer
    Public Hot(12) As Integer
    Public Cold(12) As Integer
End Class

''' <summary>
''' One team's row in a weekly table. Pct is a stored Single and is not computed from Win, Loss and
''' Tie here, so changing the counts leaves it unchanged until some code updates it.
''' </summary>
<Serializable()> _
Public Class c_Week_Standings
    Public Team As Integer
    Public Win As Integer
    Public Loss As Integer
    Public Tie As Integer
    Public Pct As Single
    Public WC As Boolean

End Class

''' <summary>
''' Each leader table has bound (3, 1): 4 rows by 2 columns, indexes (0..3, 0..1).
''' </summary>
<Serializable()> _
Public Class c_Week_Leaders
    Public PassP(3, 1) As Integer
    Public RushP(3, 1) As Integer
    Public RecP(3, 1) As Integer
    Public IntP(3, 1) As Integer
    Public SackP(3, 1) As Integer
    Public Pts(3, 1) As Integer
    Public KR(3, 1) As Integer
    Public PR(3, 1) As Integer
    Public Punt(3, 1) As Integer

End Class
''' <summary>
''' Weekly standout lists, one ObservableCollection per category, each created empty with the
''' instance. ObservableCollection raises CollectionChanged on every add or remove, so controls
''' bound to these lists refresh as entries change.
''' </summary>
<Serializable()> _
Public Class c_Week_Performance
    'Team is UID
    Public Pass300 As ObservableCollection(Of c_Stats1_COL) = New ObservableCollection(Of c_Stats1_COL)
    Public Rush100 As ObservableCollection(Of c_Stats1_COL) = New ObservableCollection(Of c_Stats1_COL)
    Public Rec8 As ObservableCollection(Of c_Stats1_COL) = New ObservableCollection(Of c_Stats1_COL)
    Public Sack2 As ObservableCollection(Of c_Stats1_COL) = New ObservableCollection(Of c_Stats1_COL)
    Public Int2 As ObservableCollection(Of c_Stats1_COL) = New ObservableCollection(Of c_Stats1_COL)
    Public FG5 As ObservableCollection(Of c_Stats1_COL) = New ObservableCollection(Of c_Stats1_COL)
    Public Punt10 As ObservableCollection(Of c_Stats1_COL) = New ObservableCollection(Of c_Stats1_COL)
    Public KR200 As ObservableCollection(Of c_Stats1_COL) = New ObservableCollection(Of c_Stats1_COL)
    Public PR100 As ObservableCollection(Of c_Stats1_COL) = New ObservableCollection(Of c_Stats1_COL)
End Class
''' <summary>
''' Three c_Stats1_COL rows created with bound 90, so each Data array has 91 Single slots, indexes 0
''' through 90.
''' </summary>
<Serializable()> _
Public Class c_Week_MVP
    Public MVPO As c_Stats1_COL = New c_Stats1_COL(90)
    Public MVPD As c_Stats1_COL = New c_Stats1_COL(90)
    Public MVPST As c_Stats1_COL = New c_Stats1_COL(90)
    Public GOW As Integer
End Class
''' <summary>
''' One week's summary. The standings, MVP rows, performance lists and leader tables are all created
''' with the instance, while CollPoll and Poll have no size and are Nothing until created. Every
''' object type it builds is marked Serializable in this file.
''' </summary>
<Serializable()> _
Public Class c_Week
    Public Standings As Collection(Of c_Week_Standings) = New Collection(Of c_Week_Standings)
    Public MVP As c_Week_MVP = New c_Week_MVP
    Public Performance As c_Week_Performance = New c_Week_Performance
    Public Leaders As c_Week_Leaders = New c_Week_Leaders
    Public CollPoll(,) As Single
    Public Poll() As Integer
End Class


''' <summary>
''' Row of Single values whose length is fixed at construction, used for penalty tables, weekly
''' performances and MVP rows.
''' </summary>
<Serializable()> _
Public Class c_Stats1_COL
    Public Data() As Single

    ''' <summary>
    ''' The only constructor, so every New must pass an upper bound. New c_Stats1_COL(90) makes Data
    ''' 91 elements long, 0 gives one element and -1 gives an empty array.
    ''' </summary>
    Sub New(ByVal i1 As Integer)
        ReDim Data(i1)
    End Sub
End Class


''' <summary>
''' Value and rating figures. Each position sub-record below owns its own instance through DVP, and
''' c_DefDB owns two.
''' </summary>
<Serializable()> _
Public Class c_PlayerDV
    Public DV As Integer
    Public DVP As Integer
    Public DVR As Integer
    Public ADV As Integer
    Public ADVR As Integer
    Public ADVP As Integer
    Public Rat As Single
    Public RatP As Single
    Public RatR As Single
    Public RatT As Single
End Class

''' <summary>
''' Quarterback sub-record. PC has bound 5, giving six Single slots, indexes 0 through 5.
''' </summary>
<Serializable()> _
Public Class c_QBDB
    Public ATTS As Integer
    Public PC(5) As Single
    Public Intercept As Single
    Public HUR As Single
    Public SCR As Integer 'Scramble
    Public Sack As Single
    Public BaseATT As Integer
    Public BaseHUR As Single '%
    Public UseSacks As Integer
    Public MrHill As Boolean
    Public RZP As Single
    Public LML As Integer
    Public DVP As c_PlayerDV = New c_PlayerDV
    Public DV As Integer
    Public PV As Integer
    Public FYPV As String
    Public PVBase As Integer
    Public Fumble As Integer
    Public Role As Integer
    Public Clutch As Integer
    Public Audible As Integer
    Public DownField As Integer
    Public IsQB As Boolean
End Class


''' <summary>
''' Two running figures, zero until assigned.
''' </summary>
<Serializable()> _
Public Class c_QBRBDB
    Public Runs As Single
    Public Sneak As Integer
End Class


''' <summary>
''' Running-back sub-record. PVR and PVRec are set to 0 explicitly, the same value an Integer field
''' gets by default.
''' </summary>
<Serializable()> _
Public Class c_RBDB
    Public Pos As Integer 'Depth chart Position
    Public RPG As Integer
    Public RPGAdd As Integer
    Public RPGS As Integer
    Public Rat As Single
    Public RatI As Single
    Public RatO As Single
    Public RatA As Integer
    Public BaseRatI As Single
    Public BaseRatO As Single
    Public BaseRat As Single
    Public RatTD As Integer
    Public LGR As Integer
    Public LGRD As Integer
    Public WH As Integer
    Public DVP As c_PlayerDV = New c_PlayerDV
    Public DV As Integer
    Public PV As Integer
    Public FYPV As String
    Public FYPVR As String
    Public PVR As Integer = 0
    Public PVRec As Integer = 0
    Public Fumble As Integer
    Public OptionP As Integer
    Public OptionY As Integer
    Public OptionF As Integer
    Public Block As Integer
    Public FumbRat As Integer
    Public BaseRPG As Integer
    Public BaseRPGAdd As Integer
End Class

''' <summary>
''' Pairs a player UID with a position string.
''' </summary>
<Serializable()> _
Public Class c_AllPro
    Public UID As Integer
    Public pos As String
End Class


''' <summary>
''' Receiver sub-record. Yds has bound 1, giving two slots, indexes 0 and 1.
''' </summary>
<Serializable()> _
Public Class c_WRDB
    Public Pos As Integer 'Depth chart Position
    Public CPG As Integer
    Public CPGAdd As Integer
    Public CPGS As Integer
    Public PRR As Integer
    Public PCRS As Single
    Public PCRL As Single
    Public Yds(1) As Integer
    Public YDSPM As Integer
    Public LGR As Integer
    Public DVP As c_PlayerDV = New c_PlayerDV
    Public DV As Integer
    Public PV As Integer
    Public FYPV As String
    Public BaseCPG As Integer
    Public BaseCPGAdd As Integer
    Public EARRat As Integer
    Public EARFreq As Integer
    Public EARPlus As Integer
    Public RZRat As Integer
    Public RZPlus As Integer
    Public YAC As Integer

End Class


''' <summary>
''' Kicker sub-record that holds current and Base attempt counts side by side, such as FG_Att and
''' BaseFG_Att, plus its own DVP.
''' </summary>
<Serializable()> _
Public Class c_KDB
    Public FG_Att As Integer
    Public XP As Integer
    Public R30 As Integer
    Public LNG As Integer
    Public TB As Integer
    Public KOR As Integer
    Public AIRating As Boolean
    Public XP_Att As Integer
    Public KO_Att As Integer
    Public Fumble As Integer
    Public BaseFG_Att As Integer
    Public BaseKO_Att As Integer
    Public BaseXP_Att As Integer
    Public DVP As c_PlayerDV = New c_PlayerDV
    Public DV As Integer
    Public PVBase As Integer
    Public PV As Integer
    Public FYPV As String
End Class


''' <summary>
''' Punter sub-record with P_Att beside BaseP_Att and its own DVP.
''' </summary>
<Serializable()> _
Public Class c_PDB
    Public Rating As Integer
    Public LG As Integer
    Public Blk As Integer
    Public FakeRat As Integer
    Public FakeFreq As Integer
    Public P_Att As Integer
    Public AIRating As Boolean
    Public Fumble As Integer
    Public PR As Integer
    Public BaseP_Att As Integer
    Public DVP As c_PlayerDV = New c_PlayerDV
    Public DV As Integer
    Public PVBase As Integer
    Public PV As Integer
    Public FYPV As String
End Class


''' <summary>
''' Kick-return sub-record with KR_Att beside BaseKR_Att and its own DVP.
''' </summary>
<Serializable()> _
Public Class c_KRDB
    Public Rat As Integer
    Public TD As Integer
    Public LGR As Integer
    Public LGRD As Integer
    Public KR_Att As Integer
    Public AIRating As Boolean
    Public Fumble As Integer
    Public BaseKR_Att As Integer
    Public DVP As c_PlayerDV = New c_PlayerDV
    Public DV As Integer
    Public PVBase As Integer
    Public PV As Integer
    Public FYPV As String
End Class

''' <summary>
''' Punt-return sub-record with PR_Att beside BasePR_Att and its own DVP.
''' </summary>
<Serializable()> _
Public Class c_PRDB
    Public fc As Integer
    Public Rat As Integer
    Public TD As Integer
    Public LGR As Integer
    Public LGRD As Integer
    Public PR_Att As Integer
    Public AIRating As Boolean
    Public Fumble As Integer
    Public BasePR_Att As Integer
    Public DVP As c_PlayerDV = New c_PlayerDV
    Public DV As Integer
    Public PVBase As Integer
    Public PV As Integer
    Public FYPV As String
End Class


''' <summary>
''' Defensive and depth-chart sub-record. Starter and Star each have bound 1 (two slots), KeyPos has
''' bound 7 (eight slots), and DVPO and DVPD are separate c_PlayerDV instances created with the
''' record.
''' </summary>
<Serializable()> _
Public Class c_DefDB
    Public Starter(1) As Integer
    Public AIRating As Integer
    Public IntNum As Integer 'Associated Risk of TD
    Public SackNum As Integer 'Associated risk of INJ
    Public IntRat As Integer 'Odds %
    Public Star(1) As Integer 'Starters for 6 positions Offense
    Public OffPos As Integer 'Depth Chart
    Public DefPos As Integer 'Depth Chart
    Public RunOff As Integer
    Public RunDef As Integer 'Depth Chart
    Public PCDef As Integer 'Depth Chart
    Public MPCDef As Integer 'Depth Chart
    Public LPCDef As Integer 'Depth Chart
    Public IntDef As Integer 'Depth Chart
    Public SackDef As Integer 'Depth Chart
    Public PROff As Integer
    Public KeyOff As Boolean
    Public KeyDef As Boolean
    Public KeyPos(7) As Integer
    Public Fumble As Integer
    Public Penalty As Integer
    Public DVPO As c_PlayerDV = New c_PlayerDV
    Public DVPD As c_PlayerDV = New c_PlayerDV
    Public DVO As Integer
    Public DVD As Integer
    Public PVO As Integer
    Public PVD As Integer
    Public FYPVO As String
    Public FYPVD As String

End Class

''' <summary>
''' Stored record for an offensive player. Only RegCode gets a string default, an empty string;
''' sName, cName and FYPV start as Nothing. As in c_PlayerStats, its sub-records are created with
''' the instance.
''' </summary>
<Serializable()> _
Public Class c_PlayersDB
    Public RegCode As String = ""
    Public OnRoster As Integer = 0
    Public id As Integer 'Each ID is unique to the player
    Public UID As Integer 'Unique id  of player (new for every year)
    Public Team As Integer
    Public sName As String
    Public cName As String
    Public Age As Integer
    Public Injured(20) As Integer
    Public DraftYear As Integer
    Public InjRat As Integer
    Public InjThisSeason As Integer
    Public GIn As Integer
    Public Rest As Boolean
    Public GOut As Integer
    Public Games As Integer
    Public DV As Integer
    Public PV As Integer
    Public FYPV As String
    Public QB As c_QBDB = New c_QBDB
    Public QBRB As c_QBRBDB = New c_QBRBDB
    Public RB As c_RBDB = New c_RBDB
    Public Rec As c_WRDB = New c_WRDB
    Public K As c_KDB = New c_KDB
    Public P As c_PDB = New c_PDB
    Public KR As c_KRDB = New c_KRDB
    Public PR As c_PRDB = New c_PRDB
    'Does not include Sacks and Games Played (different for Off to Def)
    Public RealStatsT(70) As Single 'This team (NT Season)
    Public RealStatsS(70) As Single 'Single NT Season (All Season) High for the ALL Counter (Sum of All Team Seasons)
    Public LegacyDB(6) As Integer
    Public CrossDef As Integer 'Set only from PlayerD (players moving from Defense to Offense)
    Public DraftPick As Integer
    Public DraftRound As Integer
    Public SuppDraft As Boolean
    Public DVCross As Integer 'Cross DV used for Pro Bowl
End Class

''' <summary>
''' Stored record for a defensive player. It shares the identity, injury, value and draft fields of
''' c_PlayersDB, but holds a single c_DefDB and adds SOS and CrossSkill.
''' </summary>
<Serializable()> _
Public Class c_PlayersDefDB
    'Use for Defensive Statistics (FG, Kick, Punts, KR , PR)
    Public id As Integer 'Each ID is unique to the player
    Public OnRoster As Integer = 0
    Public UID As Integer 'Unique id of player (new for every year)
    Public Team As Integer
    Public sName As String
    Public cName As String
    Public Age As Integer
    Public Injured(20) As Integer
    Public DraftYear As Integer
    Public InjRat As Integer
    Public InjThisSeason As Integer
    Public GIn As Integer
    Public Rest As Boolean
    Public GOut As Integer
    Public Games As Integer
    Public DV As Integer
    Public PV As Integer
    Public FYPV As String
    Public SOS As Single
    Public Def As c_DefDB = New c_DefDB
    Public RealStatsT(70) As Single 'Does not include Sacks and Games Played (different for Off to Def)
    Public RealStatsS(70) As Single 'High for the Season (Games Played and Recorded for the season)
    Public LegacyDB(6) As Integer
    Public CrossSkill As Integer 'Off to Def
    Public DraftPick As Integer
    Public DraftRound As Integer
    Public SuppDraft As Boolean
    Public DVCross As Integer 'Cross DV used for Pro Bowl
End Class


''' <summary>
''' One score entry for a game in progress. Score has bound 1, giving two slots, indexes 0 and 1.
''' </summary>
<Serializable()> _
Public Class c_RTSScores
    Public Desc As String
    Public Game As Integer
    Public Team As Integer 'Team, 0 = in the middle of the Week Selection Screen
    Public Score(1) As Integer
    Public Sec As Integer 'is how many game seconds there is since start of game
    Public QTR As Integer 'Current Quarter QTR

End Class


''' <summary>
''' State for games in progress: several ObservableCollections created empty with the instance, plus
''' integer counters. Nothing here keeps Games, GameSet, Delay and Paused the same length, so an
''' index that is valid in one is not guaranteed valid in another.
''' </summary>
<Serializable()> _
Public Class c_RTSDB
    Public Games As New ObservableCollection(Of Integer)
    Public ThisGame As Integer
    Public StartGame As Integer
    Public NoGames As Integer
    Public GameSet As New ObservableCollection(Of Boolean)
    Public Delay As New ObservableCollection(Of Integer)
    Public Paused As New ObservableCollection(Of Boolean)
    Public LastGame As Integer
    Public InProgress As Boolean 'Game in progress (Game must be loaded at this point, or  at the member call level must make sure it is loaded before executing the sub 
    Public RTSSnaps As Integer
    Public RTSScores As New ObservableCollection(Of c_RTSScores)
End Class


''' <summary>
''' One team's complete file: the team record, its offensive and defensive player lists and its
''' stadium. Each is created with the instance, so none is Nothing on a new object. Both lists start
''' empty, and ObservableCollection does not enforce the counts named in the comments below.
''' </summary>
<Serializable()> _
Public Class c_TeamFile
    Public Team As c_TeamDB = New c_TeamDB
    Public Players As New ObservableCollection(Of c_PlayersDB) '(53) Offense
    Public Def As New ObservableCollection(Of c_PlayersDefDB) '(11) Defense
    Public Stadium As New c_StadiumDB
End Class
