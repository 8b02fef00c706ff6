''' <summary>
''' These tests run the built program through RunningApp with a fresh SoundFile folder holding the
''' named memos. They drive it by sending input lines (a button's name, a list's name with an index,
''' or a dialog's command label). They check the printed screens for whole lines. They cover the
''' first screen, recording with a countdown that ends in an OK or Cancel dialog, and playing a
''' chosen memo. Sizes and times come from the stubs: silence is recorded at 8,000 bytes a second,
''' and a stream plays for its length divided by 8,000 seconds.
''' </summary>
Public Class LaunchTests
    <Fact>
    Public Sub PlayIsOfferedOnlyWithMemos()
        ' The app is declared outside Using so that ExitCode can be read after Dispose has closed
        ' standard input and waited for the process; 0 shows that the app ends normally when input
        ' ends.
        Dim app As New RunningApp({})
        Using app
            ' With no memos, both buttons are disabled. The countdown and the list are missing
            ' from the screen because Screen prints only elements that are Visible.
            Dim screen = app.WaitFor("ComboBox1: 0:10 1:30 2:60", "stopButton: [停止] disabled", "playButton: [再生] disabled")
            Assert.DoesNotContain("CountdownControl1", screen)
            Assert.DoesNotContain("fileNameListBox", screen)
            ' RunningApp creates SoundFolder only when it writes a memo, so here the folder can
            ' only have come from the app.
            Assert.True(Directory.Exists(app.SoundFolder))
        End Using
        Assert.Equal(0, app.ExitCode)

        Using withMemos As New RunningApp({"a.mp4", "b.mp4"})
            withMemos.WaitFor("playButton: [再生]")
        End Using
    End Sub
End Class

Public Class RecordingTests
    Private Shared Function StartRecording(app As RunningApp) As String
        app.WaitFor("stopButton: [停止] disabled")
        ' Index 0 is the first combo item, 10, so the countdown should start at 10 and Stop should
        ' become enabled.
        app.Send("ComboBox1 0")
        app.WaitFor("CountdownControl1: 10", "stopButton: [停止]")
        ' Single fails unless exactly one file in the folder has a name ending in 秒.mp4, the
        ' time-stamped name the pattern below checks.
        Dim recorded = Directory.GetFiles(app.SoundFolder).Single(Function(f) f.EndsWith("秒.mp4"))
        Assert.Matches("^\d{4}年\d\d月\d\d日\d\d時\d\d分\d\d秒\.mp4$", Path.GetFileName(recorded))
        Return recorded
    End Function

    <Fact>
    Public Sub OKKeepsTheTimedMemo()
        Using app As New RunningApp({})
            Dim recorded = StartRecording(app)
            ' The dialog comes only after the 10-second countdown ends, which fits within
            ' WaitFor's 40-second limit.
            app.WaitFor("dialog: 時間経過 [OK] [キャンセル]")
            app.Send("OK")
            app.WaitFor("messageTextBlock: 保存しました。", "stopButton: [停止] disabled", "playButton: [再生]")
            ' At least 10 seconds pass before OK, and the stub writes 8,000 bytes a second, so the
            ' file holds at least 10 × 8,000 = 80,000 bytes.
            Assert.True(New FileInfo(recorded).Length >= 80000)
        End Using
    End Sub

    <Fact>
    Public Sub CancelDeletesOnlyTheTimedMemo()
        Using app As New RunningApp({"old.mp4"})
            Dim recorded = StartRecording(app)
            app.WaitFor("dialog: 時間経過 [OK] [キャンセル]")
            app.Send("キャンセル")
            app.WaitFor("messageTextBlock: 保存を中止しました。", "stopButton: [停止] disabled")
            Assert.False(File.Exists(recorded))
            ' Only the new recording goes; the memo that existed before recording is still there.
            Assert.True(File.Exists(Path.Combine(app.SoundFolder, "old.mp4")))
        End Using
    End Sub

    <Fact>
    Public Sub StopDiscardsTheRecording()
        Using app As New RunningApp({})
            Dim recorded = StartRecording(app)
            app.Send("stopButton")
            ' The line "messageTextBlock: " must appear whole, so the text has to be empty. The
            ' missing countdown shows that it was collapsed.
            Dim screen = app.WaitFor("stopButton: [停止] disabled", "messageTextBlock: ")
            Assert.DoesNotContain("CountdownControl1", screen)
            Assert.False(File.Exists(recorded))
        End Using
    End Sub
End Class

Public Class PlaybackTests
    <Fact>
    Public Sub ChosenMemoPlaysToTheEnd()
        Using app As New RunningApp({"a.mp4", "b.mp4"})
            app.WaitFor("playButton: [再生]")
            app.Send("playButton")
            ' While the list is shown, the play button's label changes to キャンセル.
            app.WaitFor("fileNameListBox: 0:a.mp4 1:b.mp4", "playButton: [キャンセル]")
            app.Send("fileNameListBox 0")
            ' 16,000 bytes play for 16,000 / 8,000 = 2 seconds, after which the next wait expects
            ' the stopped screen.
            Dim screen = app.WaitFor("ProgressRing1: active", "MediaElement1: playing video/mp4, 16000 bytes")
            Assert.DoesNotContain("fileNameListBox", screen)
            app.WaitFor("playButton: [再生]", "ProgressRing1: inactive", "MediaElement1: stopped")
        End Using
    End Sub

    <Fact>
    Public Sub CancelStopsPlayback()
        ' 800,000 bytes would play for 100 seconds, longer than WaitFor's 40-second limit, so
        ' reaching "stopped" proves the cancel, not the end of the stream, stopped playback.
        Using app As New RunningApp({"a.mp4"}, 800000)
            app.WaitFor("playButton: [再生]")
            app.Send("playButton")
            app.WaitFor("playButton: [キャンセル]")
            app.Send("fileNameListBox 0")
            app.WaitFor("MediaElement1: playing video/mp4, 800000 bytes")
            app.Send("playButton")
            Dim screen = app.WaitFor("playButton: [再生]", "ProgressRing1: inactive", "MediaElement1: stopped")
            Assert.DoesNotContain("fileNameListBox", screen)
        End Using
    End Sub

    <Fact>
    Public Sub MemoOfAnotherTypeIsNotFound()
        Using app As New RunningApp({"x.wav"})
            app.WaitFor("playButton: [再生]")
            app.Send("playButton")
            ' Only x.wav is on disk, yet the list shows x.mp4. Choosing it must end with the ring
            ' inactive and the player stopped.
            app.WaitFor("fileNameListBox: 0:x.mp4")
            app.Send("fileNameListBox 0")
            Dim screen = app.WaitFor("ProgressRing1: inactive", "MediaElement1: stopped")
            Assert.DoesNotContain("fileNameListBox", screen)
        End Using
    End Sub
End Class
