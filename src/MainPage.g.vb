' Written by hand in place of what a Windows build generates from MainPage.xaml.
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Class MainPage
    Friend WithEvents AppBar1 As AppBar
    Friend WithEvents shutterButton As Button
    Friend WithEvents ichiranButton As Button
    Friend WithEvents CaptureElement1 As CaptureElement
    Friend WithEvents PhotoArea As Canvas
    Friend WithEvents cameraComboBox As ComboBox
    Friend WithEvents MediaElement1 As MediaElement
    Friend WithEvents myFrame As Frame
    Friend WithEvents backButton As Button

    Private Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("ms-appx:///MainPage.xaml"))
        AppBar1 = FindName("AppBar1")
        shutterButton = FindName("shutterButton")
        ichiranButton = FindName("ichiranButton")
        CaptureElement1 = FindName("CaptureElement1")
        PhotoArea = FindName("PhotoArea")
        cameraComboBox = FindName("cameraComboBox")
        MediaElement1 = FindName("MediaElement1")
        myFrame = FindName("myFrame")
        backButton = FindName("backButton")
    End Sub
End Class
