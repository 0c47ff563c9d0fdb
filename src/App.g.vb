' Written by hand in place of what a Windows build generates from App.xaml.
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Class App
    Shared Sub Main()
        Application.Start(Function(p) New App())
    End Sub

    Private Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("ms-appx:///App.xaml"))
    End Sub
End Class
