''' <summary>
''' 既定の Application クラスを補完するアプリケーション固有の動作を提供します。
''' </summary>
NotInheritable Class App
    Inherits Application

    Shared Sub Main()
        ' Application.Start's callback creates the App, and the Application constructor stores
        ' that instance, whose OnLaunched then runs as the first job on this thread.
        Application.Start(Function(p) New App())
    End Sub

    ''' <summary>
    ''' アプリケーションがエンド ユーザーによって正常に起動されたときに呼び出されます。
    ''' </summary>
    Protected Overrides Sub OnLaunched(e As LaunchActivatedEventArgs)
        Dim rootFrame As New Frame()
        Window.Current.Content = rootFrame
        rootFrame.Navigate(GetType(MainPage))
        Window.Current.Activate()
    End Sub

End Class
