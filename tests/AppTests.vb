''' <summary>
''' Each test starts the app as the host does (App.Main), with a camera folder and a Pictures folder of
''' its own, types commands on standard input and reads the screen back from standard output.
''' </summary>
Public Class AppTests
    ''' <summary>
    ''' Each test instance gets its own fresh temporary directory, so no camera file or album photo
    ''' carries over from another test. The album is built under Home, which the constructor exports
    ''' as HOME.
    ''' </summary>
    Private ReadOnly Home As String = Directory.CreateTempSubdirectory().FullName
    Private ReadOnly Cameras As String = Path.Combine(Home, "cameras")
    Private ReadOnly Album As String = Path.Combine(Home, "Pictures", "PhotoAlbum")
    ''' <summary>
    ''' Fourteen digits match the shot name pattern, and this fixed date sorts before any shot taken
    ''' now, which lets Photos().Last() pick the fresh shot.
    ''' </summary>
    Private Const OldPhoto As String = "20200101000000.jpg"

    ''' <summary>
    ''' Environment variables are process-wide, so each instance overwrites them. The single camera
    ''' file holds bytes 1, 2, 3, which the shutter tests compare saved photos against.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Cameras)
        File.WriteAllBytes(Path.Combine(Cameras, "front.jpg"), {1, 2, 3})
        Environment.SetEnvironmentVariable("HOME", Home)
        Environment.SetEnvironmentVariable("CAMERAS", Cameras)
    End Sub

    ''' <summary>Runs the app through the commands and returns all that it printed.</summary>
    Private Function Run(ParamArray commands As String()) As String
        Dim output As New StringWriter
        ' Joining with LF puts each command on its own input line, read in the order given.
        Console.SetIn(New StringReader(String.Join(vbLf, commands)))
        Console.SetOut(output)
        ' The output is read only after Main returns, so everything printed during the run is
        ' captured.
        App.Main()
        Return output.ToString()
    End Function

    ''' <summary>The last screen that the run printed, with what followed it.</summary>
    Private Function LastScreen(ParamArray commands As String()) As String
        Return LastScreenOf(Run(commands))
    End Function

    Private Shared Function LastScreenOf(output As String) As String
        ' The leading LF lets a blank line at the very start of the output count as a screen
        ' break. For output "a\n\nb\n\nc", LastIndexOf finds the final blank line and the result
        ' is "\n\nc".
        Dim text = vbLf & output
        Return text.Substring(text.LastIndexOf(vbLf & vbLf))
    End Function

    Private Sub AddPhoto(name As String)
        Directory.CreateDirectory(Album)
        ' The single byte 9 keeps existing photos apart from camera shots, which carry the camera
        ' file's bytes.
        File.WriteAllBytes(Path.Combine(Album, name), {9})
    End Sub

    Private Function Photos() As String()
        ' Sorting the timestamp names puts them oldest first.
        Return Directory.GetFiles(Album).Select(Function(f) Path.GetFileName(f)).Order().ToArray()
    End Function

    <Fact>
    Public Sub LaunchShowsTheCameraPreviewingWithTheShutterEnabled()
        ' With no commands, the last screen is the one printed at launch.
        Dim screen = LastScreen()
        Assert.Contains("CaptureElement CaptureElement1 previewing front", screen)
        Assert.Contains("ComboBox cameraComboBox [*front]", screen)
        Assert.Contains("Button shutterButton ""撮影""" & vbLf, screen)
        Assert.Contains("Button ichiranButton ""一覧"" disabled", screen)

        AddPhoto(OldPhoto)
        ' A second Run starts the app again, now with one photo in the album, and the list button
        ' shows without "disabled".
        Assert.Contains("Button ichiranButton ""一覧""" & vbLf, LastScreen())
    End Sub

    <Fact>
    Public Sub NoCameraShowsTheDialogAndDisablesTheShutter()
        ' Removing the only camera file leaves the camera folder empty.
        File.Delete(Path.Combine(Cameras, "front.jpg"))
        Dim output = Run()
        Assert.Contains("dialog: カメラが装備されておりません。", output)
        Assert.Contains("Button shutterButton ""撮影"" disabled", output)
    End Sub

    <Fact>
    Public Sub AnotherCameraPreviewsAndTakesTheNextPhoto()
        File.WriteAllBytes(Path.Combine(Cameras, "rear.png"), {4, 5, 6})
        ' Index 1 is the second entry, shown as rear in the list checked below.
        Assert.Contains("previewing rear", LastScreen("select cameraComboBox 1"))

        Assert.Contains("ComboBox cameraComboBox [front, *rear]", LastScreen("select cameraComboBox 1", "tap shutterButton"))
        ' Single also checks that exactly one file was saved, and the rear camera's bytes 4, 5, 6
        ' show which camera took it.
        Assert.Equal({4, 5, 6}, File.ReadAllBytes(Path.Combine(Album, Photos().Single())))
    End Sub

    <Fact>
    Public Sub ShutterSavesTheCameraPictureAndShowsTheFreshShotsCard()
        AddPhoto(OldPhoto)
        Dim screen = LastScreen("tap shutterButton")
        Dim shot = Photos().Last()
        Assert.Matches("^\d{14}\.jpg$", shot)
        Assert.Equal({1, 2, 3}, File.ReadAllBytes(Path.Combine(Album, shot)))
        ' The shutter's card and the card that DataReload adds both show the fresh shot.
        Assert.Equal(2, screen.Split("Image " & shot).Length - 1)
        ' The old photo is not on the last screen, though it is still in the album.
        Assert.DoesNotContain("Image " & OldPhoto, screen)
    End Sub

    <Fact>
    Public Sub DragMovesScalesAndTurnsTheShuttersCard()
        Dim screen = LastScreen("tap shutterButton", "drag 7 40 30 1.5 20")
        ' The card keeps its canvas position 10,10 while the drag's values appear as translate,
        ' scale and rotation.
        Assert.Contains("6 StackPanel Canvas.Top=10 Canvas.Left=10 Canvas.ZIndex=0 translate=40,30 scale=1.5,1.5 rotation=20", screen)
    End Sub

    <Fact>
    Public Sub DeleteOnTheFreshCardDeletesItsFileAndClearsTheCanvasOnceTheFolderIsEmpty()
        Dim output = Run("tap shutterButton", "tap 11")
        Assert.Contains("dialog: 削除しました。", output)
        Assert.Empty(Photos())
        ' Only the last screen is checked, so this shows the state after the delete.
        Assert.DoesNotContain("Image", LastScreenOf(output))

        ' A second tap on the same card finds its file gone and deletes nothing more.
        AddPhoto(OldPhoto)
        Dim screen = LastScreen("tap shutterButton", "tap 11", "tap 11")
        Assert.Equal({OldPhoto}, Photos())
        Assert.Contains("Image", screen)
    End Sub

    <Fact>
    Public Sub ListShowsEveryPhotoWithoutTheCameraControls()
        AddPhoto(OldPhoto)
        AddPhoto("20210101000000.jpg")
        Dim screen = LastScreen("tap ichiranButton")
        Assert.DoesNotContain("cameraComboBox", screen)
        Assert.DoesNotContain("AppBar1", screen)
        ' The indentation must match exactly, placing the list page directly inside the frame.
        Assert.Contains("Frame myFrame" & vbLf & "        7 DataIchiranShowPage", screen)
        For Each photo In Photos()
            Assert.Contains($"Image {photo}", screen)
            Assert.Contains($"TextBlock ""{photo}""", screen)
        Next
        ' Split yields one more piece than matches, so two pieces each of show and delete mean one
        ' pair of labels per photo.
        Assert.Equal(2, screen.Split("TextBlock ""show""").Length - 1)
        Assert.Equal(2, screen.Split("TextBlock ""delete""").Length - 1)
    End Sub

    <Fact>
    Public Sub DeleteOnTheListDeletesThatFileAndRebuildsTheList()
        AddPhoto(OldPhoto)
        AddPhoto("20210101000000.jpg")
        Dim output = Run("tap ichiranButton", "tap 15")
        Assert.Contains("dialog: 削除しました。", output)
        ' Only the newer photo is left, so tap 15 hit the older photo's delete.
        Assert.Equal({"20210101000000.jpg"}, Photos())
        Dim screen = LastScreenOf(output)
        Assert.DoesNotContain(OldPhoto, screen)
        Assert.Contains("TextBlock ""20210101000000.jpg""", screen)
    End Sub

    <Fact>
    Public Sub BackBringsTheCameraBackAndRestartsThePreview()
        AddPhoto(OldPhoto)
        ' The list is opened after a shot, so going back must restart the preview rather than keep
        ' a stale state.
        Dim screen = LastScreen("tap shutterButton", "tap ichiranButton", "tap backButton")
        Assert.DoesNotContain("myFrame", screen)
        Assert.Contains("previewing front", screen)
        Assert.Contains("ComboBox cameraComboBox [*front]", screen)
        Assert.Contains("Button shutterButton ""撮影""" & vbLf, screen)
    End Sub

    <Fact>
    Public Sub AboutOpensAtTheRightEdgeAndATapOutsideClosesIt()
        ' The settings command with no name prints the menu entries.
        Assert.Contains("settings: このアプリについて, プライバシーポリシー", Run("settings"))
        Dim screen = LastScreen("settings このアプリについて")
        Assert.Contains("Popup Canvas.Left=1020 Canvas.Top=0 size=346x768" & vbLf & "  14 AboutControl", screen)
        ' Tapping 4 is a tap outside the popup, after which no Popup line is printed.
        Assert.DoesNotContain("Popup", LastScreen("settings このアプリについて", "tap 4"))
    End Sub

    <Fact>
    Public Sub PrivacyPolicyShowsInTheFrameAndBackHidesIt()
        Assert.Contains("Frame myFrame" & vbLf & "        9 privacyPolicyPage", LastScreen("settings プライバシーポリシー"))
        Assert.DoesNotContain("privacyPolicyPage", LastScreen("settings プライバシーポリシー", "tap backButton"))
    End Sub

    <Fact>
    Public Sub LeavingCompletesTheSuspendingDeferral()
        ' EndsWith requires the deferral line to be the last thing printed, and the empty album
        ' shows that the shutter tap after exit saved nothing.
        Assert.EndsWith("suspending: deferral completed" & vbLf, Run("exit", "tap shutterButton"))
        Assert.Empty(Photos())
    End Sub
End Class
