' MainPage.xaml から Windows の XAML コンパイラが生成するコード: 名前付き要素のフィールドと InitializeComponent。
Partial Class MainPage
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents stopButton As Button
    Friend WithEvents playButton As Button
    Friend WithEvents CountdownControl1 As WinRTXamlToolkit.Controls.CountdownControl
    Friend WithEvents messageTextBlock As TextBlock
    Friend WithEvents fileNameListBox As ListBox
    Friend WithEvents ProgressRing1 As ProgressRing
    Friend WithEvents MediaElement1 As MediaElement

    Private Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("ms-appx:///MainPage.xaml"))
        ComboBox1 = FindName("ComboBox1")
        stopButton = FindName("stopButton")
        playButton = FindName("playButton")
        CountdownControl1 = FindName("CountdownControl1")
        messageTextBlock = FindName("messageTextBlock")
        fileNameListBox = FindName("fileNameListBox")
        ProgressRing1 = FindName("ProgressRing1")
        MediaElement1 = FindName("MediaElement1")
    End Sub
End Class
