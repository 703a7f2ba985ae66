' Builds the hidden round markers that stand for each team's players on the field canvas.
' SetUpAnimation first calls ClearFieldAnimation, which removes every child tagged "Anim", then
' adds two teams of eleven Borders to the canvas and stores them in glAnimP(slot, team) so later
' code can move and show them. Because the old markers are cleared first, repeated setups replace
' them instead of stacking copies.
Imports System.Windows
Imports System.Windows.Controls

Module Animation_Setup
    Public Sub SetUpAnimation()
        Dim p As Integer
        Dim p2 As Integer
        Dim myBorder As Border
        Dim myText As TextBlock


        Call ClearFieldAnimation()

        For p = 0 To 1
            For p2 = 1 To 11
                myBorder = New Border
                myText = New TextBlock

                With myBorder
                    .CornerRadius = New CornerRadius(14)
                    ' Each marker is a square one thirty-sixth of the window's height. For
                    ' example, 720 pixels gives 20 by 20, so the corner radius of 14 rounds it
                    ' into a circle.
                    .Height = glSeasonW.ActualHeight / 4 / 9
                    .Width = .Height
                    .BorderThickness = New Thickness(GetThickness(2))
                    .BorderBrush = GetTeamBrushF(glGA(glGlobal.RTSGame).TeamID(p), p)
                    .Background = GetTeamBrushB(glGA(glGlobal.RTSGame).TeamID(p), p)
                    .Child = myText
                End With

                With myText
                    .Foreground = GetTeamBrushF(glGA(glGlobal.RTSGame).TeamID(p), p)
                    .TextAlignment = TextAlignment.Center
                    .HorizontalAlignment = Windows.HorizontalAlignment.Center
                    .VerticalAlignment = Windows.VerticalAlignment.Center
                    .FontSize = GetFontSize(14, False)
                    .FontWeight = FontWeights.Bold
                End With

                myBorder.Visibility = Visibility.Hidden

                glAnimP(p2, p) = myBorder
                ' ClearFieldAnimation finds the markers by this tag.
                glAnimP(p2, p).Tag = "Anim"
                glSeasonW.cnv_field.Children.Add(glAnimP(p2, p))
                Panel.SetZIndex(glAnimP(p2, p), 4)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Takes the markers SetUpAnimation added (tagged "Anim") off the field.
    ''' </summary>
    Public Sub ClearFieldAnimation()
        ClearCanvasTag(glSeasonW.cnv_field, "Anim")
    End Sub
End Module
