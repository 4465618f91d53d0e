''' <summary>
''' One form holding each control of the library, set up as a host program would.
''' </summary>
Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' Builds every control in code and places it with SetBounds, stacking them at y = 10, 45, 75,
    ''' 105 and 135 inside the 420x300 client area.
    ''' </summary>
    Sub New()
        Text = "Themed controls"
        ClientSize = New Size(420, 300)
        BackColor = Color.FromArgb(40, 40, 40)

        Dim header As New Gradients.GradientHeader()
        header.Text = "Themed controls"
        header.SetBounds(10, 10, 400, 24)

        Dim toggle As New Theming.ThemedPanel()
        toggle.Text = "Click the box"
        ' Matches the form's BackColor of (40, 40, 40) set above.
        toggle.FillColor = Color.FromArgb(40, 40, 40)
        toggle.SetBounds(10, 45, 200, 16)
        ' The lambda captures the local toggle, so each click flips that panel's active state.
        AddHandler toggle.Click, Sub() toggle.ToggleActive()

        Dim shimmer As New ShimmerControls.ShimmerProgressBar()
        shimmer.SetBounds(10, 75, 400, 20)
        shimmer.BorderColor = Color.Gray
        shimmer.TrackColor = Color.Black
        shimmer.HighlightColor = Color.SkyBlue
        shimmer.ShineColor = Color.White
        shimmer.Value = 70
        shimmer.IsAnimating = True

        Dim striped As New ReactorControls.ReactorProgressBar()
        striped.SetBounds(10, 105, 400, 20)
        striped.Value = 60

        Dim tabs As New ReactorControls.ReactorTabControl()
        tabs.SetBounds(10, 135, 400, 155)
        tabs.TabPages.Add("First")
        tabs.TabPages.Add("Second")

        ' The controls appear only once added here, in array order.
        Controls.AddRange(New Control() {header, toggle, shimmer, striped, tabs})
    End Sub

    Shared Sub Main()
        Application.Run(New ExampleForm())
    End Sub
End Class
