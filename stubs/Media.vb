' Stand-in for the Windows Runtime's microphone (Windows.Media.Capture) and speakers (MediaElement): the
' microphone gives silence, 8,000 zero bytes a second, and the speakers play a stream at the same rate.
Namespace Windows.Media.Capture
    Public Enum StreamingCaptureMode
        Audio
    End Enum

    Public Class MediaCaptureInitializationSettings
        Public Property AudioDeviceId As String
        Public Property StreamingCaptureMode As StreamingCaptureMode
    End Class

    Public Class MediaCapture
        Private file As FileStream
        Private started As DateTime

        ''' <summary>
        ''' Ignores its settings and always completes, unlike the real InitializeAsync, which opens
        ''' the capture device and can fail.
        ''' </summary>
        Public Function InitializeAsync(mediaCaptureInitializationSettings As MediaCaptureInitializationSettings) As Task
            Return Task.CompletedTask
        End Function

        Public Function StartRecordToStorageFileAsync(encodingProfile As MediaProperties.MediaEncodingProfile, file As Storage.StorageFile) As Task
            Me.file = New FileStream(file.Path, FileMode.Create, FileAccess.Write, FileShare.ReadWrite Or FileShare.Delete)
            started = DateTime.Now
            Return Task.CompletedTask
        End Function

        ' Writes the silence recorded since the start and closes the file.
        Public Function StopRecordAsync() As Task
            If file IsNot Nothing Then
                file.SetLength(CLng((DateTime.Now - started).TotalSeconds * 8000))
                file.Dispose()
                file = Nothing
            End If
            Return Task.CompletedTask
        End Function
    End Class
End Namespace

Namespace Windows.Media.MediaProperties
    Public Enum VideoEncodingQuality
        Auto
    End Enum

    Public Class MediaEncodingProfile
        ''' <summary>
        ''' The quality argument is ignored, and the profile carries no encoding settings.
        ''' </summary>
        Public Shared Function CreateMp4(quality As VideoEncodingQuality) As MediaEncodingProfile
            Return New MediaEncodingProfile()
        End Function
    End Class
End Namespace

Namespace Windows.UI.Xaml.Controls
    Public Class MediaElement
        Inherits UIElement
        Private source As Stream
        Private contentType As String
        Private run As Integer
        Private playing As Boolean
        Public Property AutoPlay As Boolean = True
        Public Property Position As TimeSpan
        Public Event MediaEnded As RoutedEventHandler

        Public Sub SetSource(stream As Stream, mimeType As String)
            [Stop]()
            source?.Dispose()
            source = stream
            contentType = mimeType
            If AutoPlay Then Play()
        End Sub

        ' Plays the stream's length, then raises MediaEnded unless stopped or played again meanwhile.
        Public Async Sub Play()
            run += 1
            Dim id = run
            playing = True
            Await Task.Delay(TimeSpan.FromSeconds(source.Length / 8000))
            If id <> run Then Return
            playing = False
            RaiseEvent MediaEnded(Me, New RoutedEventArgs())
        End Sub

        ''' <summary>
        ''' Position is left as it is, whereas the real MediaElement.Stop also sets playback back to
        ''' the beginning.
        ''' </summary>
        Public Sub [Stop]()
            run += 1
            playing = False
        End Sub

        Friend Overrides Function State() As String
            Return If(playing, "playing " & contentType & ", " & source.Length & " bytes", "stopped")
        End Function
    End Class
End Namespace
