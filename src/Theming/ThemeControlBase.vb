Imports System.Drawing.Drawing2D

Namespace Theming
Friend Enum MouseState
    None
    Over
    Down
End Enum

''' <summary>
''' Base of the themed controls: a double-buffered, user-painted control that hands every paint to
''' PaintHook, drawing on G, and follows the mouse in State.
''' </summary>
Friend MustInherit Class ThemeControlBase
    Inherits Control

    Protected G As Graphics
    Protected State As MouseState

    Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        ColorHook()
    End Sub

    Protected MustOverride Sub ColorHook()
    Protected MustOverride Sub PaintHook()

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        G = e.Graphics
        PaintHook()
    End Sub

#Region "Mouse"
    Private Sub SetState(ByVal value As MouseState)
        State = value
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        SetState(MouseState.Over)
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        SetState(MouseState.None)
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        SetState(MouseState.Down)
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        SetState(MouseState.Over)
        MyBase.OnMouseUp(e)
    End Sub
#End Region

#Region "Draw"
    ''' <summary>
    ''' Draws Text in Font. x counts from the aligned side (from the centre for Center), y from the
    ''' vertical centre.
    ''' </summary>
    Protected Sub DrawText(ByVal brush As Brush, ByVal align As HorizontalAlignment, ByVal x As Integer, ByVal y As Integer)
        Dim size As SizeF = G.MeasureString(Text, Font)
        Dim top As Single = (Height - size.Height) / 2.0F + y
        Select Case align
            Case HorizontalAlignment.Left
                G.DrawString(Text, Font, brush, x, top)
            Case HorizontalAlignment.Center
                G.DrawString(Text, Font, brush, (Width - size.Width) / 2.0F + x, top)
            Case HorizontalAlignment.Right
                G.DrawString(Text, Font, brush, Width - size.Width - x, top)
        End Select
    End Sub

    ''' <summary>
    ''' Outlines rect on its own edge pixels.
    ''' </summary>
    Protected Sub DrawBorders(ByVal pen As Pen, ByVal rect As Rectangle)
        G.DrawRectangle(pen, rect.X, rect.Y, rect.Width - 1, rect.Height - 1)
    End Sub

    ''' <summary>
    ''' Fills rect with a vertical gradient from color1 at the top to color2 at the bottom.
    ''' </summary>
    Protected Sub DrawGradient(ByVal color1 As Color, ByVal color2 As Color, ByVal rect As Rectangle)
        Using brush As New LinearGradientBrush(rect, color1, color2, 90.0F)
            G.FillRectangle(brush, rect)
        End Using
    End Sub

    Protected Sub DrawCorners(ByVal color As Color, ByVal rect As Rectangle)
        Using brush As New SolidBrush(color)
            G.FillRectangle(brush, rect.X, rect.Y, 1, 1)
            G.FillRectangle(brush, rect.Right - 1, rect.Y, 1, 1)
            G.FillRectangle(brush, rect.X, rect.Bottom - 1, 1, 1)
            G.FillRectangle(brush, rect.Right - 1, rect.Bottom - 1, 1, 1)
        End Using
    End Sub
#End Region
End Class
End Namespace
