' Stand-in for the Windows Runtime's storage (Windows.Storage), on the disk: the Videos library is the
' user's videos folder (XDG_VIDEOS_DIR, else $HOME/Videos).
Namespace Windows.Storage
    Public Enum CreationCollisionOption
        OpenIfExists
    End Enum

    Public Enum FileAccessMode
        Read
    End Enum

    Public Class KnownFolders
        ''' <summary>
        ''' Needs no declared capability, unlike the real VideosLibrary.
        ''' </summary>
        Public Shared ReadOnly Property VideosLibrary As New StorageFolder(Environment.GetFolderPath(Environment.SpecialFolder.MyVideos, Environment.SpecialFolderOption.DoNotVerify))
    End Class

    Public Class StorageFolder
        Private ReadOnly folder As String

        Friend Sub New(folder As String)
            Me.folder = folder
        End Sub

        Public Function CreateFolderAsync(desiredName As String, options As CreationCollisionOption) As Task(Of StorageFolder)
            Return Task.FromResult(New StorageFolder(Directory.CreateDirectory(Path.Combine(folder, desiredName)).FullName))
        End Function

        Public Function CreateFileAsync(desiredName As String, options As CreationCollisionOption) As Task(Of StorageFile)
            File.Open(Path.Combine(folder, desiredName), FileMode.OpenOrCreate).Dispose()
            Return GetFileAsync(desiredName)
        End Function

        ' The folder's files, sorted by name.
        Public Function GetFilesAsync() As Task(Of IReadOnlyList(Of StorageFile))
            Return Task.FromResult(Of IReadOnlyList(Of StorageFile))(Directory.GetFiles(folder).Order(StringComparer.Ordinal).Select(Function(f) New StorageFile(f)).ToList())
        End Function

        Public Function GetFileAsync(name As String) As Task(Of StorageFile)
            Dim file = Path.Combine(folder, name)
            If Not IO.File.Exists(file) Then Throw New FileNotFoundException("No such file.", file)
            Return Task.FromResult(New StorageFile(file))
        End Function
    End Class

    Public Interface IStorageFile
        ReadOnly Property Path As String
    End Interface

    Public Class StorageFile
        Implements IStorageFile

        Friend Sub New(path As String)
            Me.Path = path
        End Sub

        Public ReadOnly Property Path As String Implements IStorageFile.Path

        Public ReadOnly Property ContentType As String
            Get
                Return HeyRed.Mime.MimeTypesMap.GetMimeType(Path)
            End Get
        End Property

        ''' <summary>
        ''' A file that is already gone is no error here, because File.Delete ignores a missing
        ''' path; the real DeleteAsync fails for a missing file.
        ''' </summary>
        Public Function DeleteAsync() As Task
            File.Delete(Path)
            Return Task.CompletedTask
        End Function

        ' A read-only stream of the file.
        Public Function OpenAsync(accessMode As FileAccessMode) As Task(Of Stream)
            Return Task.FromResult(Of Stream)(File.OpenRead(Path))
        End Function
    End Class
End Namespace
