' Each function builds a new two-colour LinearGradientBrush from glSkin colours, running from
' (0,0) to (0,1) in the brush's default relative coordinates. The first colour therefore sits at
' the top of the painted area and the second at the bottom. The functions differ only in their
' colour pair, and each call returns a fresh brush.
Imports System.Windows
Imports System.Windows.Media

Module Library_Skin
    Public Function GetSkinBrushTB() As LinearGradientBrush
        Dim sp As Point = New Point
        sp.X = 0
        sp.Y = 0

        Dim ep As Point = New Point
        ep.X = 0
        ep.Y = 1

        ' Back_VD at the top fades to Back_SD at the bottom; the sibling functions put other
        ' glSkin colours in the same two positions.
        Return New LinearGradientBrush(glSkin.Back_VD, glSkin.Back_SD, sp, ep)
    End Function
    Public Function GetSkinBrushTBD() As LinearGradientBrush
        Dim sp As Point = New Point
        sp.X = 0
        sp.Y = 0

        Dim ep As Point = New Point
        ep.X = 0
        ep.Y = 1

        Return New LinearGradientBrush(glSkin.Back_VD, glSkin.Back_D, sp, ep)
    End Function
    Public Function GetSkinBrushTBL() As LinearGradientBrush
        Dim sp As Point = New Point
        sp.X = 0
        sp.Y = 0

        Dim ep As Point = New Point
        ep.X = 0
        ep.Y = 1

        Return New LinearGradientBrush(glSkin.Back_D, glSkin.Back_SD, sp, ep)
    End Function
    Public Function GetSkinBrushButton() As LinearGradientBrush
        Dim sp As Point = New Point
        sp.X = 0
        sp.Y = 0

        Dim ep As Point = New Point
        ep.X = 0
        ep.Y = 1

        Return New LinearGradientBrush(glSkin.Back_D, glSkin.Back_L, sp, ep)
    End Function
    Public Function GetSkinBrushTBF() As LinearGradientBrush
        Dim sp As Point = New Point
        sp.X = 0
        sp.Y = 0

        Dim ep As Point = New Point
        ep.X = 0
        ep.Y = 1

        Return New LinearGradientBrush(glSkin.Back_VD, glSkin.Disable, sp, ep)
    End Function
End Module
