''' <summary>
''' Holds two serializable settings bags, per-user options and per-database options, as plain
''' get/set properties over private backing fields plus a few public fields. No property validates
''' or converts its value, apart from PopupDelay, which exposes an Integer over a Single field.
''' Defaults come only from field initializers: a field without one starts as False, 0 or Nothing.
''' Under formatter serialization the private fields, not the properties, make up the stored form,
''' so renaming or retyping a backing field changes what is written and read.
''' </summary>
<Serializable()> Public Class c_UserOptions

    ''' <summary>
    ''' Public fields with no property wrapper. They are stored by serialization along with the
    ''' private fields. DefaultPrinter starts as Nothing.
    ''' </summary>
    Public Voice As Integer, DefaultPrinter As String
    ''' <summary>
    ''' Both flags start False. Spelling out the initializer gives the same value as the type
    ''' default.
    ''' </summary>
    Public EncON As Boolean = False, EncOpened As Boolean = False
    Public FieldSettings As Boolean = False

    ''' <summary>
    ''' Width and height are Double and can keep fractions, whereas top, left and state below are
    ''' Integer. All five start at 0.
    ''' </summary>
    Property w_Width As Double
    Get
        Return m_w_Width
    End Get
    Set (value As Double)
        m_w_Width = value
    End Set
    End Property

    Property w_Height As Double
    Get
        Return m_w_Height
    End Get
    Set(value As Double)
        m_w_Height = value
    End Set
    End Property

    ''' <summary>
    ''' Integer, so a fractional value assigned by a caller is rounded to a whole number on the way
    ''' in.
    ''' </summary>
    Property w_Top As Integer
    Get
        Return m_w_Top
    End Get
    Set(value As Integer)
        m_w_Top = value
    End Set
    End Property

    Property w_Left As Integer
    Get
        Return m_w_Left
    End Get
    Set(value As Integer)
        m_w_Left = value
    End Set
    End Property

    ''' <summary>
    ''' Starts at 0. Any Integer is accepted, and no range is enforced here.
    ''' </summary>
    Property w_State As Integer
    Get
        Return m_w_State
    End Get
    Set(value As Integer)
        m_w_State = value
    End Set
    End Property


    ''' <summary>
    ''' Both default-season strings start as Nothing, so calling a member such as Length needs a
    ''' null check until a value is set.
    ''' </summary>
    Property DefaultSeasonP As String
    Get
        Return m_DefaultSeasonP
    End Get
    Set (value As String)
        m_DefaultSeasonP = value
    End Set
    End Property

    Property DefaultSeasonC As String
    Get
        Return m_DefaultSeasonC
    End Get
    Set(value As String)
        m_DefaultSeasonC = value
    End Set
    End Property

    ''' <summary>
    ''' Starts False, since m_College has no initializer.
    ''' </summary>
    Property College As Boolean
    Get
        Return m_College
    End Get
    Set (value As Boolean)
        m_College = value
    End Set
    End Property

    ''' <summary>
    ''' Integer with no range check. It starts at 0.
    ''' </summary>
    Property Update As Integer
    Get
        Return m_Update
    End Get
    Set (value As Integer)
        m_Update = value
    End Set
    End Property

    ''' <summary>
    ''' Integer offset with no clamping. It starts at 0, and PBPFontAdd below behaves the same way.
    ''' </summary>
    Property FontAdd As Integer
    Get
        Return m_FontAdd
    End Get
    Set (value As Integer)
        m_FontAdd = value
    End Set
    End Property

    ''' <summary>
    ''' Reads True on a new instance because m_ToolTips is initialised to True, unlike most flags
    ''' here.
    ''' </summary>
    Property ToolTips As Boolean
    Get
        Return m_ToolTips
    End Get
    Set (value As Boolean)
        m_ToolTips = value
    End Set
    End Property

    ''' <summary>
    ''' Starts at 0 with no range enforced. SpeechVolume and SpeechRate are separate Integers that
    ''' also start at 0.
    ''' </summary>
    Property Volume As Integer
    Get
        Return m_Volume
    End Get
    Set (value As Integer)
        m_Volume = value
    End Set
    End Property

    ''' <summary>
    ''' Helmets and the two PreferHelmets flags all start False. HelmetsRightP starts True but
    ''' HelmetsRightC starts False, so the P and C variants do not share defaults.
    ''' </summary>
    Property Helmets As Boolean
    Get
        Return m_Helmets
    End Get
    Set (value As Boolean)
        m_Helmets = value
    End Set
    End Property

    Property PreferHelmetsP As Boolean
    Get
        Return m_PreferHelmetsP
    End Get
    Set (value As Boolean)
        m_PreferHelmetsP = value
    End Set
    End Property

    Property PreferHelmetsC As Boolean
    Get
        Return m_PreferHelmetsC
    End Get
    Set (value As Boolean)
        m_PreferHelmetsC = value
    End Set
    End Property

    ''' <summary>
    ''' Backing fields declared after some of the properties that use them. In VB, declaration order
    ''' inside a class does not affect this.
    ''' </summary>
    Private m_w_Width As Double, m_w_Height As Double, m_w_Top As Integer, m_w_Left As Integer, m_w_State As Integer
    ''' <summary>
    ''' Initialisers here give ToolTips = True and HelmetsRightP = True. Every other field on this
    ''' line starts at its type default.
    ''' </summary>
    Private m_DefaultSeasonC As String, m_DefaultSeasonP As String, m_College As Boolean, m_Update As Integer, m_FontAdd As Integer, m_ToolTips As Boolean = True, m_Volume As Integer, m_Helmets As Boolean, m_PreferHelmetsP As Boolean, m_PreferHelmetsC As Boolean, m_HelmetsRightP As Boolean = True, m_HelmetsRightC As Boolean, m_SlideShow As Boolean, m_SlideShowSpeed As Integer
    ''' <summary>
    ''' Non-default starts on this line are PopupDelay = 5 (a Single), PBPSpeed = 4 and
    ''' Stadium_Opacity = 0.9. All the Boolean test and penalty flags start False.
    ''' </summary>
    Private m_LoadGlobal As Boolean, m_OneClick As Boolean, m_InputDice As Boolean, m_DRComm As Boolean, m_SoundComm As Boolean, m_Coach As Boolean, m_CoachC As String, m_ShowPopups As Boolean, m_PopupDelay As Single = 5, m_Cheer As Boolean, m_SoundCommFull As Boolean, m_FieldWeather As Boolean, m_FieldCustom As Boolean, m_SoundCommStop As Boolean, m_Sound As Boolean, m_CoachS As String, m_CoachN As String, m_SoundQB As Boolean, m_Ref As Boolean, m_PBPSpeed As Integer = 4, m_ShowDice As Boolean, m_Test_Injury As Boolean, m_Test_PenRun As Boolean, m_Test_PenKick As Boolean, m_Test_PenPass As Boolean, m_Test_PenReturn As Boolean, m_Test_PenDefHold As Boolean, m_Test_PenDelay As Boolean, m_APWarning As Boolean, m_D4Warning As Boolean, m_PBPFontAdd As Integer, m_FieldHelmet As Boolean, m_ReverseHField As Boolean, m_Stadium_Opacity As Single = 0.9
    ''' <summary>
    ''' Non-default starts on this line are RTSSpeed = 4, RTSDelayG = 1.5, and True for RTSScore,
    ''' RTSRZ, RTSHigh and RTSClick.
    ''' </summary>
    Private m_TrackAI As Boolean, m_PassMatrix As Boolean, m_AIPlayCalling As Boolean, m_Test_Lateral As Boolean, m_TestOutput As Boolean, m_SATIntro_Loop As Boolean, m_RTSSpeed As Integer = 4, m_RTSDelayG As Single = 1.5, m_Animation As Boolean, m_RTSScore As Boolean = True, m_RTSRZ As Boolean = True, m_RTSHigh As Boolean = True, m_RTSClick As Boolean = True, m_SATGame_Loop As Boolean, m_HelmetsOnScoreboard As Boolean, m_ReverseHomeHelmet As Boolean, m_InternetSpeed As Boolean, m_SimulcastWeek As Boolean, m_FlagOnField As Boolean, m_KeepFA As Boolean
    ''' <summary>
    ''' mTest_LP, mSpeech, mSpeechVolume and mSpeechRate drop the underscore after m, so a search
    ''' for "m_" misses them. Everything on this line starts False or 0.
    ''' </summary>
    Private m_Test_PenIllPass As Boolean, m_Test_PenFalseStart As Boolean, m_Test_PenEncroachment As Boolean, m_Test_FCTB As Boolean, m_QuickEdit As Boolean, m_ShowOnRoster As Boolean, m_BlockSave As Boolean, mTest_LP As Boolean, m_Test_PenExcessive As Boolean, mSpeech As Boolean, mSpeechVolume As Integer, mSpeechRate As Integer, m_SoundTeam As Boolean, m_SoundScrimmage As Boolean, m_GameIntroSound As Boolean, m_SATIntroSound As Boolean, m_SoundRTS As Boolean, m_SoundFight As Boolean, m_SoundRef As Boolean, m_ForceOT As Boolean
    ''' <summary>
    ''' Starts False. Like the other penalty test flags, it is a plain toggle with no side effects
    ''' in its setter.
    ''' </summary>
    Property Test_PenExcessive As Boolean
    Get
        Return m_Test_PenExcessive
    End Get
    Set (value As Boolean)
        m_Test_PenExcessive = value
    End Set
    End Property

    ''' <summary>
    ''' Backed by mSpeech, not by an m_ field.
    ''' </summary>
    Property Speech As Boolean
    Get
        Return mSpeech
    End Get
    Set (value As Boolean)
        mSpeech = value
    End Set
    End Property

    ''' <summary>
    ''' Integer with no range check. It starts at 0 because mSpeechVolume has no initializer.
    ''' </summary>
    Property SpeechVolume As Integer
    Get
        Return mSpeechVolume
    End Get
    Set (value As Integer)
        mSpeechVolume = value
    End Set
    End Property

    Property SpeechRate As Integer
    Get
        Return mSpeechRate
    End Get
    Set (value As Integer)
        mSpeechRate = value
    End Set
    End Property

    Property Test_PenFalseStart As Boolean
    Get
        Return m_Test_PenFalseStart
    End Get
    Set (value As Boolean)
        m_Test_PenFalseStart = value
    End Set
    End Property

    Property Test_PenEncroachment As Boolean
    Get
        Return m_Test_PenEncroachment
    End Get
    Set (value As Boolean)
        m_Test_PenEncroachment = value
    End Set
    End Property

    ''' <summary>
    ''' Backed by mTest_LP, which uses the same naming exception as the speech fields.
    ''' </summary>
    Property Test_LP As Boolean
    Get
        Return mTest_LP
    End Get
    Set(value As Boolean)
        mTest_LP = value
    End Set
    End Property

    Property BlockSave As Boolean
    Get
        Return m_BlockSave
    End Get
    Set (value As Boolean)
        m_BlockSave = value
    End Set
    End Property

    Property ShowOnRoster As Boolean
    Get
        Return m_ShowOnRoster
    End Get
    Set (value As Boolean)
        m_ShowOnRoster = value
    End Set
    End Property

    Property QuickEdit As Boolean
    Get
        Return m_QuickEdit
    End Get
    Set (value As Boolean)
        m_QuickEdit = value
    End Set
    End Property

    Property Test_FCTB As Boolean
    Get
        Return m_Test_FCTB
    End Get
    Set (value As Boolean)
        m_Test_FCTB = value
    End Set
    End Property

    Property Test_Lateral As Boolean
    Get
        Return m_Test_Lateral
    End Get
    Set (value As Boolean)
        m_Test_Lateral = value
    End Set
    End Property

    Property Test_PenDelay As Boolean
    Get
        Return m_Test_PenDelay
    End Get
    Set (value As Boolean)
        m_Test_PenDelay = value
    End Set
    End Property

    Property Test_PenDefHold As Boolean
    Get
        Return m_Test_PenDefHold
    End Get
    Set (value As Boolean)
        m_Test_PenDefHold = value
    End Set
    End Property

    Property Test_PenIllPass As Boolean
    Get
        Return m_Test_PenIllPass
    End Get
    Set (value As Boolean)
        m_Test_PenIllPass = value
    End Set
    End Property

    Property KeepFA As Boolean
    Get
        Return m_KeepFA
    End Get
    Set (value As Boolean)
        m_KeepFA = value
    End Set
    End Property

    Property FlagOnField As Boolean
    Get
        Return m_FlagOnField
    End Get
    Set (value As Boolean)
        m_FlagOnField = value
    End Set
    End Property

    Property SimulcastWeek As Boolean
    Get
        Return m_SimulcastWeek
    End Get
    Set (value As Boolean)
        m_SimulcastWeek = value
    End Set
    End Property

    Property InternetSpeed As Boolean
    Get
        Return m_InternetSpeed
    End Get
    Set (value As Boolean)
        m_InternetSpeed = value
    End Set
    End Property

    Property HelmetsOnScoreboard As Boolean
    Get
        Return m_HelmetsOnScoreboard
    End Get
    Set (value As Boolean)
        m_HelmetsOnScoreboard = value
    End Set
    End Property

    Property ReverseHomeHelmet As Boolean
    Get
        Return m_ReverseHomeHelmet
    End Get
    Set (value As Boolean)
        m_ReverseHomeHelmet = value
    End Set
    End Property

    ''' <summary>
    ''' Reads True on a new instance because of the initializer on m_HelmetsRightP.
    ''' </summary>
    Property HelmetsRightP As Boolean
    Get
        Return m_HelmetsRightP
    End Get
    Set (value As Boolean)
        m_HelmetsRightP = value
    End Set
    End Property

    ''' <summary>
    ''' Reads False on a new instance, unlike HelmetsRightP.
    ''' </summary>
    Property HelmetsRightC As Boolean
    Get
        Return m_HelmetsRightC
    End Get
    Set (value As Boolean)
        m_HelmetsRightC = value
    End Set
    End Property

    Property SATGame_Loop As Boolean
    Get
        Return m_SATGame_Loop
    End Get
    Set (value As Boolean)
        m_SATGame_Loop = value
    End Set
    End Property

    ''' <summary>
    ''' Exposes an Integer over a Single field. Within this class the field is set only by the
    ''' initializer 5 or by this setter from an Integer, so the getter's conversion returns it
    ''' unchanged. For example, the default reads back as 5.
    ''' </summary>
    Property PopupDelay As Integer
    Get
        Return m_PopupDelay
    End Get
    Set (value As Integer)
        m_PopupDelay = value
    End Set
    End Property

    ''' <summary>
    ''' Unlike PopupDelay, this delay is exposed as Single, so fractional values such as the default
    ''' 1.5 survive a get.
    ''' </summary>
    Property RTSDelayG As Single
    Get
        Return m_RTSDelayG
    End Get
    Set (value As Single)
        m_RTSDelayG = value
    End Set
    End Property

    Property RTSClick As Boolean
    Get
        Return m_RTSClick
    End Get
    Set (value As Boolean)
        m_RTSClick = value
    End Set
    End Property

    Property RTSHigh As Boolean
    Get
        Return m_RTSHigh
    End Get
    Set (value As Boolean)
        m_RTSHigh = value
    End Set
    End Property

    Property RTSRZ As Boolean
    Get
        Return m_RTSRZ
    End Get
    Set (value As Boolean)
        m_RTSRZ = value
    End Set
    End Property

    Property RTSScore As Boolean
    Get
        Return m_RTSScore
    End Get
    Set (value As Boolean)
        m_RTSScore = value
    End Set
    End Property

    Property Animation As Boolean
    Get
        Return m_Animation
    End Get
    Set (value As Boolean)
        m_Animation = value
    End Set
    End Property

    ''' <summary>
    ''' Starts at 4 by initializer. PBPSpeed also starts at 4.
    ''' </summary>
    Property RTSSpeed As Integer
    Get
        Return m_RTSSpeed
    End Get
    Set (value As Integer)
        m_RTSSpeed = value
    End Set
    End Property

    ''' <summary>
    ''' The property name TestInjury differs from its field m_Test_Injury. Search by field name when
    ''' tracing it.
    ''' </summary>
    Property TestInjury As Boolean
    Get
        Return m_Test_Injury
    End Get
    Set (value As Boolean)
        m_Test_Injury = value
    End Set
    End Property

    Property TestOutput As Boolean
    Get
        Return m_TestOutput
    End Get
    Set (value As Boolean)
        m_TestOutput = value
    End Set
    End Property

    ''' <summary>
    ''' The property name SATIntroLoop differs from its field m_SATIntro_Loop. It starts False.
    ''' </summary>
    Property SATIntroLoop As Boolean
    Get
        Return m_SATIntro_Loop
    End Get
    Set (value As Boolean)
        m_SATIntro_Loop = value
    End Set
    End Property

    Property SoundTeam As Boolean
    Get
        Return m_SoundTeam
    End Get
    Set (value As Boolean)
        m_SoundTeam = value
    End Set
    End Property

    Property SoundScrimmage As Boolean
    Get
        Return m_SoundScrimmage
    End Get
    Set (value As Boolean)
        m_SoundScrimmage = value
    End Set
    End Property

    Property GameIntroSound As Boolean
    Get
        Return m_GameIntroSound
    End Get
    Set (value As Boolean)
        m_GameIntroSound = value
    End Set
    End Property

    Property SATIntroSound As Boolean
    Get
        Return m_SATIntroSound
    End Get
    Set (value As Boolean)
        m_SATIntroSound = value
    End Set
    End Property

    Property SoundRTS As Boolean
    Get
        Return m_SoundRTS
    End Get
    Set (value As Boolean)
        m_SoundRTS = value
    End Set
    End Property

    Property SoundFight As Boolean
    Get
        Return m_SoundFight
    End Get
    Set (value As Boolean)
        m_SoundFight = value
    End Set
    End Property
    Property SoundRef As Boolean
    Get
        Return m_SoundRef
    End Get
    Set (value As Boolean)
        m_SoundRef = value
    End Set
    End Property
    Property ForceOT As Boolean
    Get
        Return m_ForceOT
    End Get
    Set (value As Boolean)
        m_ForceOT = value
    End Set
    End Property

    Property AIPlayCalling As Boolean
        Get
            Return m_AIPlayCalling
        End Get
        Set (value As Boolean)
            m_AIPlayCalling = value
        End Set
    End Property

    Property PassMatrix As Boolean
        Get
            Return m_PassMatrix
        End Get
        Set (value As Boolean)
            m_PassMatrix = value
        End Set
    End Property

    Property TrackAI As Boolean
        Get
            Return m_TrackAI
        End Get
        Set (value As Boolean)
            m_TrackAI = value
        End Set
    End Property

    ''' <summary>
    ''' Single starting at 0.9. The setter accepts any value with no clamping.
    ''' </summary>
    Property Stadium_Opacity As Single
        Get
            Return m_Stadium_Opacity
        End Get
        Set (value As Single)
            m_Stadium_Opacity = value
        End Set
    End Property

    Property Test_PenPass As Boolean
        Get
            Return m_Test_PenPass
        End Get
        Set (value As Boolean)
            m_Test_PenPass = value
        End Set
    End Property

    Property Test_PenReturn As Boolean
        Get
            Return m_Test_PenReturn
        End Get
        Set (value As Boolean)
            m_Test_PenReturn = value
        End Set
    End Property

    Property ReverseHField As Boolean
        Get
            Return m_ReverseHField
        End Get
        Set (value As Boolean)
            m_ReverseHField = value
        End Set
    End Property

    Property FieldHelmet As Boolean
        Get
            Return m_FieldHelmet
        End Get
        Set (value As Boolean)
            m_FieldHelmet = value
        End Set
    End Property

    Property PBPFontAdd As Integer
        Get
            Return m_PBPFontAdd
        End Get
        Set (value As Integer)
            m_PBPFontAdd = value
        End Set
    End Property

    Property D4Warning As Boolean
        Get
            Return m_D4Warning
        End Get
        Set (value As Boolean)
            m_D4Warning = value
        End Set
    End Property

    Property APWarning As Boolean
        Get
            Return m_APWarning
        End Get
        Set (value As Boolean)
            m_APWarning = value
        End Set
    End Property

    Property Test_PenKick As Boolean
        Get
            Return m_Test_PenKick
        End Get
        Set (value As Boolean)
            m_Test_PenKick = value
        End Set
    End Property

    Property Test_PenRun As Boolean
        Get
            Return m_Test_PenRun
        End Get
        Set (value As Boolean)
            m_Test_PenRun = value
        End Set
    End Property

    Property ShowDice As Boolean
        Get
            Return m_ShowDice
        End Get
        Set (value As Boolean)
            m_ShowDice = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 4 by initializer. Any Integer is accepted.
    ''' </summary>
    Property PBPSpeed As Integer
        Get
            Return m_PBPSpeed
        End Get
        Set (value As Integer)
            m_PBPSpeed = value
        End Set
    End Property

    Property Ref As Boolean
        Get
            Return m_Ref
        End Get
        Set (value As Boolean)
            m_Ref = value
        End Set
    End Property

    Property SoundQB As Boolean
        Get
            Return m_SoundQB
        End Get
        Set (value As Boolean)
            m_SoundQB = value
        End Set
    End Property

    ''' <summary>
    ''' CoachN, CoachS and CoachC are Strings that start as Nothing, so null checks are needed
    ''' before using them as text.
    ''' </summary>
    Property CoachN As String
        Get
            Return m_CoachN
        End Get
        Set (value As String)
            m_CoachN = value
        End Set
    End Property

    Property CoachS As String
        Get
            Return m_CoachS
        End Get
        Set (value As String)
            m_CoachS = value
        End Set
    End Property

    Property Sound As Boolean
        Get
            Return m_Sound
        End Get
        Set (value As Boolean)
            m_Sound = value
        End Set
    End Property

    Property SoundCommStop As Boolean
        Get
            Return m_SoundCommStop
        End Get
        Set (value As Boolean)
            m_SoundCommStop = value
        End Set
    End Property

    Property FieldCustom As Boolean
        Get
            Return m_FieldCustom
        End Get
        Set (value As Boolean)
            m_FieldCustom = value
        End Set
    End Property

    Property FieldWeather As Boolean
        Get
            Return m_FieldWeather
        End Get
        Set (value As Boolean)
            m_FieldWeather = value
        End Set
    End Property

    Property SoundCommFull As Boolean
        Get
            Return m_SoundCommFull
        End Get
        Set (value As Boolean)
            m_SoundCommFull = value
        End Set
    End Property

    Property Cheer As Boolean
        Get
            Return m_Cheer
        End Get
        Set (value As Boolean)
            m_Cheer = value
        End Set
    End Property

    Property ShowPopups As Boolean
        Get
            Return m_ShowPopups
        End Get
        Set (value As Boolean)
            m_ShowPopups = value
        End Set
    End Property

    Property CoachC As String
        Get
            Return m_CoachC
        End Get
        Set (value As String)
            m_CoachC = value
        End Set
    End Property

    Property Coach As Boolean
        Get
            Return m_Coach
        End Get
        Set (value As Boolean)
            m_Coach = value
        End Set
    End Property

    Property SoundComm As Boolean
        Get
            Return m_SoundComm
        End Get
        Set (value As Boolean)
            m_SoundComm = value
        End Set
    End Property

    Property DRComm As Boolean
        Get
            Return m_DRComm
        End Get
        Set (value As Boolean)
            m_DRComm = value
        End Set
    End Property

    Property InputDice As Boolean
        Get
            Return m_InputDice
        End Get
        Set (value As Boolean)
            m_InputDice = value
        End Set
    End Property

    Property OneClick As Boolean
        Get
            Return m_OneClick
        End Get
        Set (value As Boolean)
            m_OneClick = value
        End Set
    End Property

    ''' <summary>
    ''' Starts False. Like every property here, the setter only stores the value.
    ''' </summary>
    Property LoadGlobal As Boolean
        Get
            Return m_LoadGlobal
        End Get
        Set(value As Boolean)
            m_LoadGlobal = value
        End Set
    End Property

    ''' <summary>
    ''' SlideShow starts False, and SlideShowSpeed starts at 0 because m_SlideShowSpeed has no
    ''' initializer.
    ''' </summary>
    Property SlideShow As Boolean
    Get
        Return m_SlideShow
    End Get
    Set(value As Boolean)
        m_SlideShow = value
    End Set
    End Property

    Property SlideShowSpeed As Integer
    Get
        Return m_SlideShowSpeed
    End Get
    Set(value As Integer)
        m_SlideShowSpeed = value
    End Set
    End Property

End Class

''' <summary>
''' Database-level settings, built the same way: plain properties over private fields whose
''' initializers supply every non-default value.
''' </summary>
<Serializable()> Public Class c_GlobalOptionsDB

    ''' <summary>
    ''' Starts False, since m_AddRPG has no initializer.
    ''' </summary>
    Property AddRPG As Boolean
    Get
        Return m_AddRPG
    End Get
    Set(value As Boolean)
        m_AddRPG = value
    End Set
    End Property

    ''' <summary>
    ''' Integer starting at 20 by initializer. No range is enforced.
    ''' </summary>
    Property SATLineGames As Integer
    Get
        Return m_SATLineGames
    End Get
    Set(value As Integer)
        m_SATLineGames = value
    End Set
    End Property

    ''' <summary>
    ''' Reads True on a new instance. Rest_Base starts at 4.
    ''' </summary>
    Property Rest As Boolean
    Get
        Return m_Rest
    End Get
    Set (value As Boolean)
        m_Rest = value
    End Set
    End Property

    Property Rest_Base As Integer
    Get
        Return m_Rest_Base
    End Get
    Set (value As Integer)
        m_Rest_Base = value
    End Set
    End Property

    ''' <summary>
    ''' All three real-stats flags start False.
    ''' </summary>
    Property ShowRealStatsT As Boolean
    Get
        Return m_ShowRealStatsT
    End Get
    Set (value As Boolean)
        m_ShowRealStatsT = value
    End Set
    End Property

    Property ShowRealStatsSchedule As Boolean
    Get
        Return m_ShowRealStatsSchedule
    End Get
    Set (value As Boolean)
        m_ShowRealStatsSchedule = value
    End Set
    End Property

    Property ShowRealStats As Boolean
    Get
        Return m_ShowRealStats
    End Get
    Set (value As Boolean)
        m_ShowRealStats = value
    End Set
    End Property

    Property DummyBB As Boolean
    Get
        Return m_DummyBB
    End Get
    Set (value As Boolean)
        m_DummyBB = value
    End Set
    End Property

    Property OutRun As Boolean
    Get
        Return m_OutRun
    End Get
    Set (value As Boolean)
        m_OutRun = value
    End Set
    End Property

    Property KeepWeather As Boolean
    Get
        Return m_KeepWeather
    End Get
    Set (value As Boolean)
        m_KeepWeather = value
    End Set
    End Property

    Property InjuryD As Boolean
    Get
        Return m_InjuryD
    End Get
    Set (value As Boolean)
        m_InjuryD = value
    End Set
    End Property

    ''' <summary>
    ''' Reads True on a new instance, while InjuryD starts False.
    ''' </summary>
    Property Injury As Boolean
    Get
        Return m_Injury
    End Get
    Set (value As Boolean)
        m_Injury = value
    End Set
    End Property

    ''' <summary>
    ''' RecalcDef, CGF and HFA all start True by initializer.
    ''' </summary>
    Property RecalcDef As Boolean
    Get
        Return m_RecalcDef
    End Get
    Set (value As Boolean)
        m_RecalcDef = value
    End Set
    End Property

    Property CGF As Boolean
    Get
        Return m_CGF
    End Get
    Set (value As Boolean)
        m_CGF = value
    End Set
    End Property

    Property HFA As Boolean
    Get
        Return m_HFA
    End Get
    Set (value As Boolean)
        m_HFA = value
    End Set
    End Property

    Property AdjustIORatings As Boolean
    Get
        Return m_AdjustIORatings
    End Get
    Set (value As Boolean)
        m_AdjustIORatings = value
    End Set
    End Property

    ''' <summary>
    ''' AutoRetTD, PROptions and IndFumble all start True by initializer.
    ''' </summary>
    Property AutoRetTD As Boolean
    Get
        Return m_AutoRetTD
    End Get
    Set (value As Boolean)
        m_AutoRetTD = value
    End Set
    End Property

    Property PROptions As Boolean
        Get
            Return m_PROptions
        End Get
        Set (value As Boolean)
            m_PROptions = value
        End Set
    End Property

    Property IndFumble As Boolean
    Get
        Return m_IndFumble
    End Get
    Set (value As Boolean)
        m_IndFumble = value
    End Set
    End Property

    ''' <summary>
    ''' AIOverRide, Pace, HalfTime and Hurry3 start False, while SDCB starts True.
    ''' </summary>
    Property AIOverRide As Boolean
    Get
        Return m_AIOverRide
    End Get
    Set (value As Boolean)
        m_AIOverRide = value
    End Set
    End Property

    Property Pace As Boolean
    Get
        Return m_Pace
    End Get
    Set (value As Boolean)
        m_Pace = value
    End Set
    End Property

    Property HalfTime As Boolean
    Get
        Return m_HalfTime
    End Get
    Set (value As Boolean)
        m_HalfTime = value
    End Set
    End Property

    Property SDCB As Boolean
        Get
            Return m_SDCB
        End Get
        Set (value As Boolean)
            m_SDCB = value
        End Set
    End Property

    Property Hurry3 As Boolean
    Get
        Return m_Hurry3
    End Get
    Set (value As Boolean)
        m_Hurry3 = value
    End Set
    End Property

    ''' <summary>
    ''' Non-default starts on this line are Rest = True and Rest_Base = 4.
    ''' </summary>
    Private m_Rest As Boolean = True, m_Rest_Base As Integer = 4
    ''' <summary>
    ''' On this line only Injury, RecalcDef and CGF are initialised to True. The rest start False.
    ''' </summary>
    Private m_ShowRealStats As Boolean, m_ShowRealStatsT As Boolean, m_ShowRealStatsSchedule As Boolean, m_DummyBB As Boolean, m_OutRun As Boolean, m_KeepWeather As Boolean, m_InjuryD As Boolean, m_Injury As Boolean = True, m_RecalcDef As Boolean = True, m_CGF As Boolean = True
    ''' <summary>
    ''' Non-default starts on this line are True for HFA, AutoRetTD, PROptions, IndFumble and SDCB,
    ''' and 20 for SATLineGames.
    ''' </summary>
    Private m_HFA As Boolean = True, m_AdjustIORatings As Boolean, m_AutoRetTD As Boolean = True, m_PROptions As Boolean = True, m_IndFumble As Boolean = True, m_AIOverRide As Boolean, m_Pace As Boolean, m_HalfTime As Boolean, m_SDCB As Boolean = True, m_Hurry3 As Boolean, m_SATLineGames As Integer = 20, m_AddRPG As Boolean

End Class
