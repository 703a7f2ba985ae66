''' <summary>
''' Two serializable settings classes whose fields all carry their defaults in their declarations.
''' c_DraftOptions holds integer minimums for several positions, Single adjustment values for
''' offensive and defensive positions, and a group of auto-draft settings. c_DraftPool describes one
''' named pool: lists of season and franchise strings, offensive and defensive player records, a
''' boolean array and two fixed integer tables.
''' </summary>
<Serializable()> Public Class c_DraftOptions
    ''' <summary>
    ''' Integer minimums for seven position groups; the defaults range from 15 to 40.
    ''' </summary>
    Public QBMin As Integer = 25
    Public RBMin As Integer = 25
    Public WRMin As Integer = 15
    Public KRMin As Integer = 40
    Public PRMin As Integer = 30
    Public KMin As Integer = 20
    Public PMin As Integer = 30

    ''' <summary>
    ''' Single values per position; the defaults run from 0.7 up to 1.2.
    ''' </summary>
    Public AdjustQB As Single = 1.2
    Public AdjustRB As Single = 1
    Public AdjustWR As Single = 1
    Public AdjustTE As Single = 0.9
    Public AdjustKR As Single = 0.7
    Public AdjustPR As Single = 0.7
    Public AdjustK As Single = 0.8
    Public AdjustP As Single = 0.7

    'Defense
    Public AdjustOL As Single = 0.9
    Public AdjustDL As Single = 0.9
    Public AdjustLB As Single = 1
    Public AdjustDB As Single = 0.9

    'Things going into the auto-draft
    Public Min As Integer = 4
    Public StarterPct As Single = 0.6
    Public Off_Profile As Integer = 10
    Public Def_Profile As Integer = 10
    Public OffRun_Profile As Integer = 10
    Public OffPass_Profile As Integer = 10
    Public DefRun_Profile As Integer = 10
    Public DefPass_Profile As Integer = 10
    Public Adjust As Single = 1.15

End Class

<Serializable()> Public Class c_DraftPool
    Public Name As String
    Public FYPV As Boolean
    ''' <summary>
    ''' VB array bounds are inclusive, so PV holds 11 by 3 integers, Decade 21 flags and Nos 11
    ''' integers.
    ''' </summary>
    Public PV(10, 2) As Integer
    ''' <summary>
    ''' Every collection is created with the instance, so a new pool starts with empty lists rather
    ''' than Nothing.
    ''' </summary>
    Public Seasons As New System.Collections.ObjectModel.Collection(Of String)
    Public Franchises As New System.Collections.ObjectModel.Collection(Of String)
    Public Decade(20) As Boolean
    Public Players As New System.Collections.ObjectModel.Collection(Of c_PlayersDB)
    Public Def As New System.Collections.ObjectModel.Collection(Of c_PlayersDefDB)
    Public Nos(10) As Integer

End Class
