' Written by hand in place of what a Windows build generates from AboutControl.xaml.
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Class AboutControl
    Private Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("ms-appx:///AboutControl.xaml"))
    End Sub
End Class
