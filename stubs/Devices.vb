' Stand-in for the Windows Runtime's cameras (Windows.Devices.Enumeration, Windows.Media.Capture): each
' image file in the folder that the environment variable CAMERAS names is one camera, and what it sees.
Namespace Windows.Devices.Enumeration
    Public Enum DeviceClass
        VideoCapture = 4
    End Enum

    Public NotInheritable Class DeviceInformation
        Private Shared ReadOnly ImageTypes As String() = {".jpg", ".jpeg", ".png", ".bmp", ".gif"}
        Public Property Name As String
        Public Property Id As String

        ''' <summary>
        ''' The device class argument is ignored here, and every image file in the folder counts as
        ''' a camera, whereas Windows lists the actual devices of the requested class.
        ''' </summary>
        Public Shared Function FindAllAsync(deviceClass As DeviceClass) As Task(Of DeviceInformationCollection)
            Dim folder = Environment.GetEnvironmentVariable("CAMERAS")
            Dim cameras As New DeviceInformationCollection
            If Not String.IsNullOrEmpty(folder) Then
                For Each file In IO.Directory.GetFiles(folder).Where(Function(f) ImageTypes.Contains(IO.Path.GetExtension(f).ToLowerInvariant())).OrderBy(Function(f) f, StringComparer.Ordinal)
                    cameras.Add(New DeviceInformation With {.Name = IO.Path.GetFileNameWithoutExtension(file), .Id = IO.Path.GetFullPath(file)})
                Next
            End If
            Return Task.FromResult(cameras)
        End Function
    End Class

    Public NotInheritable Class DeviceInformationCollection
        Inherits List(Of DeviceInformation)
    End Class
End Namespace

Namespace Windows.Media.Capture
    Public NotInheritable Class MediaCaptureInitializationSettings
        Public Property VideoDeviceId As String
    End Class

    Public NotInheritable Class MediaCapture
        Friend Camera As Devices.Enumeration.DeviceInformation
        Friend Previewing As Boolean

        Public Function InitializeAsync(mediaCaptureInitializationSettings As MediaCaptureInitializationSettings) As Task
            Dim id = mediaCaptureInitializationSettings.VideoDeviceId
            Camera = Devices.Enumeration.DeviceInformation.FindAllAsync(Devices.Enumeration.DeviceClass.VideoCapture).Result.FirstOrDefault(Function(d) d.Id = id)
            If Camera Is Nothing Then Throw New ArgumentException("no camera " & id)
            Return Task.CompletedTask
        End Function

        Public Function StartPreviewAsync() As Task
            Previewing = True
            Return Task.CompletedTask
        End Function

        Public Function StopPreviewAsync() As Task
            Previewing = False
            Return Task.CompletedTask
        End Function

        ''' <summary>
        ''' The encoding argument is ignored: the camera's image file is copied unchanged, so its
        ''' format is kept rather than being encoded as JPEG.
        ''' </summary>
        Public Function CapturePhotoToStorageFileAsync(type As MediaProperties.ImageEncodingProperties, file As IStorageFile) As Task
            If Camera Is Nothing Then Throw New InvalidOperationException("the capture is not initialized")
            IO.File.Copy(Camera.Id, DirectCast(file, StorageFile).Path, True)
            Return Task.CompletedTask
        End Function
    End Class
End Namespace

Namespace Windows.Media.MediaProperties
    Public NotInheritable Class ImageEncodingProperties
        Public Shared Function CreateJpeg() As ImageEncodingProperties
            Return New ImageEncodingProperties
        End Function
    End Class
End Namespace
