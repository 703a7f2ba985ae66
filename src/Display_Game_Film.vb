Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' The game film (dp_film), opened from the box score's Film button. It steps through the
''' FilmHeader entries SetGameFilmHeader stored at each snap: the score and time-outs before the
''' play, the spot on the field, the dice and the commentary the play produced, which runs from
''' the entry's CommStart to the next entry's CommStart.
''' </summary>
Module Display_Game_Film
    Dim mFilmNo As Integer

    Public Sub SetupGameFilm()
        If glGA(glGlobal.RTSGame).FilmHeader.Count < 2 Then Exit Sub
        mFilmNo = 1
        glSeasonW.dp_boxscore.Visibility = Visibility.Collapsed
        glSeasonW.dp_film.Visibility = Visibility.Visible
        ' The film field is measured when the play is drawn, so the layout must be current.
        glSeasonW.UpdateLayout()
        ShowFilmPlay()
    End Sub

    ''' <summary>
    ''' Type 117 buttons. The tag moves through the film (FIRST, PREV, NEXT, LAST, or PREV10 and
    ''' NEXT10 a drive's length at a time) or CLOSE goes back to the box score.
    ''' </summary>
    Public Sub GameFilmButtons(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim iLast As Integer = glGA(glGlobal.RTSGame).FilmHeader.Count - 1
        Select Case CStr(CType(sender, FrameworkElement).Tag)
            Case "FIRST" : mFilmNo = 1
            Case "PREV10" : mFilmNo -= 10
            Case "PREV" : mFilmNo -= 1
            Case "NEXT" : mFilmNo += 1
            Case "NEXT10" : mFilmNo += 10
            Case "LAST" : mFilmNo = iLast
            Case "CLOSE"
                glSeasonW.dp_film.Visibility = Visibility.Collapsed
                glSeasonW.dp_boxscore.Visibility = Visibility.Visible
                Exit Sub
        End Select
        If mFilmNo < 1 Then mFilmNo = 1
        If mFilmNo > iLast Then mFilmNo = iLast
        ShowFilmPlay()
    End Sub

    Function fGetFilmBrush(ByVal iColour As Long) As Brush
        ' 0 is plain text and -1 the highlight; scores, turnovers and the penalty spots
        ' (SetFilmColor) stand out in yellow.
        Select Case iColour
            Case 0, -2, 2, 3, 4 : Return glGlobal.fBrush
            Case -1 : Return New SolidColorBrush(glSkin.High)
            Case Else : Return New SolidColorBrush(glSkin.Yellow)
        End Select
    End Function

    Sub ShowFilmPlay()
        Dim h As c_FilmHeader = glGA(glGlobal.RTSGame).FilmHeader(mFilmNo)
        Dim p As c_PBP = Nothing
        ' SetGameFilmHeader stores the entry count at the snap; the play's own entry, added by
        ' SetPBP_Snap before it, is the one below.
        Dim iPBP As Integer = h.PBP - 1
        If iPBP >= 0 And iPBP < glGA(glGlobal.RTSGame).GAPBP.Count Then p = glGA(glGlobal.RTSGame).GAPBP(iPBP)
        ShowFilmScoreboard(h, p)
        ShowFilmField(h, p)
        ShowFilmButtons()

        'Commentary of this play
        glSeasonW.stk_filmcomm.Children.Clear()
        Dim iEnd As Integer = glGA(glGlobal.RTSGame).FilmComm.Count - 1
        If mFilmNo < glGA(glGlobal.RTSGame).FilmHeader.Count - 1 Then iEnd = glGA(glGlobal.RTSGame).FilmHeader(mFilmNo + 1).CommStart - 1
        For i As Integer = h.CommStart To iEnd
            With glGA(glGlobal.RTSGame).FilmComm(i)
                Dim tb As New TextBlock
                tb.Text = .Store
                tb.Foreground = fGetFilmBrush(.GF_Colour)
                tb.TextWrapping = TextWrapping.Wrap
                tb.FontSize = GetFontSize(16, True)
                tb.Margin = New Thickness(GetThickness(3))
                glSeasonW.stk_filmcomm.Children.Add(tb)
            End With
        Next
        glSeasonW.sv_filmcomm.ScrollToTop()

        'Dice
        glSeasonW.stk_filmdice.Children.Clear()
        For i As Integer = 0 To UBound(h.Dice)
            ' StorePlayTestDice fills the slots past the play's dice with blank ones.
            If h.Dice(i) IsNot Nothing AndAlso Trim(h.Dice(i).Title) <> "" Then
                With h.Dice(i)
                    Dim tb As New TextBlock
                    tb.Text = .Title & "  " & Format(.Dice1, "") & " " & Format(.Dice2, "") & " " & Format(.Dice3, "") & " " & Format(.Dice4, "")
                    tb.Foreground = glGlobal.fBrush
                    tb.FontSize = GetFontSize(14)
                    glSeasonW.stk_filmdice.Children.Add(tb)
                End With
            End If
        Next

        'Notes: where the play stands in the film and its drive
        glSeasonW.stk_filmnotes.Children.Clear()
        Dim sNotes As New List(Of String)
        sNotes.Add("Play " & Format(mFilmNo, "") & " of " & Format(glGA(glGlobal.RTSGame).FilmHeader.Count - 1, ""))
        sNotes.Add("Drive: " & Format(h.D_Plays, "") & " plays from the " & fGetYL(h.D_Began) & ", " & Format(Int(h.D_Poss / 60), "#0") & ":" & Format(h.D_Poss Mod 60, "00"))
        If h.table > 0 And h.TableRes IsNot Nothing Then
            Dim sTitle As String = ""
            fGetTableRows(h.table, sTitle)
            sNotes.Add(sTitle & " table, roll " & Format(h.TableRes.OrigDR, "") & ", rating " & Format(h.TableRes.OrigRat, ""))
        End If
        For Each s As String In sNotes
            Dim tb As New TextBlock
            tb.Text = s
            tb.Foreground = glGlobal.fBrush
            tb.FontSize = GetFontSize(14)
            glSeasonW.stk_filmnotes.Children.Add(tb)
        Next
    End Sub

    Sub ShowFilmScoreboard(ByVal h As c_FilmHeader, ByVal p As c_PBP)
        Dim g As Grid = glSeasonW.g_filmscoreboard
        SetGrid(g, 3, 3, 0, "313")
        For t As Integer = 0 To 1
            Dim iTeam As Integer = glGA(glGlobal.RTSGame).TeamID(t)
            AddGridBorder(g, GetTeamBrushB(iTeam, t), 0, t * 2, 2, 1)
            AddGridTB(g, fGetYearName(iTeam), GetTeamBrushF(iTeam, t), 0, t * 2, "CB", 18)
            AddGridTB(g, Format(h.TeamPts(0, t), ""), GetTeamBrushF(iTeam, t), 1, t * 2, "CB", 30)
            AddGridTB(g, "TO " & Format(h.Timeouts(t), ""), glGlobal.fBrush, 2, t * 2, "C", 14)
        Next
        If p IsNot Nothing Then
            Dim s As String = fGetTH(p.Qtr) & " Qtr"
            If p.Qtr > Q4 Then s = "OT"
            AddGridTB(g, s, New SolidColorBrush(glSkin.High), 0, 1, "C", 16)
            AddGridTB(g, Format(Int(p.Time / 60), "#0") & ":" & Format(p.Time Mod 60, "00"), New SolidColorBrush(glSkin.High), 1, 1, "CB", 24)
            s = fGetTH(p.Down) & " & " & Format(p.ToGo, "") & " on the " & fGetYL(p.YardLine)
            If h.NeedXP Then s = "Try"
            AddGridTB(g, s, glGlobal.fBrush, 2, 1, "C", 14)
        End If
    End Sub

    ''' <summary>
    ''' The line of scrimmage and the first-down line, with the ends as they were for the play.
    ''' </summary>
    Sub ShowFilmField(ByVal h As c_FilmHeader, ByVal p As c_PBP)
        Dim cnv As Canvas = glSeasonW.cnv_filmfield
        ClearCanvasTag(cnv, "Film")
        If p Is Nothing Or cnv.ActualWidth = 0 Then Exit Sub
        Dim fX = Function(YL As Integer) As Double
                     If h.TeamLeft(p.Team) Then Return (10 + YL) * cnv.ActualWidth / 120
                     Return (110 - YL) * cnv.ActualWidth / 120
                 End Function
        Dim lines As New List(Of KeyValuePair(Of Double, Brush))
        lines.Add(New KeyValuePair(Of Double, Brush)(fX(p.YardLine), Brushes.RoyalBlue))
        If Not h.NeedXP And p.YardLine + p.ToGo < 100 Then lines.Add(New KeyValuePair(Of Double, Brush)(fX(p.YardLine + p.ToGo), Brushes.Yellow))
        For Each kv In lines
            Dim ln As New Shapes.Line
            ln.X1 = kv.Key : ln.X2 = kv.Key
            ln.Y1 = 0 : ln.Y2 = cnv.ActualHeight
            ln.Stroke = kv.Value
            ln.StrokeThickness = GetThickness(3)
            ln.Tag = "Film"
            cnv.Children.Add(ln)
        Next
    End Sub

    Sub ShowFilmButtons()
        Dim g As Grid = glSeasonW.g_filmplaycall
        SetGrid(g, 1, 7, 0, "1111111")
        Dim sTag() As String = Split("FIRST:PREV10:PREV:NEXT:NEXT10:LAST:CLOSE", ":")
        Dim sText() As String = Split("|<:<<:<:>:>>:>|:Close", ":")
        Dim iLast As Integer = glGA(glGlobal.RTSGame).FilmHeader.Count - 1
        For i As Integer = 0 To UBound(sTag)
            Dim bEnabled As Boolean = True
            If i < 3 And mFilmNo <= 1 Then bEnabled = False
            If i >= 3 And i < 6 And mFilmNo >= iLast Then bEnabled = False
            Dim b As Border = AddButton(sText(i), sTag(i), 117, 0, i, bEnabled, False, True, False, 1, 0, 0, 1, False, i = 6)
            b.IsEnabled = bEnabled
            g.Children.Add(b)
        Next
    End Sub
End Module
