''' <summary>
''' Serializable makes every field, by name and type, part of the saved form. Renaming or retyping a
''' field changes how saved data maps back onto this class.
''' </summary>
<System.Serializable()>
Public Class c_TeamDB 'Club and NT do not have years
    Public PuntRed As Integer 'Punt rush defense
    Public PuntRedDef As Integer 'Punt rush defense
    Public PuntRedLBR As Integer
    Public ControlNew As Boolean
    ''' <summary>
    ''' Field initializers run in the constructor. The runtime deserializer does not call
    ''' constructors, so a restored object gets PlayCalling only if it was in the saved data.
    ''' </summary>
    Public PlayCalling As New c_PlayCalling
    ''' <summary>
    ''' Fixed-bound field arrays are allocated per instance by the constructor. Avg_Stats has 13
    ''' slots, 0 to 12.
    ''' </summary>
    Public Avg_Stats(12) As Single
    Public KOR As Integer
    Public PR As Integer
    Public DefRCAdj As Integer
    Public YPP As Single
    Public id As Integer
    Public Year As String
    Public KOFCChance As Integer
    Public Name As String
    Public AKA As String
    Public sName As String
    Public Nickname As String
    Public Type As Integer '0=NFL, 1=AFL, 2=NT, 3=CT
    Public RunDef As Single
    Public PC As Single
    Public MLPD As Single
    Public LPD As Single
    Public Yds As String
    Public Intercept As Single
    Public Sack As Single
    Public OffFumb As Single
    Public DefFumb As Single
    Public OffFumbL As Single
    Public DefFumbL As Single
    Public Pen As Single
    Public AIOff As Boolean
    Public AIDef As Boolean
    Public Div As Integer
    Public Conf As Integer
    ''' <summary>
    ''' Bound 1 gives two colours in each of the three colour arrays.
    ''' </summary>
    Public FColour(1) As Long
    Public BColour(1) As Long
    Public HColour(1) As Long
    Public Stadium As Integer
    Public CGF As Single
    ''' <summary>
    ''' This has 21 slots, 0 to 20.
    ''' </summary>
    Public StartingQB(20) As Integer
    Public SingleRB As Boolean
    Public SingleWing As Boolean
    Public Wildcat As Boolean
    Public Seed As Integer
    Public DraftProfile As String
    Public Draft As Boolean
    Public RCAdj As Integer
    Public OffRun As Integer
    Public OffPR As Integer
    Public DefRun As Integer
    Public DefPC As Integer
    Public DefMPC As Integer
    Public DefLPC As Integer
    Public DefSack As Integer
    Public DefInt As Integer
    Public Game_OffRun As Integer
    Public Game_OffPR As Integer
    Public Game_DefRun As Integer
    Public Game_DefPC As Integer
    Public Game_DefMPC As Integer
    Public Game_DefLPC As Integer
    Public Game_DefSack As Integer
    Public Game_DefInt As Integer
    Public OAdjRush As Single
    Public OAdjPC As Single
    Public OAdjInt As Single
    Public OAdjSack As Single
    Public OAdjRZP As Single
    Public AllS_OffRun As Integer
    Public AllS_OffPR As Integer
    Public AllS_DefRun As Integer
    Public AllS_DefPC As Integer
    Public AllS_DefMPC As Integer
    Public AllS_DefLPC As Integer
    Public AllS_DefSack As Integer
    Public AllS_DefInt As Integer
    ''' <summary>
    ''' Weather has 10 slots and DefAdj has 9.
    ''' </summary>
    Public Weather(9) As Single
    Public DefAdj(8) As Single
    Public Y50 As Boolean
    ''' <summary>
    ''' All five coach arrays have bound 2, giving three entries each, so one index addresses the
    ''' same coach in every array.
    ''' </summary>
    Public CoachC(2) As String
    Public CoachS(2) As String
    Public CoachN(2) As String
    Public CoachIN(2) As Integer
    Public CoachOUT(2) As Integer
    Public Franchise As Integer
    Public SAGRat As Single
    Public SAGSOS As Single
    Public win As Integer
    Public Loss As Integer
    Public Tie As Integer

    Public FumbleAdj As Integer
    Public QBByQtr As Integer
    Public PlayAdj As Integer
    Public RPAdjNoNo As Integer
    Public Attendance As Integer
    ''' <summary>
    ''' StatsO and StatsD both have 91 slots, 0 to 90.
    ''' </summary>
    Public StatsO(90) As Single
    Public StatsD(90) As Single

    Public ManualInjuries As Boolean
End Class

'Class to deal with the conference definitions.
<System.Serializable()>
Public Class c_ConfDB
    Public Name As String
    Public sName As String
End Class

'Class to deal with the division definitions.
<System.Serializable()>
Public Class c_DivDB
    Public Name As String
    Public sName As String
    Public Conf As Integer
End Class

'Class to deal with the scoreline.
<System.Serializable()>
Public Class c_Scoreline
    Public Qtr As Integer
    Public Team As Integer
    Public QTime As Integer
    Public Desc As String
    Public Plays As Integer
    Public Yds As Integer
    Public DTime As Integer
    Public PT2 As Boolean
    ''' <summary>
    ''' This has two slots, indexes 0 and 1.
    ''' </summary>
    Public Score(1) As Integer
End Class

'Defines the MVP DB.
<System.Serializable()>
Public Class c_MVPDB
    Public SeasonO(2) As Integer 'ID, number
    Public SeasonD(2) As Integer 'ID, number
    Public SeasonST(2) As Integer 'ID, number
    Public SeasonPR(2) As Integer 'ID, number
    Public SeasonKR(2) As Integer 'ID, number
    Public SeasonK(2) As Integer 'ID, number
    Public SeasonOL(2) As Integer 'ID, number
    Public Game As Integer
End Class

<System.Serializable()>
Public Class c_PV
    Public Overall As Long
    Public QB As Long
    Public RB As Long
    Public WR As Long
    Public Kick As Long
    Public Punt As Long
    Public KR As Long
    Public PR As Long
    Public ODef As Long
    Public DDef As Long
End Class

'Class to deal with the UID database.
<System.Serializable()>
Public Class c_UIDDB
    Public Year As Integer
    Public sName As String
    Public cName As String
    Public Name As String
    Public Nickname As String
    Public Pos As String
    Public Team As String
    ''' <summary>
    ''' StatTeam and StatTeamID both have 6 slots, 0 to 5. StatConfID has 17 and Games has 21.
    ''' </summary>
    Public StatTeam(5) As Integer 'Team for the stats
    Public StatID As Integer
    Public StatTeamID(5) As Integer 'Team for the stats
    Public StatConfID(16) As Integer
    Public Games(20) As Integer
    Public MVP As New c_MVPDB
    Public DraftYear As Integer
    Public DVCross As Integer 'Decision per crosscheck. Stored so decision doesn't change each game
    ''' <summary>
    ''' The four cross arrays share bound 5, giving 6 slots each.
    ''' </summary>
    Public CrossDT(5) As Integer 'Determines whether crosscheck was for defense only for run or passing statline
    Public CrossDP(5) As Integer
    Public CrossOT(5) As Integer 'Determines whether crosscheck was for defense only for run or passing statline
    Public CrossOP(5) As Integer
    Public dName As String
End Class

'Class to deal with an individual championship team
<System.Serializable()>
Public Class c_BestGames
    Public Game As Integer
    Public id As Integer
    Public Total As Integer
End Class

'Class to deal with an individual offensive play.
<System.Serializable()>
Public Class c_BestPlays
    Public Yds As Integer
    Public Game As Integer
    Public Team As Integer
    Public QB As Integer
    Public PassLength As Integer
    Public Player As Integer
    Public TD As Boolean
End Class

<System.Serializable()>
Public Class c_ScheduleQB
    Public UID As Integer 'QB ID
    Public Att As Integer
    Public Cmp As Integer
    Public Yds As Integer
    Public TD As Integer
    Public Ints As Integer
End Class
<System.Serializable()>
Public Class c_ScheduleRB
    Public UID As Integer 'RB ID for the game. This should be in character 303 of the DB
    Public Att As Integer 'RB attempts
    Public Yds As Integer 'RB yards
    Public TD As Integer
End Class
<System.Serializable()>
Public Class c_ScheduleST
    Public UIDK As Integer 'K/Pts ID
    Public FGA As Integer
    Public FGM As Integer
    Public Pts As Integer
    Public UIDKR As Integer 'Kick ret ID
    Public AttKR As Integer
    Public YdsKR As Integer
    Public TDKR As Integer
    Public UIDPR As Integer 'Punt ret ID
    Public AttPR As Integer
    Public YdsPR As Integer
    Public TDPR As Integer
End Class
<System.Serializable()>
Public Class c_TGAS
    Public Safety As Integer 'Team had a safety
    Public fg As Integer
    Public TD As Integer 'Team scored a touchdown
    Public QB As Integer 'QB ID for the game. This should be in character 303 of the DB
    Public Def As Boolean
    Public Qtr As Integer
    Public Sec As Integer
End Class
<System.Serializable()>
Public Class c_ScheduleDef
    Public UIDS As Integer 'Sack ID
    Public Sacks As Integer
    Public YdsS As Integer
    Public UIDI As Integer 'Int ID
    Public Ints As Integer
    Public YdsI As Integer 'Int yards, because fraction yards can be eliminated by the computer
    Public TD As Integer 'For interceptions
    Public UIDT As Integer 'Tackle ID
    Public Tackles As Integer
    Public Assists As Integer
    Public Total As Integer
End Class

'Class to deal with the schedule database.
<System.Serializable()>
Public Class c_ScheduleDB
    ''' <summary>
    ''' The "" and 0 initializers apply only to objects built with New. Deserialized objects skip
    ''' the constructor and keep whatever was saved.
    ''' </summary>
    Public FieldFile As String = ""
    Public Attendance As Integer = 0
    ''' <summary>
    ''' This is an Integer, not a Boolean, so any value may be stored here.
    ''' </summary>
    Public SwapHA As Integer 'Swaps team A and B here in terms of home team
    Public id As Integer 'ID
    Public Week As Integer 'Week
    Public WeekDay As Integer 'Week in terms of days
    Public Day As Integer 'Day
    Public Month As Integer 'Month
    Public Year As Integer 'Year
    ''' <summary>
    ''' Bound 1 gives one slot for index 0 and one for index 1. The per-side arrays below use the
    ''' same bound.
    ''' </summary>
    Public t(1) As Integer 'Team ID
    Public Archived As Boolean
    Public OT As Boolean  'OT
    Public Qtrs As Integer
    Public WLT(1) As String
    Public TotScore As Integer
    Public MVP As Integer
    Public MVPTeam As Integer
    Public GAS As New c_TGAS
    Public MVPStats(25) As Integer
    ''' <summary>
    ''' Declaring QB(1) allocates two empty slots, not two c_ScheduleQB objects. Each element of QB,
    ''' RB, WR, Def and sT is Nothing until assigned, unlike GAS and Weather, which are created with
    ''' New.
    ''' </summary>
    Public QB(1) As c_ScheduleQB
    Public RB(1) As c_ScheduleRB
    Public WR(1) As c_ScheduleRB
    Public Def(1) As c_ScheduleDef
    Public sT(1) As c_ScheduleST
    Public SBQ(5, 1) As Integer 'Contains both superbowl jinx (SBJinx) [0 and 1] and Cover Jinx (CVJinx) [2 and 3] and Punt return jinx (5 and 6)
    Public Night As Boolean
    Public Neutral As Boolean
    Public Stadium As Integer
    Public StrictID As Integer
    Public NoConf As Boolean
    Public Name As String
    Public Weather As New c_Weather
    Public InProgress As Boolean
End Class

'Class to deal with the standings database.
<System.Serializable()>
Public Class c_StandingsDB
    Public id As Integer 'ID
    Public Team As Integer 'ID
    Public Games As Integer 'Games (to generate the rest)
    Public Conf As Integer 'Conf
    Public Div As Integer 'Div
    Public W As Integer
    Public L As Integer
    Public t As Integer
    Public Pct As Single
    Public PF As Long
    Public PA As Long
    Public HW As Integer
    Public HT As Integer
    Public HL As Integer
    Public RW As Integer
    Public RT As Integer
    Public RL As Integer
    ''' <summary>
    ''' CW, cl and CT have bound 2, giving three slots each.
    ''' </summary>
    Public CW(2) As Integer 'Conference won season
    Public cl(2) As Integer
    Public CT(2) As Integer
    Public dw As Integer
    Public DL As Integer
    Public DT As Integer
    Public Streak As Integer
    Public PFD As Integer
    Public PAD As Integer
    Public ConfOnly As Boolean
End Class

'Class to deal with the StadiumDB
<System.Serializable()>
Public Class c_StadiumDB
    Public Name As String
    Public City As String
    Public Capacity As Long
    Public Surface As Integer 'N16, AF:N9, C:N12
    Public Dome As Integer
    Public Weather As Integer
    Public Years As String
    Public Team As String
End Class

' Class to hold weather info for the game.
<System.Serializable()>
Public Class c_Weather
    Public Dome As Boolean
    Public WindS As Integer
    Public WindD As Integer
    Public WetToday As Boolean  'Whether it was wet during this game.
    Public Temp As Integer
    Public OutTemp As Integer
    Public Rain As Integer
    Public sNoW As Integer
    Public Cloud As Integer
End Class

'Class to deal with MVPs.
<System.Serializable()>
Public Class c_MVP
    ''' <summary>
    ''' These strings start as a single space rather than Nothing for objects made with New. A
    ''' deserialized c_MVP keeps its saved values instead.
    ''' </summary>
    Public Rushing As String = " "
    Public Receiving As String = " "
    Public Catches As String = " "
    Public PassRating As String = " "
    Public PassYards As String = " "
    Public OffTD As String = " "
    Public Kicking As String = " "
    Public OffInt As String = " "
    Public Intercept As String = " "
    Public Sack As String = " "
    Public Fumb As String = " "
    Public DefTD As String = " "
    Public STYards As String = " "
    Public STTD As String = " "
    Public PRet As String = " "
    Public KRet As String = " "
    Public win As Integer
    Public OffGoAhead As Integer
    Public DefGoAhead As Integer
    Public STGoAhead As Integer
    Public KGoAhead As Integer
    Public ThreeMinScore As Integer
    Public OffFumb As String = " "

    Public Deflections As String = " "
    Public Hurries As String = " "
    Public Stuffs As String = " "
    Public Tackles As String = " "
    Public FF As String = " "

    Public Lose7 As Integer
    Public Lose14 As Integer
    Public Lose21 As Integer
    Public DefLose As Integer
End Class

'Class to deal with a tiebreaker
<System.Serializable()>
Public Class c_TB
    Public id As Integer
    Public Pct As Single
    Public DivPct As Single
    Public HTHPct As Single
    Public HTHG As Integer
    Public SOSPct As Single
    Public ConfPct As Single
    Public NPConf As Integer 'No play in conference. If so give 1 point
    Public NPDiv As Integer 'No play in division. If so give 1 point
    Public NPTot As Integer 'No play in total teams. If so give 1 point
    Public NTDs As Integer
    Public WhichTB As Integer 'Indicates the type of tiebreaker that would win.
    ''' <summary>
    ''' W, t and L are Single here, while the matching counts in c_StandingsDB are Integer. Copying
    ''' from there into here widens the values, with no rounding.
    ''' </summary>
    Public W As Single
    Public t As Single
    Public L As Single
    Public Sorted As Boolean
    Public SOSW As Integer
    Public SOST As Integer
    Public SOSL As Integer
    Public Conf As Integer
    Public Div As Integer
    Public pos As Integer
    Public SOVW As Integer
    Public SOVT As Integer
    Public SOVL As Integer
    Public SOVPct As Single
    ''' <summary>
    ''' These are Integer, while PF and PA in c_StandingsDB are Long. Assigning from there narrows
    ''' the type and throws OverflowException above Integer.MaxValue.
    ''' </summary>
    Public PS As Integer 'Points scored
    Public PA As Integer 'Points allowed
    Public PSC As Integer 'Points scored
    Public PAC As Integer 'Points allowed
    Public CommonNP As Integer
End Class
