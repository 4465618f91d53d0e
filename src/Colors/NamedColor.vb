' Holds a named color whose value is set directly or parsed from an HTML color string, and formats
' it back as a hex code.
Namespace Colors
Structure NamedColor
    Public Name As String
    Private _color As Drawing.Color

    Public Function GetName() As String
        Return Name
    End Function

    Public Function GetColor() As Drawing.Color
        Return _color
    End Function

    Public Sub SetColor(ByVal value As Drawing.Color)
        _color = value
    End Sub

    Public Function GetHexCode() As String
        ' Alpha is dropped and digits are lowercase: R=255, G=0, B=16 gives "#ff0010".
        Return String.Format("#{0}{1}{2}", _color.R.ToString("x2"), _color.G.ToString("x2"), _color.B.ToString("x2"))
    End Function

    Public Sub SetHtml(ByVal value As String)
        ' Any parse exception is swallowed, leaving _color unchanged.
        Try
            _color = Drawing.ColorTranslator.FromHtml(value)
        Catch
        End Try
    End Sub

    Sub New(ByVal colorName As String, ByVal color As Drawing.Color)
        Name = colorName
        _color = color
    End Sub
End Structure
End Namespace
