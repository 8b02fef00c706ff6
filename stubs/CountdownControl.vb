' Stand-in for the WinRT XAML Toolkit's CountdownControl: shows the seconds left and counts them down.
Namespace WinRTXamlToolkit.Controls
    Public Class CountdownControl
        Inherits Windows.UI.Xaml.Controls.Control
        Private left As Integer
        Private run As Integer
        Public Event CountdownComplete As RoutedEventHandler

        ' Setting the seconds (re)starts the countdown.
        Public Property Seconds As Integer
            Get
                Return left
            End Get
            Set(value As Integer)
                left = value
                run += 1
                Count(run)
            End Set
        End Property

        ' Collapsing the control cancels the countdown.
        Public Overrides Property Visibility As Visibility
            Get
                Return MyBase.Visibility
            End Get
            Set(value As Visibility)
                If value = Visibility.Collapsed Then run += 1
                MyBase.Visibility = value
            End Set
        End Property

        Private Async Sub Count(id As Integer)
            Do While left > 0
                Await Task.Delay(1000)
                If id <> run Then Return
                left -= 1
            Loop
            RaiseEvent CountdownComplete(Me, New RoutedEventArgs())
        End Sub

        Friend Overrides Function State() As String
            Return left.ToString()
        End Function
    End Class
End Namespace
