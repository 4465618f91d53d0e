' A WinForms control draws a progress bar whose filled part, sized by Value over Maximum, carries
' diagonal orange stripes that slide. Creating the handle starts a background thread that advances
' StripeOffset every 50 ms and invalidates the control. OnPaint then uses that offset as the hatch
' origin. The property setters keep Value no greater than Maximum, and each setter repaints.
Imports System.Drawing.Drawing2D
Imports System.Threading

Namespace ReactorControls
Public Class ReactorProgressBar
    Inherits Control

#Region "New Properties"
    Private StripeOffset As Integer
    Private SleepDuration As Integer
    Private _MaxValue As Integer
    Private _ProgressValue As Integer
    ''' <summary>
    ''' Holds the most recently started thread. Animate compares itself against this field, so an
    ''' older thread exits its loop.
    ''' </summary>
    Private AnimationThread As Thread
#End Region

    Public Sub New()
        StripeOffset = 0
        SleepDuration = 50
        _MaxValue = 100
        _ProgressValue = 0
        DoubleBuffered = True
    End Sub

#Region "Properties"
    Public Property Maximum() As Integer
        Get
            Return _MaxValue
        End Get
        Set
            ' Lowering the maximum below the current value pulls the value down with it. For
            ' example, with Value 80, setting Maximum to 50 leaves Value at 50.
            If value < _ProgressValue Then _ProgressValue = value
            _MaxValue = value
            Invalidate()
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return _ProgressValue
        End Get
        Set
            ' Values above the maximum are capped. With Maximum 100, setting Value to 150 stores
            ' 100.
            If value > _MaxValue Then value = _MaxValue

            _ProgressValue = value
            Invalidate()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' OnPaint clears the whole surface itself, so background painting is skipped.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
    End Sub

    Protected Overrides Sub CreateHandle()
        MyBase.CreateHandle()
        ' Each new handle starts its own thread and replaces the field.
        AnimationThread = New Thread(AddressOf Animate)
        AnimationThread.IsBackground = True
        AnimationThread.Start()
    End Sub

    Public Sub Animate()
        ' Runs until the handle is destroyed or a newer handle has started its own thread.
        While IsHandleCreated AndAlso AnimationThread Is Thread.CurrentThread
            ' The offset climbs from 0 to Width + 1, then wraps back to 0.
            If StripeOffset <= Width Then
                StripeOffset += 1
            Else
                StripeOffset = 0
            End If

            Invalidate()
            Thread.Sleep(SleepDuration)
        End While
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim G = e.Graphics
        Dim Rect As Rectangle
        Dim B As LinearGradientBrush
        MyBase.OnPaint(e)
        ' The filled width is proportional to the value. With Value 30, Maximum 100 and Width 200,
        ' this gives 0.3 × 200 = 60.
        Dim D = CInt(_ProgressValue / _MaxValue * Width)
        G.Clear(Color.FromArgb(38, 38, 38))
        Rect = New Rectangle(1, 1, D - 1, Height - 2)
        ' Very narrow fills or very short controls get only the background and borders.
        If D > 2 AndAlso Height > 3 Then
            B = New LinearGradientBrush(Rect, Color.FromArgb(10, 9, 8), Color.FromArgb(31, 29, 26), 90.0F)
            G.FillRectangle(B, New Rectangle(1, 1, D - 1, Height - 2))
            Dim cBrush As HatchBrush =
                    New HatchBrush(HatchStyle.WideUpwardDiagonal, Color.FromArgb(175, 219, 78, 0),
                                   Color.FromArgb(175, 229, 98, 0))
            ' Moving the hatch origin by StripeOffset each frame makes the stripes slide.
            G.RenderingOrigin = New Point(StripeOffset, 0)
            G.FillRectangle(cBrush, New Rectangle(1, 1, D - 2, Height - 2))
            ' The gloss covers the top half. A Height of 20 gives a rectangle 9 pixels tall.
            Rect = New Rectangle(1, 1, D - 2, CInt(Height / 2 - 1))
            Dim bTop As LinearGradientBrush = New LinearGradientBrush(Rect, Color.FromArgb(80, Color.White),
                                                                           Color.FromArgb(50, Color.White), 90.0F)
            G.FillRectangle(bTop, New Rectangle(1, 1, D - 2, CInt(Height / 2 - 1)))
        End If
        ' The borders are drawn after the fill, so they overlay its edges.
        G.DrawRectangle(New Pen(New SolidBrush(Color.FromArgb(10, 10, 10))), New Rectangle(0, 0, Width - 1, Height - 1))
        G.DrawRectangle(New Pen(New SolidBrush(Color.Black)), New Rectangle(1, 1, Width - 3, Height - 3))
        G.DrawRectangle(New Pen(New SolidBrush(Color.FromArgb(70, 70, 70))), New Rectangle(0, 0, Width - 1, Height - 1))
        G.DrawLine(New Pen(New SolidBrush(Color.FromArgb(45, 45, 45))), 0, 0, Width, 0)
        G.DrawLine(New Pen(New SolidBrush(Color.FromArgb(45, 45, 45))), 0, 0, 0, Height)
        G.DrawLine(New Pen(New SolidBrush(Color.FromArgb(45, 45, 45))), Width - 1, 0, Width - 1, Height)
    End Sub
End Class
End Namespace
