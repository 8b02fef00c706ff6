' Records microphone audio into MP4 files in a SoundFile folder of the Videos library and plays
' them back, all from this page's event handlers. Navigating to the page lists the folder and sets
' up a shared audio-only MediaCapture and an MP4 profile, which every later recording reuses.
' Choosing a duration in the combo box starts recording to a timestamp-named file, and that name
' is kept in a field. The stop button or the countdown's completion dialog later stops the
' recording, and either keeps the file or deletes it by matching that name. Playback is driven by
' the play button's caption, which doubles as its mode, and by picking a name in the list box,
' which reopens the folder and hands the chosen file to the media element.
Imports System.IO
Imports Windows.Media.Capture
Imports Windows.Media.MediaProperties
Imports Windows.Storage
Imports Windows.Storage.Pickers
Imports Windows.UI.Popups
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Navigation
Imports WinRTXamlToolkit.Controls

''' <summary>
''' それ自体で使用できる空白ページ、またはフレーム内に移動できる空白ページ。
''' </summary>
Public NotInheritable Class MainPage
    Inherits Page

    'Media Capture のオブジェクトを作成
    Private myMediaCapture As MediaCapture
    '設定用オブジェクト
    Private myCaptureInitSetting As MediaCaptureInitializationSettings
    'ファイルに書き込む際に使用するプロファイルオブジェクト(mp4ファイル用)
    Private myProfile As MediaEncodingProfile

    'ファイル一覧（mp4ファイルのみリスト化）
    Private myMP4FileList As IReadOnlyList(Of IStorageFile)

    '録音する時の録音ファイル名
    Private myFileName As String


    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub playButton_Click(sender As Object, e As Windows.UI.Xaml.RoutedEventArgs) Handles playButton.Click
        ' 再生ボタンが押されたときの処理
        Select Case Me.playButton.Content.ToString()
            ' The caption string is the only mode state, compared against the exact captions this
            ' handler and MediaEnded assign. Clearing the selection before showing the list
            ' matters: clearing can raise the list box's SelectionChanged handler, which collapses
            ' the list, so the reverse order would hide the list just shown.
            Case "再生"
                '無選択の状態にしておく
                Me.fileNameListBox.SelectedIndex = -1
                'メッセージ削除
                Me.messageTextBlock.Text = String.Empty
                ' リストボックス表示
                Me.fileNameListBox.Visibility = Windows.UI.Xaml.Visibility.Visible
                'ボタン名を切り替える
                Me.playButton.Content = "キャンセル"

            ' Cancel stops playback and hides the list. Clearing the selection afterwards raises
            ' the selection handler, whose lookup at index -1 throws and lands in its Catch, which
            ' only turns the ring off again.
            Case "キャンセル"
                ' ProgressRingオフ
                Me.ProgressRing1.IsEnabled = False
                Me.ProgressRing1.IsActive = False

                Me.MediaElement1.Stop()

                ' リストボックス非表示
                Me.fileNameListBox.Visibility = Windows.UI.Xaml.Visibility.Collapsed

                'シーク位置を最初にもどす
                Me.MediaElement1.Position = TimeSpan.Zero

                '無選択の状態にしておく
                Me.fileNameListBox.SelectedIndex = -1

                'ボタン名を切り替える
                Me.playButton.Content = "再生"
        End Select

    End Sub

    ''' <summary>
    ''' Puts the page back into its idle state, so the next press of the play button shows the list
    ''' again; the list box was already collapsed when the file was selected.
    ''' </summary>
    Private Sub MediaElement1_MediaEnded(sender As Object, e As Windows.UI.Xaml.RoutedEventArgs) Handles MediaElement1.MediaEnded
        ''再生が終わったら再生ボタンのCaptionを戻しておく
        Me.ProgressRing1.IsActive = False
        Me.ProgressRing1.IsEnabled = False
        Me.playButton.Content = "再生"

    End Sub

    'MediaCaptureオブジェクトの初期化・ファイル一覧を取得する処理
    Protected Overrides Async Sub OnNavigatedTo(e As Windows.UI.Xaml.Navigation.NavigationEventArgs)
        'ファイル一覧（mp4ファイルのみ）をリストに取得
        Dim myfileNameList As New List(Of String)

        ' VideosLibraryに保存していく ※プロジェクト/Package.appxmanifestで設定必須
        '指定のフォルダを探す
        Dim sf As StorageFolder = Await KnownFolders.VideosLibrary.CreateFolderAsync("SoundFile", CreationCollisionOption.OpenIfExists)
        ' The folder is listed twice. This first result only decides whether playback is offered,
        ' and the second is kept in the field and supplies the displayed names.
        Dim myStorageFileList As IReadOnlyList(Of StorageFile) = Await sf.GetFilesAsync()

        Me.myMP4FileList = Await sf.GetFilesAsync()

        If myStorageFileList.Count > 0 Then
            For Each myStorageFile As IStorageFile In Me.myMP4FileList
                ' Each entry is the file's base name plus .mp4, the same form the selection
                ' handler rebuilds and looks up, so list positions must match between the two
                ' listings.
                myfileNameList.Add(Path.GetFileNameWithoutExtension(myStorageFile.Path) & ".mp4")
            Next

            'リストを更新
            Me.fileNameListBox.ItemsSource = myfileNameList
            ' Playback is offered only when the folder already holds at least one file; with zero
            ' files the button stays disabled until the countdown dialog's OK keeps a recording.
            Me.playButton.IsEnabled = True
        Else
            Me.playButton.IsEnabled = False
        End If

        'MediaCaptureオブジェクトの初期化（音声のみ）
        Me.myMediaCapture = New MediaCapture()
        Me.myCaptureInitSetting = New MediaCaptureInitializationSettings()
        Me.myCaptureInitSetting.AudioDeviceId = String.Empty
        Me.myCaptureInitSetting.StreamingCaptureMode = StreamingCaptureMode.Audio

        Try
            ' If initialization fails, only the exception message is shown, and the fields keep
            ' the uninitialized object for the handlers below.
            Await Me.myMediaCapture.InitializeAsync(Me.myCaptureInitSetting)
        Catch ex As Exception
            Me.messageTextBlock.Text = ex.Message
        End Try

        'mp4ファイル用のプロファイル
        Me.myProfile = MediaEncodingProfile.CreateMp4(VideoEncodingQuality.Auto)
    End Sub

    ''' <summary>
    ''' Recording keeps running while this dialog is shown and is stopped when the user presses OK or
    ''' キャンセル.
    ''' </summary>
    Private Async Sub CountdownControl1_CountdownComplete(sender As Object, e As RoutedEventArgs) Handles CountdownControl1.CountdownComplete

        ''録音時間が過ぎたら保存するか確認する
        Dim md As New MessageDialog("時間経過")
        ' OK keeps the recorded file: it stops capture, then rebuilds the list from the folder so
        ' the new file appears and playback becomes available.
        md.Commands.Add(New UICommand("OK", Async Sub()
                                                 'ファイル一覧（mp4ファイルのみ）をリストに取得
                                                 Dim myfileNameList As New List(Of String)

                                                 '録音停止
                                                 Await Me.myMediaCapture.StopRecordAsync()
                                                 Me.stopButton.IsEnabled = False

                                                 Me.messageTextBlock.Text = "保存しました。"

                                                 ' VideosLibraryに保存していく ※プロジェクト/Package.appxmanifestで設定必須
                                                 Dim sf As StorageFolder = Await KnownFolders.VideosLibrary.CreateFolderAsync("SoundFile", CreationCollisionOption.OpenIfExists)
                                                 Dim myStorageFileList As IReadOnlyList(Of StorageFile) = Await sf.GetFilesAsync()

                                                 For Each myStorageFile As StorageFile In myStorageFileList
                                                     myfileNameList.Add(Path.GetFileNameWithoutExtension(myStorageFile.Path) & ".mp4")
                                                 Next

                                                 'リストを更新
                                                 Me.fileNameListBox.ItemsSource = myfileNameList
                                                 Me.playButton.IsEnabled = True

                                                 'カウントダウンコントロール非表示
                                                 Me.CountdownControl1.Visibility = Windows.UI.Xaml.Visibility.Collapsed
                                             End Sub))
        ' Cancel discards the recording: after stopping, it looks for the file whose rebuilt name
        ' equals the name stored when recording began and deletes it.
        md.Commands.Add(New UICommand("キャンセル", Async Sub()
                                                    '録音停止
                                                    Await Me.myMediaCapture.StopRecordAsync()
                                                    Me.stopButton.IsEnabled = False

                                                    Me.messageTextBlock.Text = "保存を中止しました。"

                                                    ' VideosLibraryに保存していく ※プロジェクト/Package.appxmanifestで設定必須
                                                    Dim sf As StorageFolder = Await KnownFolders.VideosLibrary.CreateFolderAsync("SoundFile", CreationCollisionOption.OpenIfExists)
                                                    Dim myStorageFileList As IReadOnlyList(Of StorageFile) = Await sf.GetFilesAsync()

                                                    '録音中のファイルを削除する
                                                    For Each myStorageFile As StorageFile In myStorageFileList
                                                        If Path.GetFileNameWithoutExtension(myStorageFile.Path) & ".mp4" = Me.myFileName Then
                                                            Await myStorageFile.DeleteAsync()

                                                            'カウントダウンコントロール非表示
                                                            Me.CountdownControl1.Visibility = Windows.UI.Xaml.Visibility.Collapsed
                                                        End If
                                                    Next
                                                End Sub))

        Await md.ShowAsync()
    End Sub

    Private Async Sub ComboBox1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox1.SelectionChanged
        '保存先変数
        Dim sf As StorageFolder

        ' A cleared ComboBox selection leaves SelectedItem as Nothing, so reading Content throws
        ' and the Catch hides the countdown again and ends the handler without a message.
        Try
            'カウントダウンコントロール表示
            Me.CountdownControl1.Visibility = Windows.UI.Xaml.Visibility.Visible

            '選ばれた録音時間を取得
            Dim myComboBoxItem As ComboBoxItem = DirectCast(Me.ComboBox1.SelectedItem, ComboBoxItem)
            '録音時間を取得
            Dim myCountDown As Integer = CInt(myComboBoxItem.Content)

            ' An item whose content is 30 converts to 30 here, so the countdown runs thirty
            ' seconds before CountdownComplete asks whether to keep the file.
            Me.CountdownControl1.Seconds = myCountDown

            '今開始する音声ファイル名
            Me.myFileName = DateTime.Now.ToString("yyyy年MM月dd日HH時mm分ss秒") & ".mp4"

            ' VideosLibraryに保存していく ※プロジェクト/Package.appxmanifestで設定必須
            '指定のフォルダを探す
            sf = Await KnownFolders.VideosLibrary.CreateFolderAsync("SoundFile", CreationCollisionOption.OpenIfExists)
            ' The name has one-second resolution, so a second recording started within the same
            ' second gets an identical name, and OpenIfExists reuses that file instead of failing.
            Dim recordFile As StorageFile = Await sf.CreateFileAsync(Me.myFileName, CreationCollisionOption.OpenIfExists)

            'ファイルへの録音開始
            Await Me.myMediaCapture.StartRecordToStorageFileAsync(Me.myProfile, recordFile)


            '停止ボタンを有効にする
            Me.stopButton.IsEnabled = True
            ' The previous saved or cancelled notice is cleared only once recording has actually
            ' started; if any step above throws, the Catch leaves the old text in place.
            Me.messageTextBlock.Text = String.Empty

        Catch ex As Exception
            Me.CountdownControl1.Visibility = Windows.UI.Xaml.Visibility.Collapsed
        End Try

    End Sub

    ''' <summary>
    ''' A manual stop discards the recording rather than saving it; only OK in the countdown dialog
    ''' keeps a file.
    ''' </summary>
    Private Async Sub stopButton_Click(sender As Object, e As RoutedEventArgs) Handles stopButton.Click

        '停止ボタンが押されたときの処理
        Await Me.myMediaCapture.StopRecordAsync()

        ' VideosLibraryに保存していく ※プロジェクト/Package.appxmanifestで設定必須
        '指定のフォルダを探す
        Dim sf As StorageFolder = Await KnownFolders.VideosLibrary.CreateFolderAsync("SoundFile", CreationCollisionOption.OpenIfExists)
        Dim myStorageFileList As IReadOnlyList(Of StorageFile) = Await sf.GetFilesAsync()

        '録音中だったファイルを削除する
        For Each myStorageFile As StorageFile In myStorageFileList
            ' The stored name already ends in .mp4, so the base name plus .mp4 matches it exactly
            ' for the file created when recording began.
            If Path.GetFileNameWithoutExtension(myStorageFile.Path) & ".mp4" = Me.myFileName Then
                Await myStorageFile.DeleteAsync()

                'カウントダウンコントロール非表示
                Me.CountdownControl1.Visibility = Windows.UI.Xaml.Visibility.Collapsed
            End If
        Next

        ' The steps below return the page to idle. Clearing the combo box selection last raises
        ' its SelectionChanged handler, whose Catch hides the countdown again, and it lets the
        ' same duration be picked again later.
        Me.CountdownControl1.Seconds = 1

        '停止ボタンを無効にする
        Me.stopButton.IsEnabled = False

        'カウントダウンコントロール非表示
        Me.CountdownControl1.Visibility = Windows.UI.Xaml.Visibility.Collapsed

        '無選択の状態にしておく
        Me.ComboBox1.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Runs both when the user picks a name and when code clears the selection to -1; in the latter
    ''' case the index lookup throws and the Catch just switches the ring off.
    ''' </summary>
    Private Async Sub fileNameListBox_SelectionChanged(sender As Object, e As Windows.UI.Xaml.Controls.SelectionChangedEventArgs) Handles fileNameListBox.SelectionChanged

        ''ファイル再生処理
        Try
            ' リストボックス非表示
            Me.fileNameListBox.Visibility = Windows.UI.Xaml.Visibility.Collapsed

            ' ProgressRingオン
            Me.ProgressRing1.IsEnabled = True
            Me.ProgressRing1.IsActive = True


            'ファイル一覧（mp4ファイルのみ）を取得
            Dim myfileNameList As New List(Of String)
            Dim dir As StorageFolder

            ' VideosLibraryに保存していく ※プロジェクト/Package.appxmanifestで設定必須
            '指定のフォルダを探す
            dir = Await KnownFolders.VideosLibrary.CreateFolderAsync("SoundFile", CreationCollisionOption.OpenIfExists)

            ' The names come from a fresh folder listing, so the selected index is taken to point
            ' at the same position as in the displayed list; for example, index 2 picks the third
            ' file returned here.
            Dim myStorageFileList As IReadOnlyList(Of StorageFile) = Await dir.GetFilesAsync()

            For Each myStorageFile As StorageFile In myStorageFileList
                myfileNameList.Add(Path.GetFileNameWithoutExtension(myStorageFile.Path) & ".mp4")
            Next

            ' Only a file whose real name is its base name plus .mp4 is found; any other name
            ' makes GetFileAsync throw, and the Catch absorbs it.
            Dim playFile As StorageFile = Await dir.GetFileAsync(myfileNameList(Me.fileNameListBox.SelectedIndex))

            ' Note: We don't close this stream because we'll hand it off to the
            ' MediaElement which will manage its lifetime.
            Dim stream = Await playFile.OpenAsync(FileAccessMode.Read)

            ' The file's ContentType is passed along so the media element knows which format the
            ' stream holds.
            Me.MediaElement1.SetSource(stream, playFile.ContentType)

            ' The progress ring stays active during playback and is switched off by MediaEnded or
            ' by the cancel branch of the play button.
            Me.MediaElement1.Play()

        Catch ex As Exception
            ' ProgressRingオフ
            Me.ProgressRing1.IsEnabled = False
            ' Any failure ends the attempt without a message; the list stays collapsed until the
            ' play button is pressed again.
            Me.ProgressRing1.IsActive = False
            Exit Sub
        End Try

    End Sub

End Class
