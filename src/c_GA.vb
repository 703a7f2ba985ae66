''' <summary>
''' Declares serializable record types that hold only fields, with no methods or properties, so
''' whatever code fills them is the only thing that keeps their values consistent. c_GA gathers one
''' game's team, score and injury fields, together with ordered collections of c_BigDrive, c_PBP,
''' c_Scoreline, c_FilmHeader and c_FilmComm entries, and owns one c_PlayCalling, one c_GameMVP and
''' one c_GAS. c_Game gathers a separate, larger set that includes a c_Play, a c_Def, a c_TableDes
''' and per-team slots for c_GameTeams, c_GamePlayers and profiles. Nested objects created with New
''' exist on every fresh instance. Arrays of class type, such as c_Game.Teams or c_FilmHeader.Dice,
''' start with every slot Nothing and must be filled before use. Because every class is marked
''' Serializable, serializing a c_GA or c_Game walks every field, nested object and collection, so
''' any type placed in a field must be serializable too.
''' </summary>
<Serializable> Public Class c_GA
    Public id As Integer
    Public Night As Boolean
    ''' <summary>
    ''' TeamID(1) has upper bound 1, so it holds two elements at indexes 0 and 1; the same (1) shape
    ''' recurs across these classes, and the last dimension of the 2D tables below uses the same
    ''' 0..1 range.
    ''' </summary>
    Public TeamID(1) As Integer
    Public Quarter As Integer
    Public OT As Boolean
    ''' <summary>
    ''' Pts(8, 1) is a 9-by-2 table, rows 0 to 8 and columns 0 to 1, so 18 Integers; an index
    ''' outside those ranges throws IndexOutOfRangeException rather than growing the array.
    ''' </summary>
    Public Pts(8, 1) As Integer
    Public Attendance As Integer
    ''' <summary>
    ''' Each ObservableCollection field raises CollectionChanged on Add, Remove or Clear, so a bound
    ''' view updates as entries arrive; assigning a whole new collection to the field raises
    ''' nothing, because a plain field has no change notification.
    ''' </summary>
    Public GAStats As New System.Collections.ObjectModel.ObservableCollection(Of c_Stats1_COL)
    ''' <summary>
    ''' GATeam declares two dimensions but no bounds, so it is Nothing on a new instance until code
    ''' ReDims or assigns it; reading an element first throws NullReferenceException.
    ''' </summary>
    Public GATeam(,) As Long
    Public GADrive As New System.Collections.ObjectModel.ObservableCollection(Of c_BigDrive)
    Public GAPBP As New System.Collections.ObjectModel.ObservableCollection(Of c_PBP)
    Public GAScoreline As New System.Collections.ObjectModel.ObservableCollection(Of c_Scoreline)
    Public NoInjRemove As Integer
    Public InjRemove As String
    ''' <summary>
    ''' InjRemove and the elements of Inj_PreGame and Inj_Game have no initializer, so they start as
    ''' Nothing; calling a String member such as Length on them before assignment throws.
    ''' </summary>
    Public Inj_PreGame(1) As String
    Public Inj_Game(1) As String


    ''' <summary>
    ''' MVP, GAS and PlayCalling are created with New, so each c_GA owns its own instances from
    ''' construction and they travel with it through serialization.
    ''' </summary>
    Public MVP As New c_GameMVP
    Public GAS As New c_GAS
    ''' <summary>
    ''' DefAdj has the same 9-by-2 shape as Pts but holds Single values, so fractional amounts
    ''' survive where Pts would keep only whole numbers.
    ''' </summary>
    Public DefAdj(8, 1) As Single
    Public Toss As Integer
    Public TossChoice As Integer
    Public OTToss As Integer
    Public OTTossChoice As Integer

    Public FilmHeader As New System.Collections.ObjectModel.ObservableCollection(Of c_FilmHeader)
    Public FilmComm As New System.Collections.ObjectModel.ObservableCollection(Of c_FilmComm)
    Public Internet As Boolean
    Public InternetSN(1) As String
    Public InternetCN(1) As String
    Public PlayCalling As New c_PlayCalling

    ''' <summary>
    ''' Writeup_Header and Writeup_Body are initialized at construction, so unlike InjRemove they
    ''' never start as Nothing and String members can be called on them before any text is assigned.
    ''' </summary>
    Public Writeup_Header As String = ""
    Public Writeup_Body As String = ""
End Class
''' <summary>
''' Every table here is a fixed-size Long array whose first dimension runs 0 to 20, so 21 rows;
''' because arrays serialize whole, each c_GA carries all 2,898 Longs across the seven tables
''' whether or not any are used.
''' </summary>
<Serializable> Public Class c_PlayCalling
    ''' <summary>
    ''' Call_Def(20, 19, 1) holds 21 × 20 × 2 = 840 Longs, all zero on construction.
    ''' </summary>
    Public Call_Def(20, 19, 1) As Long
    ''' <summary>
    ''' Call_Off adds a fourth dimension, 21 × 17 × 2 × 2 = 1,428 Longs; its indexes must stay
    ''' within 0..20, 0..16, 0..1 and 0..1.
    ''' </summary>
    Public Call_Off(20, 16, 1, 1) As Long
    ''' <summary>
    ''' Call_RK, Call_PK, Call_DC and Call_IR share the shape 21 × 2 × 2, giving 84 Longs each.
    ''' </summary>
    Public Call_RK(20, 1, 1) As Long
    Public Call_PK(20, 1, 1) As Long
    Public Call_DC(20, 1, 1) As Long
    Public Call_IR(20, 1, 1) As Long
    ''' <summary>
    ''' Call_IRD widens the last dimension to 0..6, giving 21 × 2 × 7 = 294 Longs.
    ''' </summary>
    Public Call_IRD(20, 1, 6) As Long
End Class
''' <summary>
''' c_GameMVP declares fields named GAQB, GATD, GAFG, GAQtr, GASec and GASaf beside these; nothing
''' in either declaration links them, so any correspondence is kept only by assignment code.
''' </summary>
<Serializable> Public Class c_GAS
    Public Safety As Integer
    Public fg As Integer
    Public TD As Integer
    Public QB As Integer
    Public [Def] As Boolean
    Public Qtr As Integer
    Public Sec As Integer

End Class

<Serializable> Public Class c_GameMVP
    Public win As Integer
    Public GAQB As Integer
    Public GATD As Integer
    Public GAFG As Integer
    Public GAQtr As Integer
    Public GASec As Integer
    Public LastTD As Integer
    Public LastFG As Integer
    Public LastQB As Integer
    Public LastSAF As Integer
    Public LastDef As Boolean
    Public LastST As Boolean
    Public DefTD As Boolean
    Public STTD As Boolean
    Public GASaf As Integer
    Public MVPPlayer As Integer
    Public MVPTeam As Integer
    ''' <summary>
    ''' MVPStats(25) holds 26 Integers at indexes 0 to 25.
    ''' </summary>
    Public MVPStats(25) As Integer
End Class
''' <summary>
''' WindS, WindD, Temp, OutTemp, Rain, sNoW and Cloud are bare Integers with no validation, so their
''' ranges are whatever the assigning code supplies.
''' </summary>
<Serializable> Public Class c_GAWeather
    Public Dome As Boolean
    Public WindS As Integer
    Public WindD As Integer
    Public WetToday As Boolean
    Public Temp As Integer
    Public OutTemp As Integer
    Public Rain As Integer
    Public sNoW As Integer
    Public Cloud As Integer
End Class
''' <summary>
''' Every Integer here starts at 0 and Half1 at False, so a fresh record looks identical to one
''' whose fields were set to those values on purpose.
''' </summary>
<Serializable> Public Class c_InjDB
    Public id As Integer
    Public UID As Integer
    Public PosID As Integer
    Public pos As Integer
    Public Week As Integer
    Public Team As Integer
    Public Reason As Integer
    Public Out As Integer
    Public ShowOut As Integer
    Public Weekback As Integer
    Public RealOut As Integer
    Public Match As Integer
    Public Half1 As Boolean


End Class
''' <summary>
''' Since this is a class, c_GA.GADrive stores references: changing a c_BigDrive after adding it
''' changes the stored entry too, and adding the same instance twice makes both entries one object.
''' </summary>
<Serializable> Public Class c_BigDrive
    Public Team As Integer
    Public StartTime As Integer
    Public TimePoss As Integer
    Public DriveBegan As Integer
    Public NoOfPlays As Integer
    Public YardsGained As Integer
    Public Result As Integer
    Public Qtr As Integer
    Public Score As Boolean
    Public D1 As Integer
    Public KOPen As Boolean
    Public Kneel As Boolean
End Class
''' <summary>
''' Many names repeat fields of c_Play, such as TD, SAF, Good, FGLength and PenLength, but the two
''' are unrelated types, so filling a c_PBP from a c_Play means assigning each field separately.
''' </summary>
<Serializable> Public Class c_PBP
    Public UPNO As Integer
    Public LastQB As Integer
    Public BigHurryUp As Boolean
    Public SlowHurryUp As Boolean
    Public BigSlowHurryUp As Boolean

    Public OLPass As Boolean
    Public EZ As Boolean
    Public PenRet As Integer
    Public FumblePlayer As Integer
    Public FumblePlayerRec As Integer
    Public BlockPlayer As Integer
    Public OffScoreAfter As Integer
    Public DefScoreAfter As Integer
    Public DefLine As Integer
    Public FumbleOB As Boolean
    ''' <summary>
    ''' Form, OffT and DefT have no initializer and start as Nothing.
    ''' </summary>
    Public Form As String
    Public Seconds As Integer
    Public Slapped As Boolean
    Public FakePunt As Boolean
    Public FakeFG As Boolean
    Public LateralKOR As Integer
    Public Flea As Integer
    Public InjuryNumber As Integer
    Public InjuryType As Integer
    Public FumbledHandOff As Boolean
    Public FumbledSnap As Boolean
    Public LateralYds As Integer
    Public LateralWR As Integer
    Public LateralInt As Integer
    Public QBPass As Boolean
    Public UP As Boolean
    Public OffT As String
    Public DefT As String
    Public OffPts As Integer
    Public DefPts As Integer
    Public HailMary As Boolean
    Public NoPlay1 As Boolean
    Public PT2 As Boolean
    Public OSKR As Boolean
    Public SlowDown As Boolean
    Public Hurry As Boolean
    Public Timeout As Integer
    Public Fumble As Boolean
    Public PenKO As Boolean
    Public KickOB As Boolean
    Public Team As Integer
    Public Down As Integer
    Public ToGo As Integer
    Public RBPass As Boolean
    Public YardLine As Integer
    Public Time As Integer

    Public FinalYL As Integer
    Public Defense As Integer
    Public QB As Integer
    Public Qtr As Integer
    Public Player As Integer
    Public Play As Integer
    Public PlayNumber As Integer
    Public Yards As Integer
    Public FirstDown As Boolean
    Public FirstDownNo As Integer
    Public FirstDownByPen As Integer
    Public TD As Boolean
    Public KickDist As Integer
    Public Good As Boolean
    Public InterceptedBy As Integer
    Public InterceptedYds As Integer
    Public IntTD As Boolean
    Public IntSaf As Boolean
    Public Fumbles As Boolean
    Public FumbleLost As Boolean
    Public FumbleYds As Integer
    Public FumbleSpot As Integer
    Public FumbleTD As Boolean
    ''' <summary>
    ''' FumbleTeam is the only field in this class given a non-default start; -1 lies outside the 0
    ''' and 1 indexes used by the two-slot arrays, so a new entry does not already name index 0.
    ''' </summary>
    Public FumbleTeam As Integer = -1
    Public FumbleSaf As Boolean
    Public ReturnedBy As Integer
    Public SackedBy As Integer
    Public ReturnYds As Integer
    Public ReturnTD As Boolean
    Public ReturnSaf As Boolean
    Public TB As Boolean
    Public FCTB As Boolean
    Public SAF As Boolean
    Public KickPen As Boolean
    Public OB As Boolean
    Public Flag As Boolean
    Public PenTeam As Integer
    Public PenLength As Integer
    Public PenNo As Integer

    Public Blocked As Boolean
    Public fc As Boolean

    Public PenEnforced As Integer
    Public NoPlay As Boolean
    Public PuntOB As Boolean
    Public FGLength As Integer
    Public PT2Player As Integer
    Public ProperReturn As Integer
    Public PT2PlayerNonID As Integer
    ''' <summary>
    ''' Pt2Def is Boolean here but Integer in c_Play, so copying between them converts: 0 becomes
    ''' False and any nonzero value True, while True converts back to -1 in Visual Basic.
    ''' </summary>
    Public Pt2Def As Boolean
    Public OT1stPlay As Boolean
    Public FumbleYardsAdjust As Integer


End Class
<Serializable> Public Class c_FilmHeader
    Public ScoringQTR As Integer
    ''' <summary>
    ''' TeamPts(5, 1) is 6 × 2, PenFlags(3, 1) is 4 × 2 and Timeouts(1) has two slots.
    ''' </summary>
    Public TeamPts(5, 1) As Integer
    Public TeamLeft(1) As Boolean
    Public NeedXP As Boolean
    Public ThisPlay As Integer
    Public PenFlags(3, 1) As Integer
    Public Timeouts(1) As Integer
    Public D_Plays As Integer
    Public D_Began As Integer
    Public D_Poss As Integer
    ''' <summary>
    ''' Defense and TableRes are declared without New, so they are Nothing on every new header and
    ''' must be assigned before their fields are read.
    ''' </summary>
    Public Defense As c_Def
    Public CommStart As Integer
    Public CommFinish As Integer
    Public PBP As Integer
    ''' <summary>
    ''' Dice(10) is an array of 11 c_Dice references, each Nothing until a c_Dice is stored in that
    ''' slot; PTComm(4) likewise holds five Strings that start as Nothing.
    ''' </summary>
    Public Dice(10) As c_Dice
    Public PTComm(4) As String

    Public table As Integer
    Public TableRes As c_TableRes


End Class
''' <summary>
''' Has the same field names and types, in the same order, as c_TableDes; c_FilmHeader.TableRes uses
''' this type while c_Game.TableRes uses c_TableDes, and since neither converts to the other, moving
''' values between them needs a field-by-field copy.
''' </summary>
<Serializable> Public Class c_TableRes
    Public OrigRat As Integer
    Public OrigDR As Integer
    Public FinalRating As Integer
    Public FinalLine As Integer
    Public RunType As Integer
    Public OrigRat_Return As Integer
    Public OrigDR_Return As Integer
    Public FinalRating_Return As Integer
    Public FinalLine_Return As Integer

    Public LGD As Boolean
    Public LG As Boolean
End Class
''' <summary>
''' Used both as c_FilmHeader.Defense, which starts Nothing, and as c_Game.Defense, which is created
''' with New; assigning one to the other shares a single object rather than copying it, so later
''' changes show through both.
''' </summary>
<Serializable> Public Class c_Def
    Public D2TE As Boolean
    Public DDefense As Integer
    Public DRunKey As Integer
    Public DPasskey As Integer
    Public PassKey As Integer
    Public RunKey As Integer
    ''' <summary>
    ''' DC(2) holds three Integers at indexes 0 to 2.
    ''' </summary>
    Public DC(2) As Integer
    Public DNote As Integer
    Public D2DB As Boolean
    Public DPassKey2DB As Integer
    Public DAdj As Integer
    Public NOTEAdj As Boolean
    Public RunBlitz As Boolean
    Public DDirection As Integer
    Public Outside As Boolean
    Public IRK As Boolean
    Public ORK As Boolean
    Public TRP As Boolean
    Public AGG As Boolean
    Public ZoneSwitch As Boolean
    Public PuntReturn As Integer
    Public BLT As Boolean
    Public ShadowQB As Boolean
End Class
''' <summary>
''' Element type of both c_FilmHeader.Dice and c_Game.PlayDice; storing the same instance in both
''' places shares it, so a change made through one is seen through the other.
''' </summary>
<Serializable> Public Class c_Dice
    Public Dice1 As Integer
    Public Dice2 As Integer
    Public Dice3 As Integer
    Public Dice4 As Integer
    Public Title As String

End Class
''' <summary>
''' c_CommDetail has similar colour, sound and delay fields, but its Delay is Single while GFDelay
''' is Integer, so copying GFDelay across widens exactly and copying back needs a narrowing
''' conversion that rounds.
''' </summary>
<Serializable> Public Class c_FilmComm
    Public GF_Colour As Long
    Public GF_Sound As Integer
    Public GFDelay As Integer
    Public Store As String

End Class
''' <summary>
''' Tot and Index are plain Collection(Of Integer), which raises no change notifications, unlike the
''' ObservableCollection fields elsewhere; both start empty rather than Nothing and accept duplicate
''' values.
''' </summary>
<Serializable> Public Class c_CommH
    Public Dir As String
    Public File As String
    Public [Section] As String
    Public Tot As New System.Collections.ObjectModel.Collection(Of Integer)
    Public Index As New System.Collections.ObjectModel.Collection(Of Integer)
End Class
<Serializable> Public Class c_CommD
    Public Des As String
    Public Time As Integer
    Public Sound As Integer
    Public No As Integer
End Class
<Serializable> Public Class c_TableDes
    Public OrigRat As Integer
    Public OrigDR As Integer
    Public FinalRating As Integer
    Public FinalLine As Integer
    Public RunType As Integer
    Public OrigRat_Return As Integer
    Public OrigDR_Return As Integer
    Public FinalRating_Return As Integer
    Public FinalLine_Return As Integer

    Public LGD As Boolean
    Public LG As Boolean
End Class
<Serializable> Public Class c_SHowStats
    Public Catches As Boolean
    Public YRec100 As Boolean
    Public YRec200 As Boolean
    Public YRec300 As Boolean
    Public YPass300 As Boolean
    Public YPass400 As Boolean
    Public YPass500 As Boolean
    Public YR100 As Boolean
    Public YR200 As Boolean
    Public YRQB100 As Boolean
    Public FGMiss As Boolean
    Public Score As Integer
    Public Punt As Boolean
    Public Ints As Boolean
    Public Sacks As Boolean
    Public QBTD As Boolean
    Public RBTD As Boolean
    Public WRTD As Boolean
    Public YRec1000 As Boolean
    Public YRush1000 As Boolean
    Public YRush2000 As Boolean
    Public YPass3000 As Boolean
    Public YPass4000 As Boolean
    ''' <summary>
    ''' Turnover(1) gives two Boolean slots at 0 and 1; every other field here is a single flag
    ''' except Score, which is an Integer.
    ''' </summary>
    Public Turnover(1) As Boolean
End Class
''' <summary>
''' An_Pass(20) holds 21 Singles at indexes 0 to 20; c_Game creates one instance through its Analyst
''' field.
''' </summary>
<Serializable> Public Class c_Analyst
    Public An_Pass(20) As Single

End Class
''' <summary>
''' Every array here has upper bound 3, so each holds four Integers at indexes 0 to 3;
''' c_Game.Preview(1) holds two references that start as Nothing, so each c_Preview must be created
''' before use.
''' </summary>
<Serializable> Public Class c_Preview
    Public QB(3) As Integer
    Public QBRun(3) As Integer
    Public RBRun(3) As Integer
    Public RBPass(3) As Integer
    Public RecPass(3) As Integer
    Public Kicker(3) As Integer
    Public Punter(3) As Integer
    Public KR(3) As Integer
    Public PR(3) As Integer
    Public OL(3) As Integer
    Public DL(3) As Integer
    Public LB(3) As Integer
    Public DB(3) As Integer

End Class
<Serializable> Public Class c_Game
    Public Last15 As Boolean
    Public NeedWeather As Boolean
    Public NeedOverlay As Boolean
    Public XPAdjust As Boolean = False
    ''' <summary>
    ''' System.Windows.Point is a structure, so reading an item from Mud returns a copy; changing X
    ''' or Y on that copy leaves the stored point unchanged until the item is written back by index.
    ''' </summary>
    Public Mud As New System.Collections.ObjectModel.Collection(Of System.Windows.Point)
    Public PCallXP As Boolean = False
    Public ForceAutoPlay As Boolean
    Public InternetUpdate As Boolean
    Public RBBoost(1) As Boolean
    Public RecBoost(1) As Boolean
    Public OpeningComm As Boolean = False
    Public StopViewing As Boolean = False
    Public Started As Boolean = False
    Public DefShowing As Boolean
    Public StadiumShowing As Integer
    Public Preview(1) As c_Preview
    Public PreviewScore(1) As Single
    Public ShowingPenalty As Boolean
    Public NeedToss As Boolean
    Public DiceH As Integer
    Public Table As Integer
    ''' <summary>
    ''' TableRes is created here as a c_TableDes, while c_FilmHeader stores the same values as a
    ''' c_TableRes, so moving them into a header requires copying field by field.
    ''' </summary>
    Public TableRes As New c_TableDes

    Public AutoPlay As Boolean
    Public NoInGameInj As Integer
    Public InjString(1) As String
    Public YearGame As Boolean
    ''' <summary>
    ''' Teams, Players, Profile and DefProfile are two-slot arrays of class references, all Nothing
    ''' on a new c_Game; code must create each element, for example Teams(0) = New c_GameTeams,
    ''' before reading its fields.
    ''' </summary>
    Public Teams(1) As c_GameTeams
    Public Players(1) As c_GamePlayers
    Public NoRatt(1) As Integer
    Public UseXDB As Boolean
    ''' <summary>
    ''' QBByQtr(4, 1) is 5 × 2, with rows 0 to 4.
    ''' </summary>
    Public QBByQtr(4, 1) As Integer
    Public QB(1) As Integer
    Public Punt(1) As Integer
    Public Kick(1) As Integer
    Public KOKick(1) As Integer
    Public PATKick(1) As Integer
    Public OKick(1) As Integer
    Public OKOKick(1) As Integer
    Public OPATKick(1) As Integer
    Public OPunt(1) As Integer
    ''' <summary>
    ''' Weather(9, 3) is 10 × 4 = 40 Singles, while c_GameTeams.Weather(9) is a single row of 10.
    ''' </summary>
    Public Weather(9, 3) As Single
    Public WeatherR(1) As Single
    Public Gap(1) As Single
    Public WeatherRun(1) As Single
    Public TTAdj(1) As Single
    Public TTDAdj(1) As Single
    Public RB(1, 3) As Integer 'RB 1 is QB, 2 is other RB, 1 is EXTRA RB
    ''' <summary>
    ''' WR(1, 5) is 2 × 6 and TE(1, 2) is 2 × 3; their first index stays 0..1 like the other
    ''' two-slot arrays.
    ''' </summary>
    Public WR(1, 5) As Integer 'WR 1 to 4
    Public TE(1, 2) As Integer
    Public Poss As Integer
    Public Formation(1, 3) As Integer ' 1 is offense
    Public RBBlock As Integer
    Public TimeOuts(1) As Integer 'Home and away
    Public FormationSet As Boolean
    Public ActualQuarters As Integer
    Public ScoringQtr As Integer
    Public Seconds As Integer
    Public PenCheck As Integer
    Public YardLine As Integer
    Public FGDist As Integer
    Public TDValue As Integer
    Public RestBase As Integer
    Public Attendance As Integer
    ''' <summary>
    ''' Play is created once with the c_Game; assigning a New c_Play resets every field to its
    ''' declared start, including a fresh ShowStats, while reusing the instance keeps whatever
    ''' earlier code stored.
    ''' </summary>
    Public Play As New c_Play
    Public Comm As New System.Collections.ObjectModel.ObservableCollection(Of c_CommDetail)
    Public LastManTeam As Integer '0 = Home, 1 = Away
    Public AdjustAI(1, 1) As Boolean
    Public ClutchTeam As Integer
    Public ClutchDiff As Single
    Public SOSTeam As Integer
    Public SOSDiff As Integer
    ''' <summary>
    ''' QBHurOrig and QBSackOrig have the same 9-by-2 shape as c_GA.Pts.
    ''' </summary>
    Public QBHurOrig(8, 1) As Integer
    Public QBSackOrig(8, 1) As Integer
    Public Clutch As Boolean
    Public Profile(1) As c_GameProfile
    Public DefProfile(1) As c_GameProfileD

    Public Outside As Boolean

    Public Viewing As Boolean
    Public sHurry(1) As Boolean
    Public Hurry(1) As Boolean
    Public AllOver As Boolean
    Public PCall As Boolean
    Public ShowDef As Boolean
    Public BlockPC As Boolean
    Public PlayInProgress As Boolean
    Public ToGo As Integer
    Public Down As Integer
    Public SlowDown(1) As Integer
    Public TE3(1) As Boolean
    Public OptionPlay As Integer
    Public WildCat As Boolean
    ''' <summary>
    ''' Defense exists from construction, unlike c_FilmHeader.Defense, so its fields can be read on
    ''' a fresh c_Game without a Nothing check.
    ''' </summary>
    Public Defense As New c_Def
    Public HurryPlays As Integer
    Public PoochPunt As Boolean
    Public POB As Boolean
    Public PBPNo As Integer

    Public PlayAction As Boolean
    Public OldPoss As Integer
    Public IntSafety As Boolean

    Public Inside As Boolean
    Public Delay As Boolean
    Public MaxP As Boolean

    Public Pace(1) As Integer
    Public PoochPuntID As Integer
    Public ClockWatch(1) As Boolean

    Public Score As Boolean
    Public SafOnKO As Boolean
    Public Safety As Boolean
    Public PlayType As Integer
    Public Play24 As Boolean
    Public OT1st As Integer
    Public KoType As Integer
    Public KickedXP As Boolean
    Public JustKickedOff As Boolean
    Public FullPlay As Boolean
    Public ClockStopped As Boolean
    ''' <summary>
    ''' Dice(4) is five plain Integers and is separate from PlayDice, which holds c_Dice objects;
    ''' writing to one does not update the other.
    ''' </summary>
    Public Dice(4) As Integer
    Public DefIO(1) As Boolean
    Public UP As Integer
    Public Left(1) As Boolean 'True if team left stadium
    Public OSK As Boolean ' True if on side kick ( >5 applies)

    Public NewSpeech As Integer
    Public EndDrive As Integer
    Public PassCatch As Integer
    Public InjuryTeam As Integer
    Public ForcedTO As Boolean
    Public LockFormation As Boolean
    Public NeedMVPTime As Boolean
    Public OTPoss(1) As Integer
    Public HoldRetYds As Integer
    Public LastTime As Integer
    Public NeedCommercial As Boolean
    Public OT1stPlay As Boolean
    Public NewQTR As Boolean
    Public ActQtrs As Integer
    Public Finished As Boolean
    Public ScoringPts As Integer
    Public ScoringTeam As Integer
    Public ScoringUID As Integer
    Public JustScored As Boolean
    Public NQHurry(1) As Boolean
    Public Toss As Integer

    Public KickOff As Integer
    ''' <summary>
    ''' Prev_RB, Prev_WR and Prev_TE are one-dimensional with upper bounds 3, 5 and 2, matching the
    ''' second dimensions of RB, WR and TE, so one row of those arrays fits element for element.
    ''' </summary>
    Public Prev_RB(3) As Integer
    Public Prev_WR(5) As Integer
    Public Prev_TE(2) As Integer
    Public Prev_QB As Integer
    Public Prev_K(3) As Integer
    Public Prev_P As Integer
    Public PrevxDB As Boolean
    Public Prev_TE3 As Boolean
    Public Lead(1) As Integer 'Defense for All


    Public Analyst As New c_Analyst
    Public OldSeconds As Integer
    Public OQB(1) As Integer
    Public HoldInj(1) As String
    Public Animate As Integer
    Public AnimateP As Integer
    Public AnimateP1 As Integer
    Public AnimateT As Integer
    Public Internet As New c_GameInternet
    Public Archived As Boolean

    Public PenDisplay As Integer
    Public KickMod As Integer
    Public LastManTired As Integer
    Public LastManStandingPos As Integer
    Public LastManStanding As Integer
    Public WhichTime As Integer
    Public JustKickedFG As Boolean
    Public ReturnFG As Integer
    Public NoEndDrive As Boolean
    Public NeedFight As Boolean
    Public FreeKick As Boolean
    Public QBAlreadyInjured As Boolean
    Public AIOverRide As Integer
    Public AIPenDecision As Integer
    Public DiceToggle As Boolean
    Public PlayDice As New System.Collections.ObjectModel.ObservableCollection(Of c_Dice)
    Public SDOffense As Boolean
    Public ShowComm As Boolean
    Public PenShowing As Boolean
    Public CWShowing As Boolean
    Public NeedQBRun As Boolean
    Public AIRunForce As Boolean
    Public AIRunStop As Integer
    Public TeamShowing As Integer
    Public Trick(1) As Integer
    Public FirstPunt(1) As Boolean
    Public SwitchDC As Boolean
    Public BlitzAdj As Integer
    Public NeedThrowOB As Boolean
    Public DOG As Boolean
    Public AIRunRN As Integer
    Public APNo As Integer
    Public IRN As String
    ''' <summary>
    ''' OSK1 and OSK2 are set to 0 explicitly, which is the same value an Integer field has without
    ''' an initializer.
    ''' </summary>
    Public OSK1 As Integer = 0
    Public OSK2 As Integer = 0
End Class
<Serializable> Public Class c_Play
    ''' <summary>
    ''' TEEffect = False matches the Boolean default, so it behaves like every other uninitialized
    ''' flag here.
    ''' </summary>
    Public TEEffect As Boolean = False
    Public OffSent As Boolean
    Public ToGoAdj As Integer
    Public PenD1 As Boolean
    Public RBRest As Integer
    Public IntoRedZone As Boolean
    Public AIKneel As Boolean
    Public WRRest As Integer
    Public Hurried As Boolean
    Public xTRP As Integer
    Public TempOB As Boolean
    Public DefAdj As Integer
    ''' <summary>
    ''' CompDice(3) holds four Integers and DefPlayer(4) holds five, both starting at zero.
    ''' </summary>
    Public CompDice(3) As Integer
    Public PuntReceiver As Integer
    Public BlockPlayerPos As Integer
    Public BlockPlayerName As String
    Public BlockPlayerNameS As String
    Public XP As Boolean
    Public RunLGSaved As Integer
    Public RKDice As Integer
    Public PuntInj As Boolean
    Public CommSackDummy As Integer
    Public DefPlayer(4) As Integer
    Public BBPlayer As Integer
    Public PoochUID As Integer
    Public DCRB As Boolean
    Public ForceHM As Boolean
    Public PenString As String
    Public OldLength As Integer
    Public FumbleYdsByOrig As Integer
    Public BlockPlayer As Integer
    Public PuntOB As Boolean
    Public Punter As Integer
    Public Player_Stuff As Integer
    Public Player_Hurry As Integer
    Public Player_PD As Integer
    Public QBInj As Integer
    Public FGLength As Integer
    Public SlowDownPlay As Boolean
    Public SlowDownTiming As Boolean
    Public Hurry As Boolean
    Public Player_Tackle As Integer
    Public CommSackPlayer As Integer
    Public LastManTO As Boolean
    Public PlayerSack As Integer
    ''' <summary>
    ''' Flags(3, 2) gives rows 0 to 3 and columns 0 to 2, so 12 Integer slots.
    ''' </summary>
    Public Flags(3, 2) As Integer 'A1,D1,PM1,A2,D2,PM2,A3,D3,PM3
    Public BLKTD As Boolean
    Public FG As Boolean
    Public HoldSaf As Boolean
    Public SOF As Integer
    Public DefDecline As Boolean
    Public SpeechNo As Integer
    Public SpeechPen As Integer
    Public DummyPI As Integer

    Public PuntLength As Integer
    Public ClutchDef As Boolean
    Public IntoEZ As Boolean

    Public Audible As Boolean

    Public Incomplete As Boolean
    Public Complete As Boolean

    Public VeryOriginalQB As Integer
    Public ActualPlayTime As Integer
    Public Spiked As Boolean
    Public OffTO(1) As Boolean
    Public BBEffect As Boolean
    Public FBEffect As Boolean
    ''' <summary>
    ''' ShowStats is created with each c_Play, so a new c_Play also starts a new c_SHowStats with
    ''' every flag False.
    ''' </summary>
    Public ShowStats As New c_SHowStats
    Public FGBlocked As Boolean

    Public CanTO As Boolean
    Public OriginalQB As Integer
    Public PassReason As Integer
    Public Tipped As Boolean
    Public ChooseOBP As Boolean
    Public Player_Assist1 As Integer
    Public ClutchOff As Boolean
    Public ShadowFail As Boolean
    Public Player_Assist As Integer
    Public originalResult As Integer

    Public ChooseOBR As Boolean
    Public YardAdded As Integer
    Public Stuff As Boolean
    Public Weather_RushSlip As Integer

    Public PassOutside As Boolean
    Public CommSackPlayerUID As Integer
    Public CommSackDummyUID As Integer
    Public FumbYL As Integer
    Public Slapped As Boolean

    Public TOYL As Integer
    Public IntTD As Boolean
    Public PlayerInt As Integer
    Public NoShowFumblePlay As Boolean
    Public LateralFumbled As Boolean
    Public Pt2Def As Integer

    Public FumbleYardsAdjust As Integer
    Public FX As Integer
    Public FC As Boolean
    Public Muff As Boolean
    Public PassTD As Boolean
    Public LateralYds As Integer
    Public Weather_Fumble As Boolean
    Public SafToDef As Boolean
    Public ReturnSide As Integer 'Left = 0, Left Middle =1  Right Middle = 2, Right = 3, No Return = 4

    Public LateralPlayer As Integer
    ''' <summary>
    ''' KORec(2), CB_WR(2) and CB(2) hold three Integers each, at indexes 0 to 2.
    ''' </summary>
    Public KORec(2) As Integer
    Public KOReceiver As Integer
    Public RetYL As Integer
    Public ReturnYds As Integer
    Public SquibRec As Boolean
    Public ThisPlay As Integer
    Public NeedXP As Boolean
    Public CB_WR(2) As Integer
    Public CB(2) As Integer
    Public CB_WR3 As Integer
    Public CB3 As Integer
    Public SDCB As Integer


    Public PlayNumber As Integer
    Public PuntReturn As Integer
    Public PassLength As Integer
    Public Good As Boolean
    Public COP As Boolean
    Public Player As Integer
    Public GoForEZ As Boolean
    Public TB As Boolean
    Public FCTB As Boolean
    Public SpecialTeam As Boolean
    Public PlayType As Integer
    Public PlayOB As Boolean
    Public OriginalYardLine As Integer
    Public OriginalPoss As Integer
    Public OldPoss As Integer
    Public OB As Boolean
    Public NoPlay As Boolean
    Public OriginalToGo As Integer
    Public OriginalDown As Integer
    Public FlagDown As Boolean
    Public KOLength As Integer
    Public KickAdj(3) As Integer
    Public PenTeam As Integer
    Public NoPens As Integer
    Public KickOB As Boolean
    Public PenNo As Integer
    Public OSKR As Boolean
    Public NewFlagWhen As Integer
    Public NewFlagThrown As Integer
    Public ReturnPenHalf As Boolean
    Public PenReturn As Integer
    Public KOPen As Boolean
    Public HoldingPen As Boolean
    Public TD As Boolean
    Public RushTD As Boolean
    Public SAF As Boolean
    Public PenLength As Integer
    Public NoShowFumble As Boolean
End Class
''' <summary>
''' Score(1) and Timeout(1) hold two Integers each; TimeString and DownString start as Nothing.
''' </summary>
<Serializable> Public Class c_LUD
    Public Score(1) As Integer
    Public Timeout(1) As Integer
    Public TimeString As String
    Public DownString As String
End Class
''' <summary>
''' Its nine Integer fields reuse names and types from c_GameProfile, but it does not inherit from
''' it, so a c_GameProfileD cannot be passed where a c_GameProfile is expected.
''' </summary>
<Serializable> Public Class c_GameProfileD
    Public QB As Integer
    Public QBL As Integer
    Public QBI As Integer
    Public QBS As Integer
    Public QBM As Integer
    Public RB As Integer
    Public OFumble As Integer
    Public Pen As Integer
    Public CG As Integer
End Class
<Serializable> Public Class c_GameProfile
    Public QB As Integer
    Public QBL As Integer
    Public QBI As Integer
    Public QBS As Integer
    Public QBM As Integer
    Public RB As Integer
    ''' <summary>
    ''' Only KThreat, PThreat, KRThreat and PRThreat are initialized; QBThreat, RBThreat, WRThreat,
    ''' IDThreat, SDThreat and DefThreat start as Nothing, so calling Length on them before
    ''' assignment throws.
    ''' </summary>
    Public QBThreat As String
    Public RBThreat As String
    Public WR As Integer
    Public WRThreat As String
    Public KThreat As String = ""
    Public PThreat As String = ""
    Public KRThreat As String = ""
    Public PRThreat As String = ""
    Public fg As Integer
    Public FGL As Integer
    Public Punt As Integer
    Public KR As Integer
    Public KRT As Integer
    Public PRT As Integer
    Public PR As Integer
    Public RD As Integer
    Public PD As Integer
    Public LPD As Integer
    Public id As Integer
    Public IDThreat As String
    Public sD As Integer
    Public SDThreat As String
    Public DefThreat As String
    Public OFumble As Integer
    Public DFumble As Integer
    Public DFumbleL As Integer
    Public Pen As Integer
    Public CG As Integer

End Class
<Serializable> Public Class c_CommDetail
    Public Store As String
    Public Colour As Long
    Public Sound As Integer
    Public Delay As Single
    Public Shown As Boolean
End Class
<Serializable> Public Class c_RatingStats
    Public RPC As Single
    Public PC As Single
    Public YPC As Single
    Public IntP As Single
    Public SackP As Single
    Public TDP As Single
    Public FumbAvg As Single
    Public FumbLost As Single
    Public PenG As Single
End Class

''' <summary>
''' Mostly Single values, except Yds, which is a String, and Pen, which is an Integer; c_GameTeams
''' creates two separate instances, Ratings and NewRatings, which stay independent unless one
''' reference is assigned over the other.
''' </summary>
<Serializable> Public Class c_GameRatings
    Public OffFumb As Single
    Public OffFumbL As Single
    Public RunDef As Single
    Public PC As Single
    Public LPD As Single
    Public Intercept As Single

    Public Sack As Single
    Public MLPD As Single
    Public Yds As String
    Public Pen As Integer
    Public DefFumb As Single
    Public DefFumbL As Single
    Public YPP As Single
    Public CGF As Single
End Class
<Serializable> Public Class c_GameTeams
    Public MrHill As Integer
    Public MrHillOld As Integer


    Public DLFormation As Integer
    Public LBFormation As Integer
    Public DBFormation As Integer
    ''' <summary>
    ''' OLStarters, DLStarters, LBStarters and DBStarters each have upper bound 5, giving six slots
    ''' at 0 to 5.
    ''' </summary>
    Public OLStarters(5) As Integer
    Public DLStarters(5) As Integer
    Public LBStarters(5) As Integer
    Public DBStarters(5) As Integer
    Public AIToss As Boolean
    Public ConsecutiveRuns As Integer
    Public APFreq As Single
    Public ConsecutiveRunner As Integer
    Public ConsecutiveRunnerRuns As Integer

    Public Plays As Integer
    Public PassFreq As Integer
    Public RunCount As Integer
    Public OptionPlayCount As Integer
    ''' <summary>
    ''' The Collection(Of Integer) number lists start empty and keep insertion order; Collection
    ''' accepts duplicates, so nothing here prevents the same number being added twice.
    ''' </summary>
    Public QBNos As New System.Collections.ObjectModel.Collection(Of Integer)
    Public RBNos As New System.Collections.ObjectModel.Collection(Of Integer)
    Public RecNos As New System.Collections.ObjectModel.Collection(Of Integer)
    Public KickNos As New System.Collections.ObjectModel.Collection(Of Integer)
    Public PuntNos As New System.Collections.ObjectModel.Collection(Of Integer)
    Public PRNos As New System.Collections.ObjectModel.Collection(Of Integer)
    Public KRNos As New System.Collections.ObjectModel.Collection(Of Integer)
    Public DefNos As New System.Collections.ObjectModel.Collection(Of Integer)
    ''' <summary>
    ''' PassMatrix(24, 11) is 25 × 12 = 300 Longs.
    ''' </summary>
    Public PassMatrix(24, 11) As Long

    Public Year As Integer '1990-1999,2000,2010
    Public LPAvailable As Boolean

    Public Ratings As New c_GameRatings
    Public NewRatings As New c_GameRatings
    Public WHRZ As Integer
    Public Type As Integer
    Public Center As Integer
    Public BlockingLevel As Integer
    Public FL50 As Boolean
    Public WHTotal As Integer
    Public AIOff As Boolean
    Public AIDef As Boolean
    Public ID As Integer
    Public NickAll As Boolean

    ''' <summary>
    ''' MaxSY starts at 10 and ZeroTE at True instead of the type defaults, so a fresh c_GameTeams
    ''' already carries these values.
    ''' </summary>
    Public MaxSY As Integer = 10
    ''' <summary>
    ''' Space(255) makes InGameInj 255 space characters, so its Length is 255 rather than 0 before
    ''' anything is written to it.
    ''' </summary>
    Public InGameInj As String = Space(255)

    Public ZeroTE As Boolean = True
    Public Navy As Boolean

    ''' <summary>
    ''' OffNew(14) holds fifteen Strings that start as Nothing; AvgQB(5) holds six Integers.
    ''' </summary>
    Public OffNew(14) As String
    Public AvgQB(5) As Integer
    Public Y50 As Boolean
    ''' <summary>
    ''' The Last history strings start with lengths fixed by their literals: 10 for Last10Blitz and
    ''' the three Last4 RunDef strings, 3 for Last3Blitz, 2 for Last231Pass, 4 spaces for Last4APRK
    ''' and 5 for the rest. Strings are immutable, so changing one character builds a new String
    ''' that must be assigned back, and indexing with Mid or Chars must stay within the current
    ''' length.
    ''' </summary>
    Public Last10Blitz As String = "0000000000"
    Public Last3Blitz As String = "000"
    Public Last5Pass As String = "00000"
    Public Last5Run As String = "00000"
    Public Last5Run1 As String = "00000"
    Public Last5Run2 As String = "00000"
    Public Last5Run3 As String = "00000"
    Public Last5RunInside As String = "00000"
    Public Last4APRK As String = "    "
    Public Last4D1RunDef As String = "0000000000"
    Public Last4D2RunDef As String = "0000000000"
    Public Last4D3RunDef As String = "0000000000"
    Public Last5OUTOff As String = "00000"
    Public Last5OUTDef As String = "00000"
    Public Last231Pass As String = "00"
    Public Last5Draw As String = "00000"

    ''' <summary>
    ''' Weather(9) holds ten Singles and Pass(5) holds six.
    ''' </summary>
    Public Weather(9) As Single
    Public BBInGame As Boolean
    Public BB As Integer
    Public BBCount As Integer
    Public FBInGame As Boolean
    Public Games As Integer

    Public Sacks As Single
    Public Passes As Single
    Public Runs As Single

    Public RUN3 As Boolean
    Public RUN4 As Boolean
    Public PASS3 As Boolean
    Public RZRD As Single
    Public RF As Single


    Public TopWR As Integer
    Public RBKey As Integer
    Public WRKey As Integer
    Public TEKey As Integer
    Public OptionPlays As Integer
    Public Game_OffRun As Single
    Public Game_OffPR As Single


    Public Game_DefRun As Single
    Public Game_DefPC As Single
    Public Game_DefMPC As Single
    Public Game_DefLPC As Single
    Public Game_DefInt As Single
    Public Game_DefSack As Single
    Public OffRun As Single
    Public OffPR As Single


    Public DefRun As Single
    Public DefPC As Single
    Public DefMPC As Single
    Public DefLPC As Single
    Public DefInt As Single
    Public DefSack As Single

    Public AllS_OffPR As Single

    ''' <summary>
    ''' YearString is initialized, so it never starts as Nothing, unlike the uninitialized String
    ''' fields in the other classes.
    ''' </summary>
    Public YearString As String = ""
    Public MMLDiff As Integer
    Public Pass(5) As Single

    Public Recalculated As Boolean
    Public RecalculatedXP As Boolean
    Public Punt_Return As Integer
    Public Turnovers As Integer

End Class
''' <summary>
''' Wraps one Collection of c_PlayerStats created with New, so it starts empty rather than Nothing;
''' c_Game holds two of these in Players(1), and each of those must itself be created before use.
''' </summary>
<Serializable> Public Class c_GamePlayers
    Public Players As New System.Collections.ObjectModel.Collection(Of c_PlayerStats)
End Class
