''' <summary>
''' Voices the scoring result of a play. Comm_Touchdown calls a touchdown, a successful try or the
''' plain yardage line. Comm_PT2 handles only the try, success or failure. Both set the film color
''' and the NewSpeech code on the current game.
''' </summary>
Module Comm_Score
    Public Sub Comm_Touchdown(Optional ByVal sWhich As Integer = -1, Optional ByVal sNoYds As Boolean = False)
        'sNoYds e.g for PR/KR TD.
        Dim m_Game As c_Game = glGame(glGlobal.RTSGame)
        If m_Game.Play.TD = True Then
            ShowComm("Other\Score", "TD", "", False, False)
            SetFilmColor(-4)
        ElseIf m_Game.Play.Good = True Then
            ' A try that has a nonzero Pt2Def is voiced as "TDXP"; otherwise it is voiced as a
            ' two-point conversion.
            If m_Game.Play.Pt2Def > 0 Then
                ShowComm("Other\Score", "TDXP", "", False, False)
            Else
                ShowComm("Other\Score", "2PT", "", False, False)
            End If
            SetFilmColor(-4)
            m_Game.NewSpeech = 6
        Else
            If m_Game.Play.SAF = False And sNoYds = False Then ShowComm("Other\Yards", "Yds", "", False, False)
        End If
        m_Game = Nothing
    End Sub
    Public Sub Comm_PT2()
        Dim m_Game As c_Game = glGame(glGlobal.RTSGame)
        If m_Game.Play.Good = True Then
            If m_Game.Play.Pt2Def > 0 Then
                ShowComm("Other\Score", "TDXP", "", False, False)
            Else
                ShowComm("Other\Score", "2PT", "", False, False)
            End If
            SetFilmColor(-4)
            m_Game.NewSpeech = 6
        Else
            ' A failed try uses film color -5 and speech code 7, instead of -4 and 6 for a
            ' success.
            ShowComm("Other\Score", "2PTNG", "", False, False)
            SetFilmColor(-5)
            m_Game.NewSpeech = 7
        End If
        m_Game = Nothing
    End Sub
End Module
