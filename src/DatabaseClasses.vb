' Declares the serializable data classes that hold a draft's state, franchise, player, coach, team
' and game records, per-season statistics, network session state, and season rule and option
' settings; none of them has logic beyond field storage and pass-through properties. Data is
' linked by composition, not by calls: c_Draft owns a c_DraftAISort and a collection of c_DraftAI,
' c_EncFranchise owns collections of c_EncTR and c_EncTRP, c_EncPlayer owns collections of
' c_EncGameLog, and c_InternetHeader owns a c_Weather. Every class except c_InternetHeader carries
' the Serializable attribute, so a runtime formatter can write a whole object graph, private
' backing fields included, in one pass. No call order is needed. The field initializers, such as
' empty strings, preallocated arrays and the few options that start True, take effect only when an
' instance is built with New; a formatter that restores an object does not run constructors or
' initializers.
Imports System.Collections.ObjectModel

''' <summary>
''' Each field is a two-dimensional Integer array declared without bounds, so it stays Nothing until
''' other code sizes it with ReDim. Indexing one before then throws NullReferenceException, and an
''' unsized array is written as a null reference when the object is serialized.
''' </summary>
<Serializable()> Public Class c_DraftAISort
    Public QB(,) As Integer
    Public RB(,) As Integer
    Public BB(,) As Integer
    Public TE(,) As Integer
    Public WR(,) As Integer
    Public K(,) As Integer
    Public P(,) As Integer
    Public KR(,) As Integer
    Public PR(,) As Integer
    Public C(,) As Integer
    Public G(,) As Integer
    Public T(,) As Integer
    Public OL(,) As Integer
    Public DE(,) As Integer
    Public DT(,) As Integer
    Public DL(,) As Integer
    Public LB(,) As Integer
    Public CB(,) As Integer
    Public S(,) As Integer
    Public DB(,) As Integer
End Class
''' <summary>
''' Holds one draft's settings and progress in public fields that callers read and write directly;
''' nothing here checks that Round, Pick or SelectedStarter stay within the sizes of the arrays or
''' collections below.
''' </summary>
<Serializable()> Public Class c_Draft
    Public BackupQB As Boolean
    Public FYPV As Boolean
    ''' <summary>
    ''' The explicit False and 0 on PastSetup and SelectedStarter equal the language defaults, so
    ''' fields without an initializer, such as Started or Over, begin with the same values.
    ''' </summary>
    Public PastSetup As Boolean = False
    ''' <summary>
    ''' Created along with each c_Draft, so AISort itself is never Nothing on a new instance,
    ''' although its arrays are.
    ''' </summary>
    Public AISort As New c_DraftAISort
    Public SelectedStarter As Integer = 0
    Public Supplemental As Boolean
    Public SingleTeam As Boolean
    Public Over As Boolean
    ''' <summary>
    ''' VB array bounds are inclusive upper indexes: Starter(20), Players(20) and PlayersStart(20)
    ''' each hold 21 Integers, indexes 0 through 20, all starting at 0.
    ''' </summary>
    Public Starter(20) As Integer
    ''' <summary>
    ''' Collection(Of T) comes from the System.Collections.ObjectModel import and is zero-based,
    ''' unlike the one-based Microsoft.VisualBasic.Collection. Order and StoreOrder both start
    ''' empty, and this type accepts duplicate values.
    ''' </summary>
    Public Order As New Collection(Of Integer)
    Public StoreOrder As New Collection(Of Integer)
    Public Round As Integer
    Public Pick As Integer
    Public Type As Integer
    Public Games As Integer
    Public Started As Boolean
    Public LastPicked As Integer
    Public LinePick As Integer
    Public SinglePlayer As Integer
    Public Players(20) As Integer
    Public PlayersStart(20) As Integer
    ''' <summary>
    ''' Starts empty. Each c_DraftAI created with New gets its own Players table, so two entries
    ''' share an array only if a caller assigns the same array to both.
    ''' </summary>
    Public Teams As New Collection(Of c_DraftAI)
    Public PoolName As String
    Public Skipped As Integer
    Public MaxRounds As Integer
    Public DelayAI As Integer
    Public PVTgt As Integer
End Class
''' <summary>
''' Players(20, 3) is a 21 by 4 table of 84 Integers, with the first index running 0 to 20 and the
''' second 0 to 3; AI and PV start False and 0.
''' </summary>
<Serializable()> Public Class c_DraftAI
    Public AI As Boolean
    Public Players(20, 3) As Integer
    Public PV As Integer
End Class
<Serializable()> Public Class c_EncFranchise
    Public Name As String = ""
    Public Nickname As String = ""
    Public AKA As String = ""
    ''' <summary>
    ''' StatsID and StatsIDPO are Single, which stores whole numbers exactly only up to 16,777,216;
    ''' assigning 16,777,217 stores 16,777,216.
    ''' </summary>
    Public StatsID As Single = 0
    Public StatsIDPO As Single = 0
    Public StatsY As String = ""
    Public StatsYPO As String = ""
    ''' <summary>
    ''' The three Long colour fields start at 0. Unlike the name strings above, LogoName has no
    ''' initializer and is Nothing on a new instance, so string operations on it need a Nothing
    ''' check.
    ''' </summary>
    Public BColour As Long
    Public FColour As Long
    Public HColour As Long
    Public LogoName As String
    ''' <summary>
    ''' TopGames(3, 1) and TopGamesPO(3, 1) are 4 by 2 tables of Long with eight values each; the
    ''' first index runs 0 to 3 and the second 0 to 1.
    ''' </summary>
    Public TopGames(3, 1) As Long
    Public GameLog As New Collection(Of Long)
    Public TopGamesPO(3, 1) As Long
    Public GameLogPO As New Collection(Of Long)
    ''' <summary>
    ''' Each of the nine record collections is created empty with the franchise. c_EncTR entries
    ''' carry paired H and L fields, while c_EncTRP entries carry one set plus PID and TIDH.
    ''' </summary>
    Public GameRecOff As New Collection(Of c_EncTR)
    Public GameRecOffPO As New Collection(Of c_EncTR)
    Public GameRecDef As New Collection(Of c_EncTR)
    Public GameRecDefPO As New Collection(Of c_EncTR)
    Public GameRecOffChamp As New Collection(Of c_EncTR)
    Public GameRecDefChamp As New Collection(Of c_EncTR)
    Public GameRecInd As New Collection(Of c_EncTRP)
    Public GameRecIndPO As New Collection(Of c_EncTRP)
    Public GameRecIndChamp As New Collection(Of c_EncTRP)
End Class
<Serializable()> Public Class c_EncHighSort
    Public TeamFor As Integer
    ''' <summary>
    ''' TeamAgainst is Long while TeamFor and Showing are Integer. Copying TeamAgainst into an
    ''' Integer is a narrowing conversion that throws OverflowException for values above
    ''' 2,147,483,647.
    ''' </summary>
    Public TeamAgainst As Long
    Public Showing As Integer
End Class
''' <summary>
''' Mirrors the H half of c_EncTR and adds PID and TIDH; it has one Tie field where c_EncTR has TieH
''' and TieL.
''' </summary>
<Serializable()> Public Class c_EncTRP
    Public RecordH As Single = 0
    Public PID As Long
    Public YearH As Integer
    Public GameH As Integer
    Public FIDH As Integer
    Public TIDH As Integer
    Public OppH As Integer
    Public Tie As Integer
End Class
''' <summary>
''' Pairs an H set and an L set of fields (record value, year, game, FID, opponent, tie) in one
''' object. RecordL starts at 99999 while RecordH starts at 0, so a new instance has its L value far
''' above its H value until both are assigned.
''' </summary>
<Serializable()> Public Class c_EncTR
    Public RecordH As Single = 0
    Public RecordL As Single = 99999
    Public YearH As Integer
    Public GameH As Integer
    Public FIDH As Integer
    Public YearL As Integer
    Public GameL As Integer
    Public FIDL As Integer
    Public OppH As Integer
    Public OppL As Integer
    Public TieH As Integer
    Public TieL As Integer
End Class

''' <summary>
''' All twelve fields are Integers without initializers, so a new instance is all zeros.
''' </summary>
<Serializable()> Public Class c_EncComebacks
    Public Year As Integer
    Public Game As Integer
    Public Deficit As Integer
    Public Quarter As Integer
    Public Time As Integer
    Public Win As Integer
    Public Lose As Integer
    Public WinF As Integer
    Public LoseF As Integer
    Public WinS As Integer
    Public LoseS As Integer
    Public Home As Integer
End Class

<Serializable()> Public Class c_EncGameRec
    Public Year As Integer
    Public Game As Integer
    Public Player As Long
    Public Team As Long
    ''' <summary>
    ''' Stats(10) gives each record 11 Single values, indexes 0 through 10; Player and Team are
    ''' Long, unlike the Integer ForT and AgainstT.
    ''' </summary>
    Public Stats(10) As Single
    Public id As Integer
    Public SortNo As Integer

    Public ForT As Integer
    Public AgainstT As Integer

End Class

''' <summary>
''' Every field has an explicit initializer, so a new entry has gID, Year and Team at 0 and StatS as
''' an empty string rather than Nothing.
''' </summary>
<Serializable()> Public Class c_EncGameLog
    Public gID As Integer = 0
    Public Year As Integer = 0
    Public Team As Integer = 0
    Public StatS As String = ""
End Class

<Serializable()> Public Class c_EncPlayer
    Public cName As String = ""
    Public sName As String = ""
    ''' <summary>
    ''' The year fields are Strings, not Integers, so comparing or sorting them compares text: "999"
    ''' sorts after "1000" because '9' is greater than '1'.
    ''' </summary>
    Public Year As String = ""
    Public LastYear As String = ""
    Public YearStart As String = ""
    Public YearEnd As String = ""
    ''' <summary>
    ''' Here StatsID and StatsIDPO are collections of Long, whereas c_EncFranchise and c_EncTeam
    ''' each store a single StatsID as a Single.
    ''' </summary>
    Public StatsID As New Collection(Of Long)
    Public StatsIDPO As New Collection(Of Long)
    Public GameLog As New Collection(Of c_EncGameLog)
    Public GameLogPO As New Collection(Of c_EncGameLog)
    Public GameLogChamp As New Collection(Of c_EncGameLog)
End Class

''' <summary>
''' TopGames has the same 4 by 2 Long shape as in c_EncFranchise, but a coach keeps only one StatsID
''' collection and one GameLog, with no PO counterparts.
''' </summary>
<Serializable()> Public Class c_EncCoach
    Public cName As String = ""
    Public sName As String = ""
    Public TopGames(3, 1) As Long
    Public StatsID As New Collection(Of Long)
    Public GameLog As New Collection(Of Long)
End Class

<Serializable()> Public Class c_EncYear
    Public Name As String = ""
    Public Year As Integer = 0
    Public ChampT As Integer
    ''' <summary>
    ''' ChampName has no initializer and starts as Nothing, unlike Name, which starts as an empty
    ''' string; PlayoffImported starts False.
    ''' </summary>
    Public ChampName As String
    Public PlayoffImported As Boolean
End Class

<Serializable()> Public Class c_EncTeam
    Public Name As String = ""
    Public Nickname As String = ""
    Public AKA As String = ""
    Public SName As String = ""
    Public Franchise As Integer = 0
    ''' <summary>
    ''' StatsID is again a Single, with the same exact-integer limit of 16,777,216 noted for
    ''' c_EncFranchise.
    ''' </summary>
    Public StatsID As Single = 0
    Public StatsY As String = ""
    Public Year As Integer
End Class
''' <summary>
''' Data(20) holds 21 Singles, Players(3, 2) and PlayersPO(3, 2) hold 12 each as 4 by 3 tables,
''' PORecord(1) holds 2 Integers and PlayoffPos(3) holds 4. The fields from FID through ChampID also
''' appear in c_EncCoachStats with the same types and sizes, but nothing links the two classes, so
''' each layout must be changed separately.
''' </summary>
<Serializable()> Public Class c_EncStandings
    Public FID As Integer = 0
    Public TID As Integer = 0
    Public Opp As Integer = 0
    Public Year As Integer = 0
    Public Data(20) As Single
    Public Players(3, 2) As Single
    Public PlayersPO(3, 2) As Single
    Public CoachID As Long
    Public CoachG As Integer
    Public PORecord(1) As Integer
    Public PlayoffPos(3) As Integer
    Public POString As String = ""
    Public ConfString As String = ""
    Public DivString As String = ""
    Public ChampionshipGame As String = ""
    Public ChampID As Integer
End Class
''' <summary>
''' Teams, Score and Coach are two-slot arrays indexed 0 and 1; iDate(3) holds four Integers, and
''' SBQ(5, 1) is a 6 by 2 table of twelve Integers.
''' </summary>
<Serializable()> Public Class c_EncGames
    Public Teams(1) As Integer
    Public Score(1) As Integer
    Public Coach(1) As Long
    Public OT As Boolean
    Public Stadium As Integer = 0
    Public Year As Integer
    Public iDate(3) As Integer
    Public GameID As Integer = 0
    Public Neutral As Boolean = False
    Public Name As String = ""
    Public SBQ(5, 1) As Integer
End Class
''' <summary>
''' Mixes public fields with three properties over private Single fields. The properties add no
''' checks, so any value, including 0 or a negative, is stored as given, and each starts at 0 until
''' set.
''' </summary>
<Serializable()> Public Class c_Enc
    Public Franchise As Boolean = False
    Public FranchiseFile As String = ""
    Public Playoff As Boolean = False
    Public ByYear As Boolean = False
    Public ShowRealStats As Boolean
    ''' <summary>
    ''' Dim at class level declares a Private field, so outside this class m_IncreaseM is reachable
    ''' only through IncreaseM; a field-based formatter writes the private m_ names, not the
    ''' property names.
    ''' </summary>
    Dim m_IncreaseM As Single
    Public Property IncreaseM() As Single
        Get
            Return m_IncreaseM
        End Get
        Set(ByVal Value As Single)
            m_IncreaseM = Value
        End Set
    End Property
    Dim m_CareerModifier As Single
    Public Property CareerModifier() As Single
        Get
            Return m_CareerModifier
        End Get
        Set(ByVal Value As Single)
            m_CareerModifier = Value
        End Set
    End Property
    Dim m_TeamModifier As Single
    Public Property TeamModifier() As Single
        Get
            Return m_TeamModifier
        End Get
        Set(ByVal Value As Single)
            m_TeamModifier = Value
        End Set
    End Property
End Class
''' <summary>
''' DataO and DataD hold 181 Singles each, indexes 0 to 180, while RealStatsO and RealStatsD hold 91
''' each, so an index above 90 that is valid for DataO is out of range for RealStatsO.
''' </summary>
<Serializable()> Public Class c_EncTeamStats
    Public DataO(180) As Single
    Public DataD(180) As Single
    Public Year As Integer = 0
    Public Team As Integer = 0
    Public Franchise As Integer = 0
    Public RealStatsO(90) As Single
    Public RealStatsD(90) As Single
End Class
''' <summary>
''' Data(114) holds 115 Singles and RealStats(70) holds 71. ID has no initializer but still starts
''' at 0, like the fields that have one.
''' </summary>
<Serializable()> Public Class c_EncPlayerStats
    Public Data(114) As Single
    Public ID As Integer
    Public Year As Integer = 0
    Public Team As Integer = 0
    Public Franchise As Integer = 0
    Public RealStats(70) As Single
End Class
''' <summary>
''' Data(20) holds 21 Singles; the remaining fields match the same-named fields of c_EncStandings in
''' type and array size.
''' </summary>
<Serializable()> Public Class c_EncCoachStats
    Public Data(20) As Single
    Public CID As Integer
    Public FID As Integer = 0
    Public TID As Integer = 0
    Public Opp As Integer = 0
    Public Year As Integer = 0
    Public PORecord(1) As Integer
    Public PlayoffPos(3) As Integer
    Public POString As String = ""
    Public ConfString As String = ""
    Public DivString As String = ""
    Public ChampionshipGame As String = ""
    Public ChampID As Integer
End Class
''' <summary>
''' Every String field here lacks an initializer and starts as Nothing, the Integer fields start at
''' 0, and the Booleans start False.
''' </summary>
<Serializable()> Public Class c_Internet
    Public bSave As Boolean
    Public Message As String
    Public ClientConnects As Boolean
    Public LastSendOff As Boolean
    Public EPNo As Integer
    Public Port As Integer
    ''' <summary>
    ''' EP starts as an empty zero-based collection of Net.IPEndPoint, and EPNo is a separate
    ''' Integer that nothing here ties to EP's count.
    ''' </summary>
    Public EP As New Collection(Of Net.IPEndPoint)
    Public IPAddress As String
    Public AmIClient As Boolean
    Public AmIServer As Boolean
    Public GameString As String
    Public Connected As Boolean
    Public WaitingFor As Integer
    Public ClientTeam As Integer
    Public ServerTeam As Integer
    Public PlayBlock As Boolean
    Public ClientcName As String
    Public ClientsName As String
    Public ServercName As String
    Public ServersName As String
    Public ServerHuddle As Boolean
    Public ClientHuddle As Boolean
    Public NoUpdate As Boolean
    Public Penalty As Integer
    ''' <summary>
    ''' Random1 and Random2 are declared without bounds and stay Nothing until sized; RandomNo1 and
    ''' RandomNo2 are separate Integers that nothing here ties to those arrays' lengths.
    ''' </summary>
    Public Random1() As Long
    Public RandomNo1 As Integer
    Public Random2() As Long
    Public RandomNo2 As Integer
    Public InHuddle As Boolean
    Public ClientClockwatch As Integer
    Public ServerClockwatch As Integer
    Public NeedClockwatch As Boolean
    Public CWDecision As Integer
    Public Offense As String
    Public Chat As String
    Public KickoffTry As Boolean
    Public ProcessingMessage As Boolean
    Public Punt As Boolean
End Class
''' <summary>
''' cName(1) and sName(1) each hold two strings, indexes 0 and 1, and both are Nothing on a new
''' instance.
''' </summary>
<Serializable()> Public Class c_GameInternet
    Public Internet As Boolean
    Public cName(1) As String
    Public sName(1) As String
End Class
''' <summary>
''' The only class here without the Serializable attribute, so formatters that require it throw
''' SerializationException when asked to write it or a graph that contains it. Its Weather field is
''' a c_Weather object created with each header.
''' </summary>
Public Class c_InternetHeader
    Public ClientTeam As Integer
    Public bSave As Boolean
    Public Year As String
    Public GameID As Integer
    Public Exhibition As Boolean
    Public College As Boolean
    Public Weather As New c_Weather
End Class

''' <summary>
''' Every member is a property over a private field, with no validation. Boolean fields start False
''' and Integer ones 0, so a new instance has every switch off and every numeric setting zero. A
''' field-based formatter writes the private m_ names, so renaming a backing field changes what
''' stored data must contain even if the property name stays the same.
''' </summary>
<Serializable()> Public Class c_SeasonRulesDB
    Dim m_FGYL As Integer
    Public Property FGYL() As Integer
        Get
            Return m_FGYL
        End Get
        Set(ByVal Value As Integer)
            m_FGYL = Value
        End Set
    End Property
    Dim m_GPBack As Boolean
    Public Property GPBack() As Boolean
        Get
            Return m_GPBack
        End Get
        Set(ByVal Value As Boolean)
            m_GPBack = Value
        End Set
    End Property
    Dim m_KOYL As Integer
    Public Property KOYL() As Integer
        Get
            Return m_KOYL
        End Get
        Set(ByVal Value As Integer)
            m_KOYL = Value
        End Set
    End Property
    Dim m_OT As Boolean
    Public Property OT() As Boolean
        Get
            Return m_OT
        End Get
        Set(ByVal Value As Boolean)
            m_OT = Value
        End Set
    End Property
    Dim m_TimeStopNo As Boolean
    Public Property TimeStopNo() As Boolean
        Get
            Return m_TimeStopNo
        End Get
        Set(ByVal Value As Boolean)
            m_TimeStopNo = Value
        End Set
    End Property
    Dim m_PT2 As Boolean
    Public Property PT2() As Boolean
        Get
            Return m_PT2
        End Get
        Set(ByVal Value As Boolean)
            m_PT2 = Value
        End Set
    End Property
    Dim m_SlowTime As Integer
    Public Property SlowTime() As Integer
        Get
            Return m_SlowTime
        End Get
        Set(ByVal Value As Integer)
            m_SlowTime = Value
        End Set
    End Property
    Dim m_PenCheck As Integer
    Public Property PenCheck() As Integer
        Get
            Return m_PenCheck
        End Get
        Set(ByVal Value As Integer)
            m_PenCheck = Value
        End Set
    End Property
    Dim m_Holding10 As Boolean
    Public Property Holding10() As Boolean
        Get
            Return m_Holding10
        End Get
        Set(ByVal Value As Boolean)
            m_Holding10 = Value
        End Set
    End Property
    Dim m_Spike As Boolean
    Public Property Spike() As Boolean
        Get
            Return m_Spike
        End Get
        Set(ByVal Value As Boolean)
            m_Spike = Value
        End Set
    End Property
    Dim m_Facemask15 As Boolean
    Public Property Facemask15() As Boolean
        Get
            Return m_Facemask15
        End Get
        Set(ByVal Value As Boolean)
            m_Facemask15 = Value
        End Set
    End Property
    Dim m_Kneel As Boolean
    Public Property Kneel() As Boolean
        Get
            Return m_Kneel
        End Get
        Set(ByVal Value As Boolean)
            m_Kneel = Value
        End Set
    End Property
    Dim m_Facemask1 As Boolean
    Public Property Facemask1() As Boolean
        Get
            Return m_Facemask1
        End Get
        Set(ByVal Value As Boolean)
            m_Facemask1 = Value
        End Set
    End Property
    Dim m_RunningK1 As Boolean
    Public Property RunningK1() As Boolean
        Get
            Return m_RunningK1
        End Get
        Set(ByVal Value As Boolean)
            m_RunningK1 = Value
        End Set
    End Property
    Dim m_XPTD As Boolean
    Public Property XPTD() As Boolean
        Get
            Return m_XPTD
        End Get
        Set(ByVal Value As Boolean)
            m_XPTD = Value
        End Set
    End Property
    Dim m_LateralRet As Boolean
    Public Property LateralRet() As Boolean
        Get
            Return m_LateralRet
        End Get
        Set(ByVal Value As Boolean)
            m_LateralRet = Value
        End Set
    End Property
    Dim m_PI15 As Boolean
    Public Property PI15() As Boolean
        Get
            Return m_PI15
        End Get
        Set(ByVal Value As Boolean)
            m_PI15 = Value
        End Set
    End Property
    Dim m_FumbleRet As Integer
    Public Property FumbleRet() As Integer
        Get
            Return m_FumbleRet
        End Get
        Set(ByVal Value As Integer)
            m_FumbleRet = Value
        End Set
    End Property
    Dim m_ClockD1 As Boolean
    Public Property ClockD1() As Boolean
        Get
            Return m_ClockD1
        End Get
        Set(ByVal Value As Boolean)
            m_ClockD1 = Value
        End Set
    End Property
    Dim m_ClockD1M2 As Boolean
    Public Property ClockD1M2() As Boolean
        Get
            Return m_ClockD1M2
        End Get
        Set(ByVal Value As Boolean)
            m_ClockD1M2 = Value
        End Set
    End Property
    Dim m_ClockPen As Boolean
    Public Property ClockPen() As Boolean
        Get
            Return m_ClockPen
        End Get
        Set(ByVal Value As Boolean)
            m_ClockPen = Value
        End Set
    End Property
    Dim m_HoldingLOS As Boolean
    Public Property HoldingLOS() As Boolean
        Get
            Return m_HoldingLOS
        End Get
        Set(ByVal Value As Boolean)
            m_HoldingLOS = Value
        End Set
    End Property
    Dim m_RoughingD1 As Boolean
    Public Property RoughingD1() As Boolean
        Get
            Return m_RoughingD1
        End Get
        Set(ByVal Value As Boolean)
            m_RoughingD1 = Value
        End Set
    End Property
    Dim m_IG5Yards As Boolean
    Public Property IG5Yards() As Boolean
        Get
            Return m_IG5Yards
        End Get
        Set(ByVal Value As Boolean)
            m_IG5Yards = Value
        End Set
    End Property
    Dim m_FS10 As Boolean
    Public Property FS10() As Boolean
        Get
            Return m_FS10
        End Get
        Set(ByVal Value As Boolean)
            m_FS10 = Value
        End Set
    End Property
    Dim m_KOPen As Boolean
    Public Property KOPen() As Boolean
        Get
            Return m_KOPen
        End Get
        Set(ByVal Value As Boolean)
            m_KOPen = Value
        End Set
    End Property
    Dim m_Time06 As Boolean
    Public Property Time06() As Boolean
        Get
            Return m_Time06
        End Get
        Set(ByVal Value As Boolean)
            m_Time06 = Value
        End Set
    End Property
    Dim m_KOOBRule As Integer
    Public Property KOOBRule() As Integer
        Get
            Return m_KOOBRule
        End Get
        Set(ByVal Value As Integer)
            m_KOOBRule = Value
        End Set
    End Property
    Dim m_Defer As Boolean
    Public Property Defer() As Boolean
        Get
            Return m_Defer
        End Get
        Set(ByVal Value As Boolean)
            m_Defer = Value
        End Set
    End Property
    Dim m_TimeStopNoC As Boolean
    Public Property TimeStopNoC() As Boolean
        Get
            Return m_TimeStopNoC
        End Get
        Set(ByVal Value As Boolean)
            m_TimeStopNoC = Value
        End Set
    End Property
    Dim m_IncTo20 As Boolean
    Public Property IncTo20() As Boolean
        Get
            Return m_IncTo20
        End Get
        Set(ByVal Value As Boolean)
            m_IncTo20 = Value
        End Set
    End Property
    Dim m_NFLE As Boolean
    Public Property NFLE() As Boolean
        Get
            Return m_NFLE
        End Get
        Set(ByVal Value As Boolean)
            m_NFLE = Value
        End Set
    End Property
    Dim m_OT2010 As Boolean
    Public Property OT2010() As Boolean
        Get
            Return m_OT2010
        End Get
        Set(ByVal Value As Boolean)
            m_OT2010 = Value
        End Set
    End Property
    Dim m_OT2022 As Boolean
    Public Property OT2022() As Boolean
        Get
            Return m_OT2022
        End Get
        Set(ByVal Value As Boolean)
            m_OT2022 = Value
        End Set
    End Property
    Dim m_XPKO As Boolean
    Public Property XPKO() As Boolean
        Get
            Return m_XPKO
        End Get
        Set(ByVal Value As Boolean)
            m_XPKO = Value
        End Set
    End Property
    Dim m_BaseYear As Integer
    Public Property BaseYear() As Integer
        Get
            Return m_BaseYear
        End Get
        Set(ByVal value As Integer)
            m_BaseYear = value
        End Set
    End Property
    Dim m_TB25 As Boolean
    Public Property TB25() As Boolean
        Get
            Return m_TB25
        End Get
        Set(ByVal value As Boolean)
            m_TB25 = value
        End Set
    End Property
    Dim m_TB35 As Boolean
    Public Property TB35() As Boolean
        Get
            Return m_TB35
        End Get
        Set(ByVal value As Boolean)
            m_TB35 = value
        End Set
    End Property
    Dim m_FCKO As Boolean
    Public Property FCKO() As Boolean
        Get
            Return m_FCKO
        End Get
        Set(ByVal value As Boolean)
            m_FCKO = value
        End Set
    End Property
    Dim m_KO2024 As Boolean
    Public Property KO2024() As Boolean
        Get
            Return m_KO2024
        End Get
        Set(ByVal value As Boolean)
            m_KO2024 = value
        End Set
    End Property
    Dim m_OSK2018 As Boolean
    Public Property OSK2018() As Boolean
        Get
            Return m_OSK2018
        End Get
        Set(ByVal value As Boolean)
            m_OSK2018 = value
        End Set
    End Property
    ''' <summary>
    ''' The explicit False on this field and the next three backing fields equals the Boolean
    ''' default and changes nothing on construction.
    ''' </summary>
    Dim m_OTC2021 As Boolean = False
    Public Property OTC2021() As Boolean
        Get
            Return m_OTC2021
        End Get
        Set(ByVal value As Boolean)
            m_OTC2021 = value
        End Set
    End Property
    Dim m_OTC2019 As Boolean = False
    Public Property OTC2019() As Boolean
        Get
            Return m_OTC2019
        End Get
        Set(ByVal value As Boolean)
            m_OTC2019 = value
        End Set
    End Property
    Dim m_2015FGLine As Boolean = False
    ''' <summary>
    ''' The backing field is m_2015FGLine, not a name matching Pat2015, so anything that refers to
    ''' the stored field by name must use m_2015FGLine.
    ''' </summary>
    Public Property Pat2015() As Boolean
        Get
            Return m_2015FGLine
        End Get
        Set(ByVal value As Boolean)
            m_2015FGLine = value
        End Set
    End Property
    Dim m_OT10 As Boolean = False
    Public Property OT10() As Boolean
        Get
            Return m_OT10
        End Get
        Set(ByVal value As Boolean)
            m_OT10 = value
        End Set
    End Property
End Class

<Serializable()> Public Class c_SeasonOptionsDB
    Dim m_OptionPlay As Boolean
    Public Property OptionPlay() As Boolean
        Get
            Return m_OptionPlay
        End Get
        Set(ByVal Value As Boolean)
            m_OptionPlay = Value
        End Set
    End Property
    Dim m_Exhibition As Boolean
    Public Property Exhibition() As Boolean
        Get
            Return m_Exhibition
        End Get
        Set(ByVal Value As Boolean)
            m_Exhibition = Value
        End Set
    End Property
    Dim m_Fumb_Base As Integer
    Public Property Fumb_Base() As Integer
        Get
            Return m_Fumb_Base
        End Get
        Set(ByVal Value As Integer)
            m_Fumb_Base = Value
        End Set
    End Property
    Dim m_PVGames As Integer
    Public Property PVGames() As Integer
        Get
            Return m_PVGames
        End Get
        Set(ByVal Value As Integer)
            m_PVGames = Value
        End Set
    End Property
    Dim m_DraftRP As Boolean
    Public Property DraftRP() As Boolean
        Get
            Return m_DraftRP
        End Get
        Set(ByVal Value As Boolean)
            m_DraftRP = Value
        End Set
    End Property
    Dim m_SOS As Boolean
    Public Property SOS() As Boolean
        Get
            Return m_SOS
        End Get
        Set(ByVal Value As Boolean)
            m_SOS = Value
        End Set
    End Property
    Dim m_HTH As Boolean
    Public Property HTH() As Boolean
        Get
            Return m_HTH
        End Get
        Set(ByVal Value As Boolean)
            m_HTH = Value
        End Set
    End Property
    Dim m_ReducedxDB As Boolean
    Public Property ReducedxDB() As Boolean
        Get
            Return m_ReducedxDB
        End Get
        Set(ByVal Value As Boolean)
            m_ReducedxDB = Value
        End Set
    End Property
    Dim m_NoDB As Boolean
    Public Property NoDB() As Boolean
        Get
            Return m_NoDB
        End Get
        Set(ByVal Value As Boolean)
            m_NoDB = Value
        End Set
    End Property
    Dim m_RZ As Integer
    Public Property RZ() As Integer
        Get
            Return m_RZ
        End Get
        Set(ByVal Value As Integer)
            m_RZ = Value
        End Set
    End Property
    Dim m_TBAdj As Integer
    Public Property TBAdj() As Integer
        Get
            Return m_TBAdj
        End Get
        Set(ByVal Value As Integer)
            m_TBAdj = Value
        End Set
    End Property
    Dim m_Supplemental As Boolean
    Public Property Supplemental() As Boolean
        Get
            Return m_Supplemental
        End Get
        Set(ByVal Value As Boolean)
            m_Supplemental = Value
        End Set
    End Property
    Dim m_FBNeeded As Boolean
    Public Property FBNeeded() As Boolean
        Get
            Return m_FBNeeded
        End Get
        Set(ByVal Value As Boolean)
            m_FBNeeded = Value
        End Set
    End Property
    Dim m_Wildcat As Boolean
    Public Property Wildcat() As Boolean
        Get
            Return m_Wildcat
        End Get
        Set(ByVal Value As Boolean)
            m_Wildcat = Value
        End Set
    End Property
    Dim m_TE3 As Boolean
    Public Property TE3() As Boolean
        Get
            Return m_TE3
        End Get
        Set(ByVal Value As Boolean)
            m_TE3 = Value
        End Set
    End Property
    ''' <summary>
    ''' EMail and WebSite have no initializer, so they are Nothing rather than empty until set;
    ''' Password, Playoff_Teams and Playoff_TeamsOriginal below behave the same way.
    ''' </summary>
    Dim m_EMail As String
    Public Property EMail() As String
        Get
            Return m_EMail
        End Get
        Set(ByVal Value As String)
            m_EMail = Value
        End Set
    End Property
    Dim m_WebSite As String
    Public Property WebSite() As String
        Get
            Return m_WebSite
        End Get
        Set(ByVal Value As String)
            m_WebSite = Value
        End Set
    End Property
    Dim m_Y50 As Boolean
    Public Property Y50() As Boolean
        Get
            Return m_Y50
        End Get
        Set(ByVal Value As Boolean)
            m_Y50 = Value
        End Set
    End Property
    Dim m_BB As Boolean
    Public Property BB() As Boolean
        Get
            Return m_BB
        End Get
        Set(ByVal Value As Boolean)
            m_BB = Value
        End Set
    End Property
    Dim m_QBBest As Boolean
    Public Property QBBest() As Boolean
        Get
            Return m_QBBest
        End Get
        Set(ByVal Value As Boolean)
            m_QBBest = Value
        End Set
    End Property
    Dim m_Seeded As Boolean
    Public Property Seeded() As Boolean
        Get
            Return m_Seeded
        End Get
        Set(ByVal Value As Boolean)
            m_Seeded = Value
        End Set
    End Property
    Dim m_KeepInj As Boolean
    Public Property KeepInj() As Boolean
        Get
            Return m_KeepInj
        End Get
        Set(ByVal value As Boolean)
            m_KeepInj = value
        End Set
    End Property
    Dim m_KeepQBStarts As Boolean
    Public Property KeepQBStarts() As Boolean
        Get
            Return m_KeepQBStarts
        End Get
        Set(ByVal value As Boolean)
            m_KeepQBStarts = value
        End Set
    End Property
    Dim m_SaveQBStarts As Boolean
    Public Property SaveQBStarts() As Boolean
        Get
            Return m_SaveQBStarts
        End Get
        Set(ByVal value As Boolean)
            m_SaveQBStarts = value
        End Set
    End Property
    Public FixQBRat As Boolean
    Public FuturePV As Boolean
    Public FixQBRatNew As Boolean
    Public FixINOUT As Boolean

    Public RTSGames As Integer
    Public OldBB As Boolean
    Public RTSScores As Integer
    Public AITeam As Integer
    Public TeamOnly As Boolean
    Public SingleTeam As Boolean

    Public UID As Boolean

    Public Year1 As Boolean
    Public Draft As Boolean
    Public DraftInProgress As Boolean

    Public GamesPT As Integer
    ''' <summary>
    ''' Avg(5) holds 6 Singles. MVPWeek, MVPWeekTot and MVPWeekTm are each 21 by 3 tables of 63
    ''' Integers, with the first index running 0 to 20 and the second 0 to 2.
    ''' </summary>
    Public Avg(5) As Single
    Public MVPWeek(20, 2) As Integer
    Public MVPWeekTot(20, 2) As Integer
    Public MVPWeekTm(20, 2) As Integer

    Public ByeWeek As Boolean
    Public Password As String
    Public FreeTeams As Integer

    ''' <summary>
    ''' Day, Month and Year are separate Integers that all start at 0, so a new instance holds no
    ''' valid calendar date until all three are set; month 0 is not a valid month.
    ''' </summary>
    Public Day As Integer
    Public Month As Integer
    Public Year As Integer

    Public Draw As Integer
    Public Playoff_Stadium As Integer
    Public Playoff_Teams As String
    Public Playoff As Boolean
    Public Playoff_TeamsOriginal As String

    ''' <summary>
    ''' Playoff_Round(5) holds six strings, indexes 0 to 5, each Nothing until assigned.
    ''' </summary>
    Public Playoff_Round(5) As String
    Public NextGame As Integer

    Public Tourney As Boolean
    Public CurrentWeek As Integer
    Public InProgress As Boolean
    Public Completed As Boolean
    ''' <summary>
    ''' StartWeek's explicit 0 and TourneyDate's explicit False equal the defaults, so CurrentWeek
    ''' and the Boolean progress flags start at the same values.
    ''' </summary>
    Public StartWeek As Integer = 0
    Public SOSClear As Boolean
    Public TourneyDate As Boolean = False

    Public IUOff As Boolean = False
    Public MVPFix As Boolean = False
    ''' <summary>
    ''' One of only three options in this class that start True, with EditArchive and Weather; every
    ''' other Boolean here starts False.
    ''' </summary>
    Dim m_InternetUpdate As Boolean = True
    Public Property InternetUpdate() As Boolean
        Get
            Return m_InternetUpdate
        End Get
        Set(ByVal value As Boolean)
            m_InternetUpdate = value
        End Set
    End Property
    Public KeyFix As Boolean = False

    Dim m_GFI2020 As Boolean
    Public Property GFI2020() As Boolean
        Get
            Return m_GFI2020
        End Get
        Set(ByVal value As Boolean)
            m_GFI2020 = value
        End Set
    End Property
    Dim m_OverRideSDCB_ON As Boolean = False
    Public Property OverRideSDCB_ON() As Boolean
        Get
            Return m_OverRideSDCB_ON
        End Get
        Set(ByVal value As Boolean)
            m_OverRideSDCB_ON = value
        End Set
    End Property
    Dim m_YPPAdj As Boolean
    Public Property YPPAdj() As Boolean
        Get
            Return m_YPPAdj
        End Get
        Set(ByVal value As Boolean)
            m_YPPAdj = value
        End Set
    End Property
    Dim m_OverRideSDCB_OFF As Boolean = False
    Public Property OverRideSDCB_OFF() As Boolean
        Get
            Return m_OverRideSDCB_OFF
        End Get
        Set(ByVal value As Boolean)
            m_OverRideSDCB_OFF = value
        End Set
    End Property
    Dim m_OverRideHFA_ON As Boolean = False
    Public Property OverRideHFA_ON() As Boolean
        Get
            Return m_OverRideHFA_ON
        End Get
        Set(ByVal value As Boolean)
            m_OverRideHFA_ON = value
        End Set
    End Property
    Dim m_OverRideHFA_OFF As Boolean = False
    Public Property OverRideHFA_OFF() As Boolean
        Get
            Return m_OverRideHFA_OFF
        End Get
        Set(ByVal value As Boolean)
            m_OverRideHFA_OFF = value
        End Set
    End Property
    Dim m_OverRideINJ_ON As Boolean = False
    Public Property OverRideINJ_ON() As Boolean
        Get
            Return m_OverRideINJ_ON
        End Get
        Set(ByVal value As Boolean)
            m_OverRideINJ_ON = value
        End Set
    End Property
    Dim m_OverRideINJ_OFF As Boolean = False
    Public Property OverRideINJ_OFF() As Boolean
        Get
            Return m_OverRideINJ_OFF
        End Get
        Set(ByVal value As Boolean)
            m_OverRideINJ_OFF = value
        End Set
    End Property
    Dim m_EditArchive As Boolean = True
    Public Property EditArchive() As Boolean
        Get
            Return m_EditArchive
        End Get
        Set(ByVal value As Boolean)
            m_EditArchive = value
        End Set
    End Property
    ''' <summary>
    ''' This Weather is a Boolean option, unrelated to the c_Weather object that c_InternetHeader
    ''' holds in a field of the same name.
    ''' </summary>
    Dim m_Weather As Boolean = True
    Public Property Weather() As Boolean
        Get
            Return m_Weather
        End Get
        Set(ByVal value As Boolean)
            m_Weather = value
        End Set
    End Property

    Dim m_GameFilm As Boolean
    Public Property GameFilm() As Boolean
        Get
            Return m_GameFilm
        End Get
        Set(ByVal value As Boolean)
            m_GameFilm = value
        End Set
    End Property

    ''' <summary>
    ''' Starts False, like GameFilm above; both are read and written only through their properties,
    ''' because their backing fields are private.
    ''' </summary>
    Dim m_CollegePoll As Boolean
    Public Property CollegePoll() As Boolean
        Get
            Return m_CollegePoll
        End Get
        Set(ByVal value As Boolean)
            m_CollegePoll = value
        End Set
    End Property

End Class
