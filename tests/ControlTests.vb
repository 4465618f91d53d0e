<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly attribute above turns off parallel runs, so xUnit runs these test classes one after
''' another.
''' </summary>
Public Class ControlTests
    ''' <summary>
    ''' Raises the mouse events that a pointer over the box would.
    ''' </summary>
    Friend Class PointedPanel
        Inherits Theming.ThemedPanel

        ''' <summary>
        ''' One left-button press at (5, 5), shared by Press and Release so both report the same
        ''' button.
        ''' </summary>
        Private ReadOnly leftButton As New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)

        ''' <summary>
        ''' These wrappers call the protected mouse handlers directly, so a test drives hover and
        ''' press without a real pointer.
        ''' </summary>
        Sub PointerEnter()
            OnMouseEnter(EventArgs.Empty)
        End Sub

        Sub Press()
            OnMouseDown(leftButton)
        End Sub

        Sub Release()
            OnMouseUp(leftButton)
        End Sub

        Sub PointerLeave()
            OnMouseLeave(EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' Keeps the last thread that invalidated the bar, and lets a test recreate its handle.
    ''' </summary>
    Friend Class WatchedBar
        Inherits ReactorControls.ReactorProgressBar

        Public Painter As Threading.Thread

        ''' <summary>
        ''' Records whichever thread caused the invalidation, after the base handler has run.
        ''' </summary>
        Protected Overrides Sub OnInvalidated(ByVal e As InvalidateEventArgs)
            MyBase.OnInvalidated(e)
            Painter = Threading.Thread.CurrentThread
        End Sub

        Function AnimationThread() As Threading.Thread
            Dim caller As Threading.Thread = Threading.Thread.CurrentThread
            ' Cleared first, so an invalidation from before this call cannot end the wait.
            Painter = Nothing
            ' Waits up to WaitFor's 3 seconds; on timeout the function returns whatever Painter
            ' then holds, Nothing if no invalidation came.
            TimerTests.WaitFor(Function() Painter IsNot Nothing AndAlso Painter IsNot caller)
            Return Painter
        End Function

        Sub Recreate()
            ' Destroys and rebuilds the window handle, which the test uses to end the first
            ' animation thread.
            RecreateHandle()
        End Sub
    End Class

    Private Shared Function Paint(ByVal control As Control) As Bitmap
        ' The bitmap has the control's own size, so pixel coordinates in the tests are control
        ' coordinates.
        Dim bitmap As New Bitmap(control.Width, control.Height)
        control.DrawToBitmap(bitmap, New Rectangle(0, 0, control.Width, control.Height))
        Return bitmap
    End Function

    Private Shared Function IsWhite(ByVal pixel As Color) As Boolean
        ' Each channel must exceed 200, so (210, 210, 210) counts as white while (255, 255, 190)
        ' does not.
        Return pixel.R > 200 AndAlso pixel.G > 200 AndAlso pixel.B > 200
    End Function

    Private Shared Function IsOrange(ByVal pixel As Color) As Boolean
        ' For example (219, 78, 0) passes, while grey (120, 120, 120) fails on red and white fails
        ' because red does not lead green by 40.
        Return pixel.R > 120 AndAlso pixel.R > pixel.G + 40 AndAlso pixel.G > pixel.B
    End Function

    ''' <summary>
    ''' Columns from x0 to x1 - 1 of rows y0 to y1 - 1 whose pixel passes the test.
    ''' </summary>
    Private Shared Function Columns(ByVal bitmap As Bitmap, ByVal x0 As Integer, ByVal x1 As Integer, ByVal y0 As Integer, ByVal y1 As Integer, ByVal test As Func(Of Color, Boolean)) As List(Of Integer)
        Dim found As New List(Of Integer)
        For x As Integer = x0 To x1 - 1
            For y As Integer = y0 To y1 - 1
                ' The inner loop stops at the first hit, so each column appears at most once, in
                ' ascending order; hits at x 3, 4 and 7 give {3, 4, 7}.
                If test(bitmap.GetPixel(x, y)) Then
                    found.Add(x)
                    Exit For
                End If
            Next
        Next
        Return found
    End Function

    <Fact>
    Public Sub ToggleBoxDrawsItsCheckMarkOnlyWhenActive()
        Dim box As New Theming.ThemedPanel()
        box.SetBounds(0, 0, 120, 16)
        box.Text = "Caption"
        box.FillColor = Color.FromArgb(0, 0, 120)

        Dim inactive As Bitmap = Paint(box)
        Assert.Equal(Color.FromArgb(0, 0, 120).ToArgb(), inactive.GetPixel(118, 0).ToArgb())
        ' Columns 0 to 18 are treated as the box: no white there while inactive, but the caption
        ' to the right must have some.
        Assert.Empty(Columns(inactive, 0, 19, 0, 16, AddressOf IsWhite))
        Assert.NotEmpty(Columns(inactive, 19, 120, 0, 16, AddressOf IsWhite))

        box.ToggleActive()
        Assert.True(box.IsActive)
        ' The mark is sought only in the box interior, columns 4 to 14 and rows 3 to 13, so
        ' caption pixels cannot satisfy it.
        Assert.NotEmpty(Columns(Paint(box), 4, 15, 3, 14, AddressOf IsWhite))
        box.ToggleActive()
        ' A second toggle must clear the mark, so ToggleActive is expected to flip the state, not
        ' set it.
        Assert.Empty(Columns(Paint(box), 4, 15, 3, 14, AddressOf IsWhite))
    End Sub

    <Fact>
    Public Sub ToggleBoxFollowsTheMouse()
        Dim box As New PointedPanel()
        box.SetBounds(0, 0, 120, 16)
        ' The red level of a pixel inside the box's gradient: lighter while hovered.
        Dim shade As Func(Of Integer) = Function() Paint(box).GetPixel(8, 4).R
        Dim normal As Integer = shade()

        box.PointerEnter()
        Dim hover As Integer = shade()
        Assert.True(hover > normal, String.Format("hover {0}, normal {1}", hover, normal))
        box.Press()
        ' Pressing is expected to look like no hover, and releasing to return to the hover shade.
        Assert.Equal(normal, shade())
        box.Release()
        Assert.Equal(hover, shade())
        box.PointerLeave()
        Assert.Equal(normal, shade())
    End Sub

    <Fact>
    Public Sub HeaderCentresItsCaption()
        Dim header As New Gradients.GradientHeader()
        header.SetBounds(0, 0, 200, 24)
        header.Text = "Title"
        Dim image As Bitmap = Paint(header)

        Assert.Equal(Color.FromArgb(120, 120, 120).ToArgb(), image.GetPixel(0, 12).ToArgb())
        ' The 4-px margin keeps the header's edge out of the search.
        Dim caption As List(Of Integer) = Columns(image, 4, 196, 4, 20, AddressOf IsWhite)
        Assert.NotEmpty(caption)
        ' The midpoint of the first and last white columns must lie within 3 px of x = 100, the
        ' centre of the 200-px header; columns 82 to 118 give exactly 100.
        Assert.InRange((caption.First() + caption.Last()) / 2.0, 97.0, 103.0)
    End Sub

    <Fact>
    Public Sub ShimmerBarFillsItsShareAndMovesItsShine()
        Dim bar As New ShimmerControls.ShimmerProgressBar()
        bar.SetBounds(0, 0, 200, 20)
        bar.ShineColor = Color.White
        bar.Value = 50
        ' An out-of-range value is expected to be ignored, not clamped, so Value stays 50.
        bar.Value = -5
        Assert.Equal(50, bar.Value)
        Dim image As Bitmap = Paint(bar)
        ' At 50 of 100 on a 200-px bar, x = 50 lies in the filled half and x = 150 in the empty
        ' half, both on the middle row.
        Assert.Equal(Color.Black.ToArgb(), image.GetPixel(50, 10).ToArgb())
        Assert.Equal(Color.FromArgb(120, 120, 120).ToArgb(), image.GetPixel(150, 10).ToArgb())

        ' The shine shows only over the fill, and each tick moves it on.
        bar.IsAnimating = True
        Dim places As New HashSet(Of Integer)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' Samples until the shine has been seen at three different columns or 5 seconds pass;
        ' DoEvents handles pending window messages between samples.
        While places.Count < 3 AndAlso watch.ElapsedMilliseconds < 5000
            Application.DoEvents()
            Dim shine As List(Of Integer) = Columns(Paint(bar), 0, 200, 10, 11, AddressOf IsWhite)
            ' The fill spans columns 0 to 100 at 50 percent, so any white at x = 101 or beyond is
            ' shine outside it.
            Assert.True(shine.All(Function(x) x < 101), "shine past the fill")
            If shine.Count > 0 Then places.Add(shine.First())
            Threading.Thread.Sleep(10)
        End While
        Assert.Equal(3, places.Count)

        ' Stopped, the timer no longer moves the shine.
        bar.IsAnimating = False
        Dim stopped As List(Of Integer) = Columns(Paint(bar), 0, 200, 10, 11, AddressOf IsWhite)
        watch.Restart()
        While watch.ElapsedMilliseconds < 300
            Application.DoEvents()
        End While
        ' After 300 ms of message pumping the white columns must be exactly those captured right
        ' after stopping.
        Assert.Equal(stopped, Columns(Paint(bar), 0, 200, 10, 11, AddressOf IsWhite))
    End Sub

    <Fact>
    Public Sub StripedBarFillsItsShareOfTheWidth()
        Dim bar As New WatchedBar()
        ' The handle is created before sizing, so the first animation thread exists when
        ' AnimationThread waits for it.
        bar.CreateControl()
        bar.SetBounds(0, 0, 200, 20)
        bar.Value = 50
        Dim image As Bitmap = Paint(bar)

        Dim filled As List(Of Integer) = Columns(image, 0, 200, 10, 11, AddressOf IsOrange)
        ' Orange on row 10 must start just inside the border and end near x = 100, half of 200.
        Assert.InRange(filled.First(), 1, 3)
        Assert.InRange(filled.Last(), 97, 100)
        ' Count equal to span means the orange columns form one run with no gaps.
        Assert.Equal(filled.Last() - filled.First() + 1, filled.Count)

        ' One animation thread per handle: it ends when the handle is recreated or the bar disposed.
        Dim first As Threading.Thread = bar.AnimationThread()
        Assert.NotNull(first)
        bar.Recreate()
        ' Join(1000) returns True only if the thread ended within a second.
        Assert.True(first.Join(1000))
        Dim second As Threading.Thread = bar.AnimationThread()
        Assert.NotNull(second)
        bar.Dispose()
        Assert.True(second.Join(1000))
    End Sub

    <Fact>
    Public Sub StripedBarKeepsValueWithinMaximum()
        Dim bar As New ReactorControls.ReactorProgressBar()
        bar.Value = 150
        ' Unlike the shimmer bar's ignored -5, a too-large value is expected to clamp to Maximum;
        ' lowering Maximum pulls Value down, raising it later does not restore 150.
        Assert.Equal(100, bar.Value)
        bar.Maximum = 40
        Assert.Equal(40, bar.Value)
        bar.Maximum = 60
        Assert.Equal(40, bar.Value)
    End Sub

    <Fact>
    Public Sub TabControlDrawsTheSelectedTabOrange()
        Dim tabs As New ReactorControls.ReactorTabControl()
        tabs.SetBounds(0, 0, 300, 150)
        tabs.TabPages.Add("First")
        tabs.TabPages.Add("Second")
        ' The handle is created before GetTabRect and painting are used.
        tabs.CreateControl()

        For selected As Integer = 0 To 1
            tabs.SelectedIndex = selected
            Dim image As Bitmap = Paint(tabs)
            For i As Integer = 0 To 1
                Dim tab As Rectangle = tabs.GetTabRect(i)
                ' Fixed 80-px tabs inside the 25-px header bar; Mono widens the selected one a little.
                Assert.InRange(tab.Bottom, 1, 25)
                Assert.InRange(tab.Width, 80, 84)
                ' The sample point lies inside the selected tab's inset fill: a tab at (2, 2)
                ' sized 80x20 is sampled at (8, 17), within the fill covering x 5 to 76 and y 5 to
                ' 18.
                Assert.Equal(i = selected, IsOrange(image.GetPixel(tab.X + 6, tab.Y + tab.Height - 5)))
            Next
        Next
    End Sub
End Class
