' Stand-in for the Windows Runtime's storage (Windows.Storage): real folders and files under the user's
' Pictures folder. Every Async member does its work at once and returns a finished Task.
Namespace Windows.Storage
    Public Enum CreationCollisionOption
        ReplaceExisting = 1
        OpenIfExists = 3
    End Enum

    Public NotInheritable Class KnownFolders
        Public Shared ReadOnly Property PicturesLibrary As StorageFolder
            Get
                ' This is only the user's Pictures folder, created if it is missing, while the
                ' Windows library can span several folders.
                Return New StorageFolder(Environment.GetFolderPath(Environment.SpecialFolder.MyPictures, Environment.SpecialFolderOption.Create))
            End Get
        End Property
    End Class

    Public Interface IStorageFile
        ReadOnly Property Name As String
        Function OpenReadAsync() As Task(Of IRandomAccessStreamWithContentType)
        Function DeleteAsync() As Task
    End Interface

    Public NotInheritable Class StorageFile
        Implements IStorageFile
        Friend ReadOnly Path As String

        Friend Sub New(path As String)
            Me.Path = path
        End Sub

        Public ReadOnly Property Name As String Implements IStorageFile.Name
            Get
                Return IO.Path.GetFileName(Path)
            End Get
        End Property

        Public Function OpenReadAsync() As Task(Of IRandomAccessStreamWithContentType) Implements IStorageFile.OpenReadAsync
            Return Task.FromResult(Of IRandomAccessStreamWithContentType)(New FileRandomAccessStream(Path))
        End Function

        Public Function DeleteAsync() As Task Implements IStorageFile.DeleteAsync
            If Not IO.File.Exists(Path) Then Throw New IO.FileNotFoundException("no file " & Path, Path)
            IO.File.Delete(Path)
            Return Task.CompletedTask
        End Function
    End Class

    Public NotInheritable Class StorageFolder
        Private ReadOnly Path As String

        Friend Sub New(path As String)
            Me.Path = path
        End Sub

        ''' <summary>Only OpenIfExists, the one option that the app asks for.</summary>
        Public Function CreateFolderAsync(desiredName As String, options As CreationCollisionOption) As Task(Of StorageFolder)
            Return Task.FromResult(New StorageFolder(IO.Directory.CreateDirectory(IO.Path.Combine(Path, desiredName)).FullName))
        End Function

        Public Function GetFolderAsync(name As String) As Task(Of StorageFolder)
            Dim folder = IO.Path.Combine(Path, name)
            If Not IO.Directory.Exists(folder) Then Throw New IO.FileNotFoundException("no folder " & folder, folder)
            Return Task.FromResult(New StorageFolder(folder))
        End Function

        Public Function GetFilesAsync() As Task(Of IReadOnlyList(Of StorageFile))
            Dim files = IO.Directory.GetFiles(Path).OrderBy(Function(f) f, StringComparer.Ordinal)
            Return Task.FromResult(Of IReadOnlyList(Of StorageFile))(files.Select(Function(f) New StorageFile(f)).ToList())
        End Function

        ''' <summary>Only ReplaceExisting, the one option that the app asks for.</summary>
        Public Function CreateFileAsync(desiredName As String, options As CreationCollisionOption) As Task(Of StorageFile)
            Dim file = IO.Path.Combine(Path, desiredName)
            IO.File.Create(file).Dispose()
            Return Task.FromResult(New StorageFile(file))
        End Function
    End Class
End Namespace

Namespace Windows.Storage.Streams
    Public Interface IRandomAccessStreamWithContentType
    End Interface

    Friend NotInheritable Class FileRandomAccessStream
        Inherits IO.FileStream
        Implements IRandomAccessStreamWithContentType

        Friend Sub New(path As String)
            MyBase.New(path, IO.FileMode.Open, IO.FileAccess.Read)
        End Sub
    End Class
End Namespace
