' Draws a horizontal progress bar with a beveled track, a dark fill whose width follows Value as a
' percentage of the control width, and a shine band that slides across the filled part. Each
' property setter stores its value and calls Invalidate, so PaintHook redraws from the stored
' fields. A timer ticking every 30 ms moves ShinePosition while IsAnimating is true and stops
' itself once IsAnimating is false. PaintHook builds its rounded outlines through
' CreateRoundedPath and layers its fills in a fixed order, so later shapes cover earlier ones.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace ShimmerControls
    Friend Class ShimmerProgressBar
        Inherits Theming.ThemeControlBase

#Region " Variables "

        Dim AnimationTimer As Timer
        Dim _shineColor As Color
        Dim _isAnimating As Boolean
        Dim _value As Integer
        Dim _highlightColor As Color
        Dim _trackColor As Color
        Dim _borderColor As Color
        ''' <summary>
        ''' Left edge, in pixels, of the 60-pixel-wide shine band; it starts at -50 so the band
        ''' begins almost fully off the left side.
        ''' </summary>
        Dim ShinePosition As Integer

#End Region

        Sub New()
            ' The timer is created stopped; only the IsAnimating or Value setters start it.
            AnimationTimer = New Timer()
            AnimationTimer.Interval = 30
            AddHandler AnimationTimer.Tick, AddressOf AnimationTimer_Tick
            ShinePosition = -50
        End Sub

#Region " Properties "

        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(ByVal e As Color)
                _borderColor = e
                Invalidate()
            End Set
        End Property

        Public Property IsAnimating As Boolean
            Get
                Return _isAnimating
            End Get
            Set(ByVal e As Boolean)
                ' Starting or stopping the timer here is what turns the shine motion on or off;
                ' stopping leaves ShinePosition where it was.
                _isAnimating = e

                If e Then
                    AnimationTimer.Start()
                Else
                    AnimationTimer.Stop()
                End If

                Invalidate()
            End Set
        End Property

        Public Property ShineColor As Color
            Get
                Return _shineColor
            End Get
            Set(ByVal e As Color)
                _shineColor = e
                Invalidate()
            End Set
        End Property

        Public Property Value As Integer
            Get
                Return _value
            End Get
            Set(ByVal e As Integer)
                ' Negative input is ignored and the previous value kept; there is no upper bound,
                ' so values above 100 are stored and widen the fill past the control.
                If e < 0 Then
                    Exit Property
                End If

                _value = e

                ' Starting the timer here does not by itself move the shine: the tick handler
                ' stops the timer again and resets the shine unless IsAnimating is true.
                If e < 100 Then
                    AnimationTimer.Start()
                End If

                Invalidate()
            End Set
        End Property

        Public Property TrackColor As Color
            Get
                Return _trackColor
            End Get
            Set(ByVal e As Color)
                _trackColor = e
                Invalidate()
            End Set
        End Property

        Public Property HighlightColor As Color
            Get
                Return _highlightColor
            End Get
            Set(ByVal e As Color)
                _highlightColor = e
                Invalidate()
            End Set
        End Property

#End Region

        Private Function IsInDesignMode() As Boolean
            ' True only when LicenseManager reports design-time usage.
            Return LicenseManager.UsageMode = LicenseUsageMode.Designtime
        End Function

#Region " Draw Theme "

        Protected Overrides Sub ColorHook()

        End Sub

        ''' <summary>
        ''' Layers are painted back to front: gray base, side gradients, dark fill, shadows, top and
        ''' bottom highlights, inner outline, clipped shine, then the outer border and corners, so
        ''' reordering these steps changes which shapes stay visible.
        ''' </summary>
        Protected Overrides Sub PaintHook()
            Dim outerRect As Rectangle = ClientRectangle
            outerRect.Width -= 1
            outerRect.Height -= 1
            Dim outerPath As GraphicsPath = CreateRoundedPath(outerRect, 2.0F, 2.0F, 2.0F, 2.0F)
            G.FillPath(New SolidBrush(Color.FromArgb(120, 120, 120)), outerPath)

            Dim leftRect As New Rectangle(2, 2, 10, Height - 5)
            Dim leftBrush As New LinearGradientBrush(leftRect, Color.FromArgb(0, 0, 0, 0), Color.FromArgb(120, 120, 120), LinearGradientMode.Horizontal)
            G.FillRectangle(leftBrush, leftRect)

            Dim rightRect As New Rectangle(Width - 12, 2, 10, Height - 5)
            Dim rightBrush As New LinearGradientBrush(rightRect, Color.FromArgb(150, 150, 150), Color.FromArgb(0, 0, 0, 0), LinearGradientMode.Horizontal)
            G.FillRectangle(rightBrush, rightRect)

            Dim fillRect As New Rectangle(1, 2, Width - 3, Height - 3)
            ' Fill width is Value percent of the full control width; for example Value 40 on a
            ' 200-pixel control gives CInt(0.4 * 200) = 80 pixels.
            fillRect.Width = CInt(Value / 100.0F * Width)
            G.FillRectangle(New SolidBrush(Color.FromArgb(0, 0, 0)), fillRect)

            Dim leftShadowRect As New Rectangle(1, 2, 15, Height - 3)
            Dim leftShadowBrush As New LinearGradientBrush(leftShadowRect, Color.Black, Color.Black, LinearGradientMode.Horizontal)
            Dim leftBlend As New ColorBlend(3)
            leftBlend.Colors = New Color() {Color.Gray, Color.FromArgb(40, 0, 0, 0), Color.Transparent}
            leftBlend.Positions = New Single() {0.0F, 0.2F, 1.0F}
            leftShadowBrush.InterpolationColors = leftBlend
            leftShadowRect.X -= 1
            G.FillRectangle(leftShadowBrush, leftShadowRect)

            Dim edgeRect As New Rectangle(Width - 3, 2, 15, Height - 3)
            ' Places the darkening band so it ends at the fill's right edge; with Value 40 and
            ' Width 200, X = 80 - 14 = 66.
            edgeRect.X = CInt(Value / 100.0F * Width - 14.0F)
            Dim edgeBrush As New LinearGradientBrush(edgeRect, Color.Black, Color.Black, LinearGradientMode.Horizontal)
            Dim edgeBlend As New ColorBlend(3)
            edgeBlend.Colors = New Color() {Color.Transparent, Color.FromArgb(70, 0, 0, 0), Color.Transparent}
            edgeBlend.Positions = New Single() {0.0F, 0.8F, 1.0F}
            edgeBrush.InterpolationColors = edgeBlend
            G.FillRectangle(edgeBrush, edgeRect)

            Dim topRect As New Rectangle(1, 1, Width - 1, 6)
            Dim topPath As GraphicsPath = CreateRoundedPath(topRect, 2.0F, 2.0F, 0.0F, 0.0F)
            Dim topBrush As New LinearGradientBrush(topRect, Color.FromArgb(190, 190, 190), Color.FromArgb(150, 150, 150), LinearGradientMode.Vertical)
            G.FillPath(topBrush, topPath)
            G.ResetClip()

            Dim bottomRect As New Rectangle(1, Height - 8, Width - 1, 6)
            Dim bottomPath As GraphicsPath = CreateRoundedPath(bottomRect, 0.0F, 0.0F, 2.0F, 2.0F)
            ' The bottom highlight fades from transparent down to HighlightColor at alpha 150, so
            ' changing HighlightColor only tints this strip.
            Dim bottomBrush As New LinearGradientBrush(bottomRect, Color.Transparent, Color.FromArgb(150, HighlightColor), LinearGradientMode.Vertical)
            G.FillPath(bottomBrush, bottomPath)
            G.ResetClip()

            Dim innerRect As Rectangle = ClientRectangle
            innerRect.X += 1
            innerRect.Y += 1
            innerRect.Width -= 3
            innerRect.Height -= 3
            Dim innerPath As GraphicsPath = CreateRoundedPath(innerRect, 2.0F, 2.0F, 2.0F, 2.0F)
            G.DrawPath(New Pen(Color.FromArgb(111, 111, 111)), innerPath)

            ' The band is a fixed 60 by 30 pixels; the color blend keeps ShineColor solid between
            ' 50% and 60% of its width and fades to transparent at both ends.
            Dim shineRect As New Rectangle(ShinePosition, 0, 60, 30)
            Dim shineBrush As New LinearGradientBrush(shineRect, Color.Gray, Color.Transparent, LinearGradientMode.Horizontal)
            Dim shineBlend As New ColorBlend(4)
            shineBlend.Colors = New Color() {Color.Transparent, ShineColor, ShineColor, Color.Transparent}
            shineBlend.Positions = New Single() {0.0F, 0.5F, 0.6F, 1.0F}
            shineBrush.InterpolationColors = shineBlend

            Dim clipRect As New Rectangle(1, 2, Width - 3, Height - 3)
            ' Clipping to the filled width keeps the shine from showing over the empty track; at
            ' Value 0 the clip has zero width and no shine is drawn.
            clipRect.Width = CInt(Value / 100.0F * Width)
            G.SetClip(clipRect)
            G.FillRectangle(shineBrush, shineRect)
            G.ResetClip()

            Dim borderRect As Rectangle = ClientRectangle
            borderRect.Width -= 1
            borderRect.Height -= 1
            Dim borderPath As GraphicsPath = CreateRoundedPath(borderRect, 2.0F, 2.0F, 2.0F, 2.0F)
            G.DrawPath(New Pen(Color.FromArgb(150, 150, 150)), borderPath)
            DrawCorners(Color.FromArgb(10, 10, 10), ClientRectangle)
        End Sub

#End Region

        ''' <summary>
        ''' Each corner is a Bezier whose control points sit on the rectangle's corner, with the
        ''' given value as its size; a value of 0 collapses that curve to a point, leaving a square
        ''' corner.
        ''' </summary>
        Private Function CreateRoundedPath(ByVal rect As RectangleF, ByVal topLeft As Single, ByVal topRight As Single, ByVal bottomRight As Single, ByVal bottomLeft As Single) As GraphicsPath
            Dim x As Single = rect.X
            Dim y As Single = rect.Y
            Dim w As Single = rect.Width
            Dim h As Single = rect.Height
            Dim path As New GraphicsPath()

            path.AddBezier(x, y + topLeft, x, y, x + topLeft, y, x + topLeft, y)
            path.AddLine(x + topLeft, y, x + w - topRight, y)
            path.AddBezier(x + w - topRight, y, x + w, y, x + w, y + topRight, x + w, y + topRight)
            path.AddLine(x + w, y + topRight, x + w, y + h - bottomRight)
            path.AddBezier(x + w, y + h - bottomRight, x + w, y + h, x + w - bottomRight, y + h, x + w - bottomRight, y + h)
            path.AddLine(x + w - bottomRight, y + h, x + bottomLeft, y + h)
            path.AddBezier(x + bottomLeft, y + h, x, y + h, x, y + h - bottomLeft, x, y + h - bottomLeft)
            path.AddLine(x, y + h - bottomLeft, x, y + topLeft)

            Return path
        End Function

        Private Sub AnimationTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
            If IsAnimating Then
                ' The shine moves 4 pixels per tick; on a 200-pixel control it leaves from -50 and
                ' passes Width after 63 ticks (-50 + 252 = 202), then restarts at -10.
                ShinePosition += 4

                If ShinePosition > Width Then
                    ShinePosition = -10
                End If

                Invalidate()
            Else
                ' Clearing IsAnimating through the setter already stops the timer; this branch
                ' also restores the -50 start position, which the setter does not.
                AnimationTimer.Stop()
                ShinePosition = -50
            End If
        End Sub

    End Class
End Namespace
