' Written by hand in place of what a Windows build generates from privacyPolicyPage.xaml.
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Class privacyPolicyPage
    Private Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("ms-appx:///privacyPolicyPage.xaml"))
    End Sub
End Class
