''' <summary>
''' The program's random number generator: the Mersenne Twister (MT19937) of Matsumoto and
''' Nishimura, which gives 32-bit numbers with a period of 2^19937 - 1. fRand draws every die roll
''' from glRG, one instance of this class. It uses nothing of WPF or the globals.
''' </summary>
Public Class MTRandom

    Private Const N As Integer = 624
    Private Const M As Integer = 397
    Private Const MATRIX_A As UInteger = &H9908B0DFUI
    Private Const UPPER_MASK As UInteger = &H80000000UI
    Private Const LOWER_MASK As UInteger = &H7FFFFFFFUI

    Private mt(N - 1) As UInteger
    Private mti As Integer

    ''' <summary>
    ''' True seeds from the clock, so each run rolls differently; False takes the generator's
    ''' standard seed 5489, so the rolls repeat from run to run.
    ''' </summary>
    Public Sub New(ByVal bTimeSeed As Boolean)
        If bTimeSeed Then
            init_genrand(CUInt(DateTime.Now.Ticks And &HFFFFFFFFL))
        Else
            init_genrand(5489UI)
        End If
    End Sub

    Private Sub init_genrand(ByVal s As UInteger)
        mt(0) = s
        For mti = 1 To N - 1
            mt(mti) = CUInt((1812433253UL * (mt(mti - 1) Xor (mt(mti - 1) >> 30)) + CULng(mti)) And &HFFFFFFFFUL)
        Next
    End Sub

    ''' <summary>
    ''' The next 32-bit number; all N words are regenerated once every N draws.
    ''' </summary>
    Private Function genrand_int32() As UInteger
        Dim y As UInteger
        If mti >= N Then
            For kk As Integer = 0 To N - 1
                y = (mt(kk) And UPPER_MASK) Or (mt((kk + 1) Mod N) And LOWER_MASK)
                mt(kk) = mt((kk + M) Mod N) Xor (y >> 1) Xor If((y And 1UI) = 0UI, 0UI, MATRIX_A)
            Next
            mti = 0
        End If
        y = mt(mti)
        mti += 1
        ' Tempering
        y = y Xor (y >> 11)
        y = y Xor ((y << 7) And &H9D2C5680UI)
        y = y Xor ((y << 15) And &HEFC60000UI)
        y = y Xor (y >> 18)
        Return y
    End Function

    ''' <summary>
    ''' A whole number from lo to hi, both included, each equally likely: draws at or above the
    ''' largest multiple of the range that fits in 32 bits are drawn again. A hi not above lo
    ''' gives lo.
    ''' </summary>
    Public Function genrand_intRange(ByVal lo As UInteger, ByVal hi As UInteger) As UInteger
        If hi <= lo Then Return lo
        Dim range As ULong = CULng(hi) - lo + 1UL
        Dim limit As ULong = (4294967296UL \ range) * range
        Dim r As ULong
        Do
            r = genrand_int32()
        Loop While r >= limit
        Return CUInt(lo + r Mod range)
    End Function

End Class
