' Paints a dark-themed TabControl entirely by hand. The constructor turns on user painting and
' double buffering and sets both colors to white. OnPaint then does all the drawing in one pass.
' It clears to dark gray and fills a 25-pixel header bar. For each tab it draws an orange block
' behind the selected one and centered text. It finishes with layered border lines. Setting either
' color property invalidates the control, so the next paint picks up the new value.
Imports System.Drawing.Drawing2D

Namespace ReactorControls
Partial Public Class ReactorTabControl
    Inherits TabControl

    Private MyBrush As LinearGradientBrush
    Private BarBrush As LinearGradientBrush
    Private _bordercolor As Color
    Private _textcolor As Color


    Public Property TabBorderColor As Color
        Get
            Return _bordercolor
        End Get
        Set(value As Color)
            _bordercolor = value
            ' Invalidate queues a repaint, so the new border color shows without waiting for
            ' another paint trigger.
            Invalidate()
        End Set
    End Property


    Public Property TabTextColor As Color
        Get
            Return _textcolor
        End Get
        Set(value As Color)
            _textcolor = value
            Invalidate()
        End Set
    End Property


    Public Sub New()
        InitializeBase(Me)
        ' UserPaint hands drawing to OnPaint, and ResizeRedraw repaints the whole control on
        ' resize. AllPaintingInWmPaint plus DoubleBuffer keep background and foreground in one
        ' buffered pass, which reduces flicker.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or _
        ControlStyles.DoubleBuffer, True)
        TabBorderColor = Color.White
        TabTextColor = Color.White
    End Sub

    ''' <summary>
    ''' Left empty so no separate background erase happens; OnPaint clears the full surface itself.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim HeaderGrad As LinearGradientBrush
        Dim g As Graphics
        Dim TabRect As Rectangle
        Dim BarRect As Rectangle
        Dim SelBarRect As Rectangle
        Dim TextRect As Rectangle
        Dim SelBarBrush As SolidBrush
        Dim TabTextBrush As SolidBrush
        Dim p As Pen
        Dim sf As StringFormat
        Dim SelGrad As LinearGradientBrush
        Dim SheenGrad As LinearGradientBrush
        Dim t As TabPage

        g = e.Graphics
        MyBase.OnPaint(e)
        ' The bar spans the full width and 25 pixels down, and the line at y=24 later marks its
        ' bottom. TextRect lays a translucent white sheen over the top 13 pixels.
        BarRect = New Rectangle(0, 0, Width - 1, 25)
        SelBarRect = New Rectangle(0, 0, Width - 1, 25)
        TextRect = New Rectangle(2, 0, Width - 1, 13)
        TabTextBrush = New SolidBrush(Color.Empty)
        SelBarBrush = New SolidBrush(Color.DimGray)
        HeaderGrad = New LinearGradientBrush(TextRect, Color.FromArgb(50, Color.White), Color.FromArgb(25, Color.White), 90.0F)
        ' Needed because the background is never erased elsewhere, so this wipes the previous
        ' frame.
        g.Clear(Color.FromArgb(32, 32, 32))
        BarBrush = New LinearGradientBrush(SelBarRect, Color.FromArgb(10, 10, 10), Color.FromArgb(50, 50, 50), 90.0F)
        g.DrawRectangle(New Pen(New SolidBrush(Color.FromArgb(28, 28, 28))), New Rectangle(1, 1, Width - 3, Height - 3))
        g.FillRectangle(BarBrush, BarRect)
        g.FillRectangle(HeaderGrad, TextRect)

        For i As Integer = 0 To TabCount - 1
            ' GetTabRect supplies each tab's bounds from the base control, so layout follows the
            ' base tab sizing.
            TabRect = GetTabRect(i)
            SelBarBrush.Color = Color.Transparent
            g.FillRectangle(SelBarBrush, TabRect)

            If i = SelectedIndex Then
                p = New Pen(Color.Transparent, 1.0F)
                ' The selected tab is inset 3 pixels, 8 narrower and 6 shorter. For a tab at (2,2)
                ' sized 80x22, the fill is at (5,5) sized 72x16, and the sheen above it is
                ' CInt(22/2 - 4) = 7 pixels tall.
                SelGrad = New LinearGradientBrush(New Rectangle(TabRect.Location.X + 3, TabRect.Location.Y + 3, TabRect.Width - 8, TabRect.Height - 6), Color.FromArgb(175, 219, 78, 0), Color.FromArgb(175, 229, 98, 0), 90.0F)
                SheenGrad = New LinearGradientBrush(New Rectangle(TabRect.Location.X + 3, TabRect.Location.Y + 3, TabRect.Width - 8, CInt(TabRect.Height / 2 - 5)), Color.FromArgb(80, Color.White), Color.FromArgb(20, Color.White), 90.0F)
                g.FillRectangle(SelGrad, New Rectangle(TabRect.Location.X + 3, TabRect.Location.Y + 3, TabRect.Width - 8, TabRect.Height - 6))
                g.FillRectangle(SheenGrad, New Rectangle(TabRect.Location.X + 3, TabRect.Location.Y + 3, TabRect.Width - 8, CInt(TabRect.Height / 2 - 4)))
                g.DrawRectangle(New Pen(New SolidBrush(Color.FromArgb(10, 10, 10))), New Rectangle(TabRect.Location.X + 3, TabRect.Location.Y + 3, TabRect.Width - 8, TabRect.Height - 6))
                g.DrawRectangle(New Pen(New SolidBrush(Color.FromArgb(100, 230, 90, 0))), New Rectangle(TabRect.Location.X + 4, TabRect.Location.Y + 4, TabRect.Width - 10, TabRect.Height - 8))
            Else
                p = New Pen(Color.Transparent, 1.0F)
            End If
            g.DrawRectangle(p, New Rectangle(TabRect.Location.X + 3, TabRect.Location.Y + 1, TabRect.Width - 8, TabRect.Height - 4))

            p.Dispose()
            sf = New StringFormat()
            sf.LineAlignment = StringAlignment.Center
            sf.Alignment = StringAlignment.Center

            ' Only the selected tab uses TabTextColor; the others are DimGray. The centered
            ' StringFormat places text in the middle of the tab bounds.
            If SelectedIndex = i Then
                TabTextBrush.Color = TabTextColor
            Else
                TabTextBrush.Color = Color.DimGray
            End If

            g.DrawString(TabPages(i).Text, Font, TabTextBrush, GetTabRect(i), sf)
            ' Any exception from setting the page color is caught and ignored, so painting
            ' continues with the next tab.
            Try
                TabPages(i).BackColor = Color.FromArgb(32, 32, 32)
            Catch ex As Exception
            End Try
        Next

        Try
            For Each t In TabPages
                ' Removing page borders leaves the frame lines drawn below as the only visible
                ' edge.
                t.BorderStyle = BorderStyle.None
            Next
        Catch ex As Exception
        End Try

        ' Dark separator at y=24 along the bottom of the header bar.
        g.DrawLine(New Pen(New SolidBrush(Color.FromArgb(10, 10, 10))), 2, 24, Width - 2, 24)
        ' Layered frame: black inset by one pixel, lighter gray at the outer edge, highlights on
        ' the top, left and right, and a faint line at y=2.
        g.DrawRectangle(New Pen(New SolidBrush(Color.Black)), New Rectangle(1, 1, Width - 3, Height - 3))
        g.DrawRectangle(New Pen(New SolidBrush(Color.FromArgb(70, 70, 70))), New Rectangle(0, 0, Width - 1, Height - 1))
        g.DrawLine(New Pen(New SolidBrush(Color.FromArgb(45, 45, 45))), 0, 0, Width, 0)
        g.DrawLine(New Pen(New SolidBrush(Color.FromArgb(45, 45, 45))), 0, 0, 0, Height)
        g.DrawLine(New Pen(New SolidBrush(Color.FromArgb(45, 45, 45))), Width - 1, 0, Width - 1, Height)
        g.DrawLine(New Pen(New SolidBrush(Color.FromArgb(31, 31, 31))), 2, 2, Width - 3, 2)
    End Sub

End Class
End Namespace
