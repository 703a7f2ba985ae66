' STAND-IN for SEN10L2, the outside licence and trial sentinel that the program registers with
' (Register.vb). It can't be had here, and like every licence stand-in in this project it
' always refuses: CheckRegistration answers STATUS_EXPIRED every time, so the program runs as
' the demo. It holds the settings that Register.vb gives it and works out the two IDs that the
' registration screen shows: the machine ID from this machine's name (and the user's, with
' user-level security on) and the evaluation ID from the product's settings and that machine ID.
' No key, registration file or trial is read or accepted. Only the members the program uses.
Imports System.Security.Cryptography
Imports System.Text

Namespace SEN10L2

    Public Class Registration

        ''' <summary>
        ''' CheckRegistration's answer when the trial is over and no registration holds.
        ''' </summary>
        Public Const STATUS_EXPIRED As Integer = 3

        Public Property UserLevelSecurity As Boolean
        Public Property TrialDays As String = ""
        Public Property TrialRuns As String = ""
        Public Property RememberMID As Boolean
        Public Property UseMACAddress As Boolean
        Public Property ApplicationRental As Boolean
        Public Property LogFile As String = ""
        Public Property RentalNoticeDays As String = ""
        Public Property FileMask As String = ""
        Public Property RegistrySubkey As String = ""

        ''' <summary>
        ''' No licence server stands behind this stand-in, so no trial, rental or key is ever
        ''' accepted: every check answers that the evaluation has expired.
        ''' </summary>
        Public Function CheckRegistration() As Integer
            Return STATUS_EXPIRED
        End Function

        ''' <summary>
        ''' 32 hex digits that stay the same on this machine (for this user, with user-level
        ''' security on).
        ''' </summary>
        Public ReadOnly Property MachineID As String
            Get
                Dim sMachine As String = Environment.MachineName
                If UserLevelSecurity Then sMachine &= "\" & Environment.UserName
                Return BitConverter.ToString(Hash(sMachine)).Replace("-", "")
            End Get
        End Property

        ''' <summary>
        ''' A GUID for this product's evaluation on this machine.
        ''' </summary>
        Public ReadOnly Property EvaluationID As String
            Get
                Return New Guid(Hash(FileMask & "|" & RegistrySubkey & "|" & MachineID)).ToString.ToUpperInvariant
            End Get
        End Property

        ' The first 16 bytes of the SHA-256 of the text.
        Private Shared Function Hash(ByVal sText As String) As Byte()
            Using sha As SHA256 = SHA256.Create()
                Dim b(15) As Byte
                Array.Copy(sha.ComputeHash(Encoding.UTF8.GetBytes(sText)), b, 16)
                Return b
            End Using
        End Function

    End Class

End Namespace
