' Stand-in for the Windows Runtime's XAML controls (Windows.UI.Xaml.Controls): the properties and events the
' app uses, and each control's line on the screen.
Namespace Windows.UI.Xaml.Controls
    Public Class Page
        Inherits UIElement
        Friend ReadOnly Names As New Dictionary(Of String, UIElement)

        Public Function FindName(name As String) As Object
            Return Names.GetValueOrDefault(name)
        End Function

        Protected Friend Overridable Sub OnNavigatedTo(e As Navigation.NavigationEventArgs)
        End Sub
    End Class

    Public Class Frame
        Inherits UIElement
        Public Property Content As Object

        ''' <summary>
        ''' Unlike the real Frame, this one keeps no back stack and raises no Navigating or
        ''' Navigated events: it only creates the page and calls its OnNavigatedTo.
        ''' </summary>
        Public Function Navigate(sourcePageType As Type) As Boolean
            Content = Activator.CreateInstance(sourcePageType)
            DirectCast(Content, Page).OnNavigatedTo(New Navigation.NavigationEventArgs())
            Return True
        End Function
    End Class

    Public Class Control
        Inherits UIElement
        Public Property IsEnabled As Boolean = True
    End Class

    Public Class ContentControl
        Inherits Control
        Public Property Content As Object
    End Class

    Public Class Button
        Inherits ContentControl
        Public Event Click As RoutedEventHandler

        Friend Sub OnClick()
            RaiseEvent Click(Me, New RoutedEventArgs())
        End Sub

        Friend Overrides Function State() As String
            Return "[" & Content.ToString() & "]" & If(IsEnabled, "", " disabled")
        End Function
    End Class

    Public Class ComboBoxItem
        Inherits ContentControl
    End Class

    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
    End Class

    ' What ComboBox and ListBox share: the items and the selection.
    Public Class Selector
        Inherits Control
        Private index As Integer = -1
        Public ReadOnly Property Items As New List(Of Object)
        Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        ''' <summary>
        ''' Copies the sequence once, so later changes to the source collection never reach Items,
        ''' unlike the real ItemsSource, which follows a collection that reports its changes; this
        ''' one also can't be read back.
        ''' </summary>
        Public WriteOnly Property ItemsSource As IEnumerable
            Set(value As IEnumerable)
                Items.Clear()
                Items.AddRange(value.Cast(Of Object)())
            End Set
        End Property

        ' Changing the index, by the user or by code, raises SelectionChanged.
        Public Property SelectedIndex As Integer
            Get
                Return index
            End Get
            Set(value As Integer)
                If value = index Then Return
                index = value
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs())
            End Set
        End Property

        Public ReadOnly Property SelectedItem As Object
            Get
                Return If(index >= 0 AndAlso index < Items.Count, Items(index), Nothing)
            End Get
        End Property

        Friend Overrides Function State() As String
            Return String.Join(" ", Items.Select(Function(item, i) i & ":" & If(TypeOf item Is ContentControl, item.Content, item)))
        End Function
    End Class

    Public Class ComboBox
        Inherits Selector
    End Class

    Public Class ListBox
        Inherits Selector
    End Class

    Public Class TextBlock
        Inherits UIElement
        Public Property Text As String = ""

        Friend Overrides Function State() As String
            Return Text
        End Function
    End Class

    Public Class ProgressRing
        Inherits Control
        Public Property IsActive As Boolean

        Friend Overrides Function State() As String
            Return If(IsActive, "active", "inactive")
        End Function
    End Class
End Namespace
