Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes

''' <summary>
''' Marks on the stadium field. The canvas spans 120 yards, a 10-yard end zone at each side, the
''' same scale the formation markers use. cnv_overlay holds the drawn field (lines, numbers, end
''' zones) and the weather wash; cnv_field holds the line of scrimmage, the first-down line, the
''' ball, all tagged "Field" so each update replaces them. cnv_overlay is cnv_field's first child,
''' so it lies over the stadium picture (cnv_field's background) and under these marks.
''' </summary>
Module Stadium_Field

    ''' <summary>
    ''' Canvas x of a yard line counted from team iT's own goal line. A team with Left set defends
    ''' the left goal, so its yard line 20 is 30 yards from the left edge.
    ''' </summary>
    Function fFieldX(ByVal YL As Single, ByVal iT As Integer) As Single
        Dim w As Single = CSng(glSeasonW.cnv_field.ActualWidth)
        If glGame(glGlobal.RTSGame).Left(iT) Then Return (10 + YL) * w / 120
        Return (110 - YL) * w / 120
    End Function

    Sub ClearCanvasTag(ByVal cnv As Canvas, ByVal sTag As String)
        For i As Integer = cnv.Children.Count - 1 To 0 Step -1
            Dim fe As FrameworkElement = TryCast(cnv.Children(i), FrameworkElement)
            If fe IsNot Nothing AndAlso sTag.Equals(fe.Tag) Then cnv.Children.RemoveAt(i)
        Next
    End Sub

    Sub AddFieldLine(ByVal cnv As Canvas, ByVal x As Single, ByVal br As Brush, ByVal dThick As Double, ByVal sTag As String, Optional ByVal iZ As Integer = 3)
        Dim ln As New Line
        ln.X1 = x : ln.X2 = x
        ln.Y1 = 0 : ln.Y2 = glSeasonW.cnv_field.ActualHeight
        ln.Stroke = br
        ln.StrokeThickness = GetThickness(dThick)
        ln.Tag = sTag
        cnv.Children.Add(ln)
        Panel.SetZIndex(ln, iZ)
    End Sub

    ''' <summary>
    ''' Redraws the spot of the ball: the line of scrimmage, the first-down line (none on a try or
    ''' when the goal line is the target) and the ball itself.
    ''' </summary>
    Public Sub UpdateField()
        With glGame(glGlobal.RTSGame)
            If .AutoPlay And Not .Viewing Then Exit Sub
            SetOverlay()
            ClearCanvasTag(glSeasonW.cnv_field, "Field")
            If glSeasonW.cnv_field.ActualWidth = 0 Then Exit Sub
            Dim x As Single = fFieldX(.YardLine, .Poss)
            AddFieldLine(glSeasonW.cnv_field, x, Brushes.RoyalBlue, 3, "Field")
            If Not .Play.NeedXP And .YardLine + .ToGo < 100 And Not .NeedToss Then
                AddFieldLine(glSeasonW.cnv_field, fFieldX(.YardLine + .ToGo, .Poss), Brushes.Yellow, 3, "Field")
            End If
            If glGlobal.Ball IsNot Nothing Then
                Dim img As New Image
                img.Source = glGlobal.Ball
                img.Height = glSeasonW.cnv_field.ActualHeight / 13
                img.Width = img.Height
                img.Stretch = Stretch.Uniform
                img.Tag = "Field"
                Canvas.SetLeft(img, x - img.Width / 2)
                Canvas.SetTop(img, (glSeasonW.cnv_field.ActualHeight - img.Height) / 2)
                glSeasonW.cnv_field.Children.Add(img)
                Panel.SetZIndex(img, 5)
            End If
        End With
        glSeasonW.cnv_field.Refresh()
    End Sub

    ''' <summary>
    ''' Draws, once each, what ToGame asked for: NeedOverlay (no usable stadium picture, so the
    ''' field is drawn on the blank grass) and NeedWeather (the weather wash, when the option to
    ''' show weather on the field is on). Each flag is cleared once drawn.
    ''' </summary>
    Public Sub SetOverlay()
        With glGame(glGlobal.RTSGame)
            If .AutoPlay And Not .Viewing Then Exit Sub
            Dim w As Double = glSeasonW.cnv_field.ActualWidth
            Dim h As Double = glSeasonW.cnv_field.ActualHeight
            ' Before the field is laid out there is nothing to measure; the next call draws.
            If w = 0 Or h = 0 Then Exit Sub
            Dim cnv As Canvas = glSeasonW.cnv_overlay

            If .NeedOverlay Then
                ClearCanvasTag(cnv, "Overlay")
                ' Both end zones in the home team's colours, with its name.
                For iSide As Integer = 0 To 1
                    Dim ez As New Border
                    ez.Width = w / 12
                    ez.Height = h
                    ez.Background = GetTeamBrushB(glGA(glGlobal.RTSGame).TeamID(1), 1)
                    ez.Opacity = 0.8
                    ez.Tag = "Overlay"
                    Dim tb As New TextBlock
                    tb.Text = UCase(Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(1)).Nickname))
                    tb.Foreground = GetTeamBrushF(glGA(glGlobal.RTSGame).TeamID(1), 1)
                    tb.FontSize = GetFontSize(20)
                    tb.FontWeight = FontWeights.Bold
                    tb.HorizontalAlignment = HorizontalAlignment.Center
                    tb.VerticalAlignment = VerticalAlignment.Center
                    tb.LayoutTransform = New RotateTransform(If(iSide = 0, -90, 90))
                    ez.Child = tb
                    Canvas.SetLeft(ez, iSide * w * 110 / 120)
                    Canvas.SetTop(ez, 0)
                    cnv.Children.Add(ez)
                Next
                ' A line every 5 yards, the goal lines heavier, numbers every 10.
                For iYL As Integer = 0 To 100 Step 5
                    Dim x As Single = CSng((10 + iYL) * w / 120)
                    AddFieldLine(cnv, x, Brushes.White, If(iYL Mod 50 = 0, 3, 1.5), "Overlay", 1)
                    If iYL Mod 10 = 0 And iYL > 0 And iYL < 100 Then
                        For iTop As Integer = 0 To 1
                            Dim tn As New TextBlock
                            tn.Text = Format(If(iYL > 50, 100 - iYL, iYL), "")
                            tn.Foreground = Brushes.White
                            tn.FontSize = GetFontSize(22)
                            tn.FontWeight = FontWeights.Bold
                            tn.Tag = "Overlay"
                            tn.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Canvas.SetLeft(tn, x - tn.DesiredSize.Width / 2)
                            Canvas.SetTop(tn, If(iTop = 0, h / 13, h - h / 13 - tn.DesiredSize.Height))
                            cnv.Children.Add(tn)
                            Panel.SetZIndex(tn, 1)
                        Next
                    End If
                Next
                ' The home logo at midfield.
                If glGlobal.TeamLogo(1) IsNot Nothing AndAlso glGlobal.TeamLogo(1).UriSource IsNot Nothing Then
                    Dim img As New Image
                    img.Source = glGlobal.TeamLogo(1)
                    img.Height = h / 4
                    img.Width = h / 4
                    img.Stretch = Stretch.Uniform
                    img.Opacity = 0.7
                    img.Tag = "Overlay"
                    Canvas.SetLeft(img, w / 2 - img.Width / 2)
                    Canvas.SetTop(img, h / 2 - img.Height / 2)
                    cnv.Children.Add(img)
                End If
                .NeedOverlay = False
            End If

            If .NeedWeather Then
                ClearCanvasTag(cnv, "Weather")
                With fGetGameWeather(0)
                    If glUserOpt.FieldWeather And glSeasonOpt.Weather And Not .Dome And (.sNoW > 1 Or .Rain > 1) Then
                        Dim r As New Rectangle
                        r.Width = w
                        r.Height = h
                        r.Tag = "Weather"
                        r.IsHitTestVisible = False
                        ' Snow whitens the field and rain darkens it, more with each level.
                        If .sNoW > 1 Then
                            r.Fill = Brushes.White
                            r.Opacity = 0.12 * Math.Min(.sNoW, 3)
                        Else
                            r.Fill = Brushes.DarkSlateGray
                            r.Opacity = 0.1 * Math.Min(.Rain, 3)
                        End If
                        cnv.Children.Add(r)
                        Panel.SetZIndex(r, 2)
                    End If
                End With
                .NeedWeather = False
            End If
        End With
    End Sub
End Module
