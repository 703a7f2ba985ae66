' Shows a cheer picture over the field for one side and resumes commentary once it is done.
' ShowCheer records the side in mCheerTeam and pauses commentary. fGetCheer searches the Cheer
' pictures folder for matching bmp or jpg files and picks one at random. SetCheer sizes and shows
' that file in bdr_Referee and starts gltmr_Signal, whose Signal_Tick handler hides it again.
' glGlobal.PauseCommentary is the shared state, cleared directly when no matching file is found or
' the chosen file is missing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.IO

Module Stadium_Cheer
    ''' <summary>
    ''' The side (0 or 1) whose cheerleaders fGetCheer looks for.
    ''' </summary>
    Dim mCheerTeam As Integer

    ''' <summary>
    ''' Cheerleaders for team iT after a touchdown, when the Cheerleaders option is on. Commentary
    ''' pauses while the picture shows and Signal_Tick resumes it.
    ''' </summary>
    Public Sub ShowCheer(ByVal iT As Integer)
        If Not glUserOpt.Cheer Then Exit Sub
        mCheerTeam = iT
        glGlobal.PauseCommentary = True
        ' Without a matching picture no timer starts, so the pause is lifted here instead of in
        ' Signal_Tick.
        If Not fGetCheer() Then glGlobal.PauseCommentary = False
    End Sub

    ''' <summary>
    ''' Ends the picture SetCheer put up once gltmr_Signal has run its interval.
    ''' </summary>
    Public Sub Signal_Tick(ByVal sender As Object, ByVal e As EventArgs)
        gltmr_Signal.Stop()
        glSeasonW.bdr_Referee.Visibility = Visibility.Hidden
        glGlobal.PauseCommentary = False
    End Sub

    ''' <summary>
    ''' Returns True when at least one matching file exists. Pass 1 looks for
    ''' P_&lt;name&gt;_&lt;nickname&gt;_&lt;cName&gt;_&lt;sName&gt; for AnimateP1, or for AnimateP
    ''' when AnimateP1 is not above 0. Pass 2 uses just &lt;name&gt;_&lt;nickname&gt;. A picture
    ''' shown in pass 1 jumps to sndToIt, so team pictures are only a fallback.
    ''' </summary>
    Function fGetCheer() As Boolean
        Dim bRet As Boolean = False
        Dim sName, sTest As String
        Dim iCount As Integer

        For iStep As Integer = 1 To 2
            iCount = 0
            sName = Trim(glTeamDB(glGame(glGlobal.RTSGame).Teams(mCheerTeam).ID).Name) & "_" & Trim(glTeamDB(glGame(glGlobal.RTSGame).Teams(mCheerTeam).ID).Nickname)
            If iStep = 1 Then
                sName = "P_" & Trim(glTeamDB(glGame(glGlobal.RTSGame).Teams(mCheerTeam).ID).Name) & "_" & Trim(glTeamDB(glGame(glGlobal.RTSGame).Teams(mCheerTeam).ID).Nickname)
                If glGame(glGlobal.RTSGame).AnimateP1 > 0 Then
                    sName = sName & "_" & Trim(glUIDDB(glGame(glGlobal.RTSGame).AnimateP1).cName) & "_" & Trim(glUIDDB(glGame(glGlobal.RTSGame).AnimateP1).sName)
                ElseIf glGame(glGlobal.RTSGame).AnimateP > 0 Then
                    sName = sName & "_" & Trim(glUIDDB(glGame(glGlobal.RTSGame).AnimateP).cName) & "_" & Trim(glUIDDB(glGame(glGlobal.RTSGame).AnimateP).sName)
                Else
                    sName = ""
                End If
            End If

            If sName <> "" Then
                ' Dir is stateful: a call with a pattern returns the first match and each bare
                ' Dir() returns the next. The count therefore includes the first name, and each
                ' new pattern restarts the listing.
                sTest = Dir(glGraphicsPath & "Pictures\Cheer\" & sName & "*.bmp")
                If sTest <> "" Then
                    Do
                        sTest = Dir()
                        iCount += 1
                    Loop Until sTest = ""
                End If
                sTest = Dir(glGraphicsPath & "Pictures\Cheer\" & sName & "*.jpg")
                If sTest <> "" Then
                    Do
                        sTest = Dir()
                        iCount += 1
                    Loop Until sTest = ""
                End If

                If iCount > 0 Then
                    bRet = True
                    ' The random draw is counted down to 0 over the bmp files first, then the jpg
                    ' files. With 2 bmp files, 3 jpg files and a draw of 4, the bmp pass brings it
                    ' to 2, and the second jpg is shown.
                    iCount = fRand(iCount, 0)
                    sTest = Dir(glGraphicsPath & "Pictures\Cheer\" & sName & "*.bmp")
                    If sTest <> "" Then
                        Do
                            iCount -= 1
                            If iCount = 0 Then
                                SetCheer(glGraphicsPath & "Pictures\Cheer\" & sTest)
                                GoTo sndToIt
                            End If
                            sTest = Dir()
                        Loop Until sTest = ""
                    End If

                    sTest = Dir(glGraphicsPath & "Pictures\Cheer\" & sName & "*.jpg")
                    If sTest <> "" Then
                        Do
                            iCount -= 1
                            If iCount = 0 Then
                                SetCheer(glGraphicsPath & "Pictures\Cheer\" & sTest)
                                GoTo sndToIt
                            End If
                            sTest = Dir()
                        Loop Until sTest = ""
                    End If
                End If
            End If
        Next iStep
sndToIt:
        Return bRet
    End Function

    Sub SetCheer(ByVal sFN As String)
        With glSeasonW
            ' The border starts at 80% of the field height with a 301:181 width. A z-index of 100
            ' keeps it above the field.
            .bdr_Referee.Height = .cnv_field.ActualHeight * 0.8
            .bdr_Referee.Width = .bdr_Referee.Height * 301 / 181
            Panel.SetZIndex(.bdr_Referee, 100)
        End With
        ' A missing file ends here without starting the timer, so commentary is resumed directly.
        If File.Exists(sFN) = False Then
            glGlobal.PauseCommentary = False
            Exit Sub
        End If

        Dim bi As New BitmapImage()
        bi.BeginInit()
        bi.UriSource = New Uri(sFN)
        ' OnLoad reads the image now, so its size is known for the width below. For example, a
        ' field 500 high gives a height of 400, and a 640 by 480 picture then gives a width of
        ' about 533.
        bi.CacheOption = BitmapCacheOption.OnLoad
        bi.EndInit()
        glSeasonW.bdr_Referee.Width = glSeasonW.bdr_Referee.Height * bi.Width / bi.Height

        glSeasonW.bdr_Referee.Visibility = Visibility.Visible
        LoadBackground(sFN, glSeasonW.bdr_Referee)
        ' The picture stays up for 4 seconds, or 2 when connected with InternetSpeed set, before
        ' Signal_Tick hides it.
        Dim iSec As Integer = 4
        If glInternet.Connected And glUserOpt.InternetSpeed Then
            iSec = 2
        End If
        gltmr_Signal.Interval = New TimeSpan(0, 0, 0, iSec, 0)
        gltmr_Signal.Start()
    End Sub
End Module
