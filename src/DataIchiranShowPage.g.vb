' Written by hand in place of what a Windows build generates from DataIchiranShowPage.xaml.
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Class DataIchiranShowPage
    Friend WithEvents GridView1 As GridView

    Private Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("ms-appx:///DataIchiranShowPage.xaml"))
        GridView1 = FindName("GridView1")
    End Sub
End Class
