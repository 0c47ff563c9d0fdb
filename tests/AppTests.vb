''' <summary>
''' Each test starts the app as the host does (App.Main), with a camera folder and a Pictures folder of
''' its own, types commands on standard input and reads the screen back from standard output.
''' </summary>
Public Class AppTests
    Private ReadOnly Home As String = Directory.CreateTempSubdirectory().FullName
    Private ReadOnly Cameras As String = Path.Combine(Home, "cameras")

    Public Sub New()
        Directory.CreateDirectory(Cameras)
        File.WriteAllBytes(Path.Combine(Cameras, "front.jpg"), {1, 2, 3})
        Environment.SetEnvironmentVariable("HOME", Home)
        Environment.SetEnvironmentVariable("CAMERAS", Cameras)
    End Sub

    ''' <summary>Runs the app through the commands; returns the last screen and what followed it.</summary>
    Private Function Run(ParamArray commands As String()) As String
        Dim output As New StringWriter
        Console.SetIn(New StringReader(String.Join(vbLf, commands)))
        Console.SetOut(output)
        App.Main()
        Dim text = vbLf & output.ToString()
        Return text.Substring(text.LastIndexOf(vbLf & vbLf))
    End Function

    <Fact>
    Public Sub LaunchShowsTheCameraPreviewingWithTheShutterEnabled()
        Dim screen = Run()
        Assert.Contains("CaptureElement CaptureElement1 previewing front", screen)
        Assert.Contains("ComboBox cameraComboBox [*front]", screen)
        Assert.Contains("Button shutterButton ""撮影""" & vbLf, screen)
        Assert.Contains("Button ichiranButton ""一覧"" disabled", screen)
    End Sub
End Class
