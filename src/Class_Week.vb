''' <summary>
''' Holds one week's records: three MVP stat records, rookie and award slots, a two-column leader
''' table per category, and sorted lists of standout game performances. The MVP records, the leader
''' tables and the performance lists are created when their classes are constructed, so the weekly
''' update can compare against them and write into them directly.
''' </summary>
Public Class c_Week_MVP
    Public MVPO As c_Stats1_Passer
    ''' <summary>
    ''' MVPD is serialized under the XML element name FMVP, and MVPST under Searls, so renaming
    ''' these attributes changes the stored format.
    ''' </summary>
    <System.Xml.Serialization.XmlElement("FMVP")>
    Public MVPD As c_Stats1_Passer
    <System.Xml.Serialization.XmlElement("Searls")>
    Public MVPST As c_Stats1_ST

    Sub New()
        MVPO = New c_Stats1_Passer
        MVPD = New c_Stats1_Passer
        MVPST = New c_Stats1_ST
    End Sub
End Class

Public Class c_Week_Rookies
    Public Offense As New c_Stats1_Passer
    Public Defense As New c_Stats1_Def
    Public SpecialTeams As New c_Stats1_ST
End Class

Public Class c_Week_Awards
    Public SB As c_Season_SB
    Public MVP As c_Season_MVP
    Public OPOY As c_Season_Rookie
    Public OROY As c_Season_Rookie
    Public DPOY As c_Season_Rookie
    Public DROY As c_Season_Rookie
    Public STROY As c_Season_Rookie
    Public Coach As c_Season_Rookie
    Public FINROY As c_Season_Rookie
    Public CALROY As c_Season_Rookie
    Public NCAA As c_Season_NCAA
End Class

Public Class c_Week_League
    ''' <summary>
    ''' Each table is ReDim'd to (10, 1) in New. The weekly update writes ranks into rows 1 to 3,
    ''' with a player ID in column 0 and the sorted value in column 1, and leaves row 0 unused.
    ''' </summary>
    Public PassP(,) As Integer
    Public RushP(,) As Integer
    Public RecP(,) As Integer
    Public IntP(,) As Integer
    Public SackP(,) As Integer
    Public Pts(,) As Integer
    Public KR(,) As Integer
    Public PR(,) As Integer

    Sub New()
        ReDim PassP(10, 1)
        ReDim RushP(10, 1)
        ReDim RecP(10, 1)
        ReDim IntP(10, 1)
        ReDim SackP(10, 1)
        ReDim Pts(10, 1)
        ReDim KR(10, 1)
        ReDim PR(10, 1)
    End Sub
End Class

Public Class c_Week_Performance
    ''' <summary>
    ''' Each list holds four-slot records: player ID, stat value, game id and team ID. The records
    ''' are kept sorted by the stat value from highest to lowest.
    ''' </summary>
    Public Pass300 As New List(Of c_Stats1_COL)
    Public Rush100 As New List(Of c_Stats1_COL)
    Public Rec8 As New List(Of c_Stats1_COL)
    Public Int2 As New List(Of c_Stats1_COL)
    Public Sack2 As New List(Of c_Stats1_COL)
    Public FG5 As New List(Of c_Stats1_COL)
    Public KR200 As New List(Of c_Stats1_COL)
    Public PR100 As New List(Of c_Stats1_COL)
End Class
