''' <summary>
''' 設定ウィンドウの「プライバシーポリシー」で表示するページ。
''' </summary>
Public NotInheritable Class privacyPolicyPage
    Inherits Page
End Class
