Namespace ReactorControls
Partial Public Class ReactorTabControl
    ''' <summary>
    ''' Fixed 80x20 tabs, so each tab and its caption fit inside the 25-px header bar that OnPaint draws.
    ''' </summary>
    Private Shared Sub InitializeBase(ByVal tabs As TabControl)
        tabs.SizeMode = TabSizeMode.Fixed
        tabs.ItemSize = New Size(80, 20)
    End Sub
End Class
End Namespace
