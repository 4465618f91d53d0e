Namespace 曲尼德莢維室幣巴酒羅美本四負性嗯另月斯府氨還瓜戲里特斯姐然貝毛拉爾伴件貝賃體爾阿合普小羅盟慌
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
