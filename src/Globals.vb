' Holds the program's shared state as module-level fields that any code in the project can read or
' replace without qualification. Fields with `New` or an initializer are created in declaration
' order when the module is first touched. Arrays declared with empty parentheses, such as
' `glTestPunt(,)`, stay Nothing until other code sizes them. The `ObservableCollection` fields
' raise change notifications that WPF bindings can follow, while the plain `Collection(Of T)`
' fields raise none. The final block builds HTML fragments from colour strings declared just above
' them.
Imports System.Windows.Threading
Imports System.Collections.ObjectModel
Imports System.Windows.Controls

'This is where all database classes will be handled.
Module Globals

    ''' <summary>
    ''' These unsized arrays are Nothing until a ReDim runs, so any indexing before that throws a
    ''' NullReferenceException rather than returning zero.
    ''' </summary>
    Public glTestPunt(,) As Integer
    Public glTestPuntNew(,) As Integer
    Public glTestPuntSuccess(,) As Integer
    Public glQuick As Boolean
    Public Imagine As Boolean
    ''' <summary>
    ''' With no `New`, this stays Nothing until something assigns it.
    ''' </summary>
    Public Dump As MiniDump

    ' Test tool to see AI decisions
    Public glTest As New c_Test

    ' Team Performances
    Public glCollPoll(,) As Single
    Public glPoll() As Integer
    Public glBestGames(,) As c_BestGames
    Public glBestTeams(,,) As c_BestGames
    Public glBestPlays(,) As c_BestPlays
    Public glWC() As c_TB
    Public glWCP(,) As c_TB
    Public glChamp() As c_TB
    Public glChampP(,) As c_TB
    Public glLS() As c_TB
    Public glLSM(,) As String
    Public glLSC() As c_TB
    Public glLSMC(,) As String
    Public glWCM(,) As String
    Public glChampM(,) As String
    Public glTStatsO(,) As Single
    Public glTStatsD(,) As Single
    Public glUserOpt As New c_UserOptions
    Public glSortCrit() As Single
    Public glSortNo() As Integer
    Public glStadiumSortC() As Integer
    Public glStadiumSortP() As Integer
    Public glCoachSortCrit() As Single
    Public glCoachSortNo() As Integer
    Public glSortQual() As Boolean
    Public glSortTeamCrit() As Single
    Public glSortTeamQual() As Boolean
    Public glSortTeamNo() As Integer
    Public glEncSortQual() As Boolean
    Public glEncSortCrit() As Single
    Public glEncSortNo() As Integer
    Public glEncStatSortQual() As Boolean
    Public glEncStatSortCrit() As Double
    Public glEncStatSortCritS() As String
    Public glEncStatSortNo() As Integer
    Public glEncCoachSortQual() As Boolean
    Public glEncCoachSortCrit() As Single
    Public glEncCoachSortNo() As Integer
    Public glEncHighSortCrit() As Single
    Public glEncHighSortNo() As Integer
    Public glEncFranchiseSort() As Integer
    Public glEncCoachSort() As Integer
    Public glOptions As New c_Options
    Public glSeasons As New Collection(Of c_Seasons)
    Public glGlobal As New c_Globals
    Public glSeasonCreation As New c_SeasonCreation
    Public glSeasonW As w_Season
    ''' <summary>
    ''' VB array bounds are upper indices, so this holds 1329 strings, numbered 0 through 1328.
    ''' </summary>
    Public glLFSchedule(1328) As String
    Public glDraft As New c_Draft
    Public glDraftOpt As New c_DraftOptions
    Public globjAppSentinel As New SEN10L2.Registration
    Public glRegister As New c_Register
    Public glRepSort As New Collection(Of Integer)
    Public glEncCoachRepSort As New Collection(Of Integer)
    Public glEncRepSort As New Collection(Of Integer)
    Public glProfile As New c_TeamProfile
    Public glEncFranchises As New Collection(Of c_EncFranchise)
    Public glEncTeams As New Collection(Of c_EncTeam)
    Public glEncPlayers As New Collection(Of c_EncPlayer)
    Public glEncCoaches As New Collection(Of c_EncCoach)
    Public glEncYear As New Collection(Of c_EncYear)
    Public glEncTeamStats As New Collection(Of c_EncTeamStats)
    Public glEncPlayerStats As New Collection(Of c_EncPlayerStats)
    Public glEncCoachStats As New Collection(Of c_EncCoachStats)
    Public glEnc As New c_Enc
    Public glEncStandings As New Collection(Of c_EncStandings)
    Public glEncGames As New Collection(Of c_EncGames) 'Gets the team leaders
    Public glEncGamesP As New Collection(Of c_EncGames) 'Get the games for the past 10
    Public glEncStandRepSort As New Collection(Of Integer)
    Public glEncReport As New c_Report
    Public glEncCoachReport As New c_Report
    Public glEncTeamStatsPO As New Collection(Of c_EncTeamStats)
    Public glEncPlayerStatsPO As New Collection(Of c_EncPlayerStats)
    Public glEncTeamHigh As New Collection(Of c_EncGameRec)
    Public glEncTeamHighPO As New Collection(Of c_EncGameRec)
    Public glEncTeamHighChamp As New Collection(Of c_EncGameRec)
    Public glEncIndHigh As New Collection(Of c_EncGameRec)
    Public glEncIndHighPO As New Collection(Of c_EncGameRec)
    Public glEncIndHighChamp As New Collection(Of c_EncGameRec)
    ''' <summary>
    ''' Each of the four title arrays spans indices 0 to 48 or 0 to 10. These ranges match the first
    ''' dimension of `glEncIndMin` and `glEncTeamMin` below, so one index can address a title and
    ''' its minimum row together.
    ''' </summary>
    Public glEncIndTitleMain(48) As String
    Public glEncIndTitleMenu(48) As String
    Public glEncTeamTitleMain(10) As String
    Public glEncTeamTitleMenu(10) As String
    ''' <summary>
    ''' This is 49 rows by 3 columns, indices (0..48, 0..2). The team version below is 11 by 3 and
    ''' holds Integers instead of Singles.
    ''' </summary>
    Public glEncIndMin(48, 2) As Single
    Public glEncTeamMin(10, 2) As Integer
    Public glFreeAgentsP As New Collection(Of c_PlayersDB)
    Public glFreeAgentsD As New Collection(Of c_PlayersDefDB)
    ''' <summary>
    ''' An `ObservableCollection(Of Border)` notifies bound WPF controls when elements are added or
    ''' removed, which a plain Collection would not do.
    ''' </summary>
    Public glScheduleNav As New ObservableCollection(Of Border)
    Public glSkin As New c_Skin
    Public glWeatherProfilesP As New ObservableCollection(Of c_WeatherProfile)
    Public glWeatherProfilesC As New ObservableCollection(Of c_WeatherProfile)
    Public glAIDef As New c_AIDef
    ''' <summary>
    ''' This array is sized 17 by 11 at declaration, so it exists with all zeros before any code
    ''' writes to it.
    ''' </summary>
    Public glDefNotes(16, 10) As Integer
    ''' <summary>
    ''' These `DispatcherTimer` instances are only constructed here. Their Tick handlers run on the
    ''' dispatcher thread, so they do nothing until an interval, a handler and Start are supplied.
    ''' </summary>
    Public gltmr_Signal As New DispatcherTimer
    Public gltmr_SATIntro As New DispatcherTimer
    Public gltmr_Animate As New DispatcherTimer
    Public gltmr_Splash As New DispatcherTimer
    Public gltmr_Internet As New DispatcherTimer

    'Database
    Public glScheduleNos As New Collection(Of Integer)
    Public glTeamDB As New Collection(Of c_TeamDB)
    Public glScheduleDB As New Collection(Of c_ScheduleDB)
    Public glUIDDB As New Collection(Of c_UIDDB)
    Public glConfDB As New Collection(Of c_ConfDB)
    Public glDivDB As New Collection(Of c_DivDB)
    Public glSeasonOpt As New c_SeasonOptionsDB
    Public glSeasonRules As New c_SeasonRulesDB
    Public glGlobalOpt As New c_GlobalOptionsDB
    Public glPlayersDB As New Collection(Of c_PlayersDB)
    Public glDefDB As New Collection(Of c_PlayersDefDB)
    Public glStandingsDB As New Collection(Of c_StandingsDB)
    Public glStandingsConfDB As New Collection(Of c_StandingsDB)
    Public glStadiumsPDB As New Collection(Of c_StadiumDB)
    Public glStadiumsCDB As New Collection(Of c_StadiumDB)
    Public glInjDB As New Collection(Of c_InjDB)
    Public glWeekDB As New Collection(Of c_Week)
    Public glRTS As New c_RTSDB

    ''' <summary>
    ''' This array holds 17 by 6 Integers, all zero at start.
    ''' </summary>
    Public glQBMatrix(16, 5) As Integer
    Public glGame As New Collection(Of c_Game)
    Public glGA As New Collection(Of c_GA)
    Public glMVP As New c_MVP
    Public glInternet As New c_Internet
    Public glTables As New c_Tables
    Public glTiming As New c_Timing
    Public glCommD As New Collection(Of c_CommD)
    Public glCommH As New Collection(Of c_CommH)
    Public glLUD As New c_LUD
    ''' <summary>
    ''' `glAnimP` and `glAnimPos` share the shape (0..11, 0..1), which gives 12 slots by 2. The
    ''' Border array starts with every slot set to Nothing.
    ''' </summary>
    Public glAnimP(11, 1) As Border 'Animations for the play locations
    Public glAnimPos(11, 1) As String 'Animation positions relative to movement
    ''' <summary>
    ''' These four arrays each have 21 slots, indices 0 to 20. The name arrays and the tie-count
    ''' arrays share that range.
    ''' </summary>
    Public glTBDivN(20) As String
    Public glTBWCN(20) As String
    Public glTBDiv(20) As Integer 'Ties for division
    Public glTBWC(20) As Integer 'Ties for the wildcard
    Public glPStats As New ObservableCollection(Of c_Stats1_COL)
    Public glRep As New ObservableCollection(Of c_Rep)
    Public glRepCoach As New ObservableCollection(Of c_Rep)
    Public glRepSSP As New ObservableCollection(Of c_Rep)
    Public glRepReal As New ObservableCollection(Of c_Rep)
    Public glRepTO As New ObservableCollection(Of c_Rep)
    Public glRepTD As New ObservableCollection(Of c_Rep)
    Public glRepTOReal As New ObservableCollection(Of c_Rep)
    Public glRepTDReal As New ObservableCollection(Of c_Rep)
    Public glReport As New c_Report
    Public glReportCoach As New c_Report
    ''' <summary>
    ''' This holds 50 strings, indices 0 to 49, all Nothing at start.
    ''' </summary>
    Public glTables_Weather(49) As String
    ''' <summary>
    ''' `Chr(34)` wraps the hex colour in double quotes, which yields "#0d2530" with the quotes
    ''' included. The value can then be pasted straight into an HTML attribute.
    ''' </summary>
    Public glBlue As String = Chr(34) & "#0d2530" & Chr(34)
    Public glWhite As String = Chr(34) & "#ece9bb" & Chr(34)
    Public glGrey As String = Chr(34) & "#bebebe" & Chr(34)
    ''' <summary>
    ''' The value here is &lt;tr BGCOLOR="#0d2530"&gt;. Module fields initialize in textual order,
    ''' so `glBlue` and `glGrey` must stay above these lines. If either moved below, the
    ''' concatenation would read an unset String, and the attribute would come out empty.
    ''' </summary>
    Public glTRBlue As String = "<tr BGCOLOR=" & glBlue & ">"
    Public glTRGrey As String = "<tr BGCOLOR=" & glGrey & ">"
    ''' <summary>
    ''' The value here is &lt;Font color="#ece9bb"&gt;, built from `glWhite` declared earlier.
    ''' </summary>
    Public glFontW As String = "<Font color=" & glWhite & ">"
    ''' <summary>
    ''' `glBlack` is quoted the same way as the other colours, but no fragment in this module uses
    ''' it.
    ''' </summary>
    Public glBlack As String = Chr(34) & "#000000" & Chr(34)
End Module
