' Stand-in for the Windows Runtime's message dialog (Windows.UI.Popups): shown as a line on the screen; a line
' of input with a command's label runs that command.
Namespace Windows.UI.Popups
    Public Class UICommand
        Friend ReadOnly Invoked As Action

        Public Sub New(label As String, action As Action)
            Me.Label = label
            Invoked = action
        End Sub

        Public ReadOnly Property Label As String
    End Class

    Public Class MessageDialog
        Friend Shared Shown As MessageDialog
        Private ReadOnly content As String
        Private chosen As TaskCompletionSource(Of UICommand)

        Public Sub New(content As String)
            Me.content = content
        End Sub

        Public ReadOnly Property Commands As New List(Of UICommand)

        Public Function ShowAsync() As Task(Of UICommand)
            Shown = Me
            chosen = New TaskCompletionSource(Of UICommand)()
            Return chosen.Task
        End Function

        Friend Sub Choose(command As UICommand)
            Shown = Nothing
            command.Invoked()
            chosen.SetResult(command)
        End Sub

        Friend Function State() As String
            Return content & String.Concat(Commands.Select(Function(c) " [" & c.Label & "]"))
        End Function
    End Class
End Namespace
