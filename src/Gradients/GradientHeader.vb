' Paints a framed header: a faint translucent gray fill, a separator line at y=23, an outline, a
' top gradient band, an inner border and centred white text.
Imports System.Drawing.Drawing2D

Namespace Gradients
Friend Class GradientHeader
    Inherits Theming.ThemeControlBase
    Protected Overrides Sub ColorHook()

    End Sub
#Region "Draw Theme"
    Protected Overrides Sub PaintHook()
        G.Clear(Color.FromArgb(30, Color.DimGray))
        G.SmoothingMode = SmoothingMode.HighQuality
        G.DrawLine(New Pen(Color.FromArgb(120, 120, 120)), 0, 23, Width, 23)
        Dim rectBorders As New Rectangle(0, 0, Width - 1, Height - 1)
        G.DrawRectangle(New Pen(New SolidBrush(Color.FromArgb(120, 120, 120))), rectBorders)
        Dim rectGradient As New Rectangle(2, 2, Width - 5, 11)
        Dim brush As New LinearGradientBrush(rectGradient, Color.FromArgb(150, 150, 150), Color.FromArgb(50, 50, 50), 90.0F)
        ' The brush spans 11 pixels top to bottom, but only the top 8 are filled, so the band
        ' fades downward without reaching the darkest shade.
        Dim rectBackground As New Rectangle(2, 2, Width - 5, 8)
        G.FillRectangle(brush, rectBackground)
        Dim rectTopBorder As New Rectangle(3, 3, Width - 6, 18)
        DrawBorders(New Pen(Color.FromArgb(130, 130, 130)), rectTopBorder)
        DrawText(New SolidBrush(Color.White), HorizontalAlignment.Center, 0, 0)
    End Sub
#End Region
End Class
End Namespace
