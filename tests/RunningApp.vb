' Runs the built program as a user does, with a fresh Videos library, and reads the screens it prints.
Public Class RunningApp
    Implements IDisposable
    Public ReadOnly SoundFolder As String = Path.Combine(Directory.CreateTempSubdirectory().FullName, "SoundFile")
    Private ReadOnly app As Process
    Private ReadOnly screens As New List(Of String)
    Private ReadOnly screen As New Text.StringBuilder()
    Private sent As Integer

    ' Starts the program with these memos of that many bytes in SoundFile.
    Public Sub New(memos As String(), Optional bytes As Integer = 16000)
        For Each memo In memos
            Directory.CreateDirectory(SoundFolder)
            File.WriteAllBytes(Path.Combine(SoundFolder, memo), New Byte(bytes - 1) {})
        Next
        Dim info As New ProcessStartInfo("dotnet", Path.Combine(AppContext.BaseDirectory, "Win8VoiceRecording.dll")) With {
            .RedirectStandardInput = True, .RedirectStandardOutput = True}
        info.Environment("XDG_VIDEOS_DIR") = Path.GetDirectoryName(SoundFolder)
        app = Process.Start(info)
        AddHandler app.OutputDataReceived, AddressOf Read
        app.BeginOutputReadLine()
    End Sub

    Public ReadOnly Property ExitCode As Integer
        Get
            Return app.ExitCode
        End Get
    End Property

    Private Sub Read(sender As Object, e As DataReceivedEventArgs)
        SyncLock screens
            If e.Data = "" Then
                screens.Add(screen.ToString())
                screen.Clear()
            Else
                screen.Append(e.Data).Append(vbLf)
            End If
        End SyncLock
    End Sub

    Public Sub Send(line As String)
        SyncLock screens
            sent = screens.Count
        End SyncLock
        app.StandardInput.WriteLine(line)
    End Sub

    ' Waits for a screen, printed after the last line sent, that shows all these lines, and returns it.
    Public Function WaitFor(ParamArray lines As String()) As String
        Dim limit = DateTime.Now.AddSeconds(40)
        Do
            SyncLock screens
                Dim found = screens.Skip(sent).FirstOrDefault(Function(s) lines.All(Function(l) (vbLf & s).Contains(vbLf & l & vbLf)))
                If found IsNot Nothing Then Return found
                If DateTime.Now > limit Then Assert.Fail("Not shown: " & String.Join(" | ", lines) & vbLf & screens.LastOrDefault())
            End SyncLock
            Thread.Sleep(50)
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        app.StandardInput.Close()
        If Not app.WaitForExit(30000) Then app.Kill()
        Directory.Delete(Path.GetDirectoryName(SoundFolder), True)
    End Sub
End Class
