''' <summary>
''' Checks that SetHtml stores a valid hex colour and that unparsable text leaves the previous code
''' in place.
''' </summary>
Public Class ColorTests
    <Fact>
    Public Sub SetHtmlKeepsTheColourOnBadInput()
        Dim named As New Colors.NamedColor("accent", Color.Black)
        named.SetHtml("#ff8000")
        Assert.Equal("#ff8000", named.GetHexCode())
        named.SetHtml("not a colour")
        Assert.Equal("#ff8000", named.GetHexCode())
    End Sub
End Class
