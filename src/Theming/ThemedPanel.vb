' Draws a check-box style square, sized from the control's Height, with white text to its right.
' Each paint first draws the normal three-ring frame. If the mouse state is Over, it clears and
' redraws the frame in lighter tones. If IsActive is set, it clears again and draws its own frame
' plus a white tick, so the active look overrides the hover look. Changing FillColor or IsActive
' invalidates the control, so the new state is repainted.
Imports System.Drawing.Drawing2D

Namespace Theming
Friend Class ThemedPanel
    Inherits ThemeControlBase

#Region "Draw"
    Private _fillColor As Color
    Public Property FillColor As Color
        Get
            Return _fillColor
        End Get
        Set(ByVal e As Color)
            _fillColor = e
            ' Invalidate queues a repaint so PaintHook picks up the new background colour.
            Invalidate()
        End Set
    End Property
    Private _isActive As Boolean
    Public Property IsActive As Boolean
        Get
            Return _isActive
        End Get
        Set(ByVal e As Boolean)
            _isActive = e
            Invalidate()
        End Set
    End Property
    Protected Overrides Sub ColorHook()

    End Sub
    Protected Overrides Sub PaintHook()
        G.Clear(FillColor)
        ' Each ring is inset one pixel per side from the one before. With Height 16 the rectangles
        ' are (2,1,14,14), (3,2,12,12) and (4,3,10,10).
        Dim outerRect As New Rectangle(2, 1, Height - 2, Height - 2)
        Dim middleRect As New Rectangle(3, 2, Height - 4, Height - 4)
        Dim innerRect As New Rectangle(4, 3, Height - 6, Height - 6)
        DrawGradient(Color.DimGray, Color.Black, outerRect)
        Dim outerPen As New Pen(Color.FromArgb(25, 25, 25))
        Dim middlePen As New Pen(Color.FromArgb(130, 130, 130))
        Dim innerPen As New Pen(Color.FromArgb(30, 30, 30))
        G.DrawRectangle(outerPen, outerRect)
        G.DrawRectangle(middlePen, middleRect)
        G.DrawRectangle(innerPen, innerRect)

        If State = MouseState.Over Then
            ' Clearing discards the normal frame drawn above so the hover frame is not layered
            ' over it.
            G.Clear(FillColor)
            Dim hoverOuterRect As New Rectangle(2, 1, Height - 2, Height - 2)
            Dim hoverMiddleRect As New Rectangle(3, 2, Height - 4, Height - 4)
            Dim hoverInnerRect As New Rectangle(4, 3, Height - 6, Height - 6)
            DrawGradient(Color.Gray, Color.Black, hoverOuterRect)
            Dim hoverOuterPen As New Pen(Color.FromArgb(40, 40, 40))
            Dim hoverMiddlePen As New Pen(Color.FromArgb(140, 140, 140))
            Dim hoverInnerPen As New Pen(Color.FromArgb(50, 50, 50))
            G.DrawRectangle(hoverOuterPen, hoverOuterRect)
            G.DrawRectangle(hoverMiddlePen, hoverMiddleRect)
            G.DrawRectangle(hoverInnerPen, hoverInnerRect)
        End If

        If IsActive Then
            ' Clearing here also wipes any hover drawing, so an active panel looks the same
            ' whether or not the mouse is over it.
            G.Clear(FillColor)
            Dim checkOuterRect As New Rectangle(2, 1, Height - 2, Height - 2)
            Dim checkMiddleRect As New Rectangle(3, 2, Height - 4, Height - 4)
            Dim checkInnerRect As New Rectangle(4, 3, Height - 6, Height - 6)
            DrawGradient(Color.Gray, Color.Black, checkOuterRect)
            Dim checkOuterPen As New Pen(Color.FromArgb(20, 20, 20))
            Dim checkMiddlePen As New Pen(Color.FromArgb(150, 150, 150))
            Dim checkInnerPen As New Pen(Color.FromArgb(40, 40, 40))
            G.DrawRectangle(checkOuterPen, checkOuterRect)
            G.DrawRectangle(checkMiddlePen, checkMiddleRect)
            G.DrawRectangle(checkInnerPen, checkInnerRect)
            G.SmoothingMode = SmoothingMode.HighQuality
            ' The tick box sits a quarter in from the frame's corner and is half its size. CInt
            ' rounds halves to even, so with Height 16 the box is (6,4,7,7).
            Dim arrowRectangle As New Rectangle(CInt(checkOuterRect.X + checkOuterRect.Width / 4), CInt(checkOuterRect.Y + checkOuterRect.Height / 4), checkOuterRect.Width \ 2, checkOuterRect.Height \ 2)
            Dim arrowPoints As Point() = New Point(2) {}
            arrowPoints(0) = New Point(arrowRectangle.X, arrowRectangle.Y + arrowRectangle.Height \ 2)
            arrowPoints(1) = New Point(arrowRectangle.X + arrowRectangle.Width \ 2, arrowRectangle.Y + arrowRectangle.Height)
            ' For the (6,4,7,7) box the points are (6,7), (9,11) and (13,4): a short stroke down,
            ' then a long stroke up to the right.
            arrowPoints(2) = New Point(arrowRectangle.X + arrowRectangle.Width, arrowRectangle.Y)
            Dim checkPen As New Pen(Color.White, 2)
            ' The loop stops one short of the last point, so it draws the two segments 0→1 and
            ' 1→2.
            For i As Integer = 0 To arrowPoints.Length - 2
                G.DrawLine(checkPen, arrowPoints(i), arrowPoints(i + 1))
            Next
        End If

        ' The text offset of 19 is fixed, so it clears the box only while Height stays small
        ' enough.
        DrawText(New SolidBrush(Color.White), HorizontalAlignment.Left, 19, 1)
    End Sub
#End Region

    Public Sub ToggleActive()
        ' The change goes through the property rather than the field, so the setter's Invalidate
        ' runs and the tick appears or disappears.
        IsActive = Not IsActive
    End Sub
End Class
End Namespace
