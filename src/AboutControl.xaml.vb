''' <summary>
''' 設定ウィンドウの「このアプリについて」に表示するパネル。
''' </summary>
Public NotInheritable Class AboutControl
    Inherits UserControl
End Class
