' Stand-in for the Windows Runtime's XAML host (Windows.UI.Xaml): one UI thread, input lines from standard
' input, and the screen printed as text. Only what the app calls is here.
Namespace Windows.UI.Xaml
    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub RoutedEventHandler(sender As Object, e As RoutedEventArgs)

    Public Class UIElement
        Public Overridable Property Visibility As Visibility

        ' The element's line on the screen, after its name.
        Friend Overridable Function State() As String
            Return ""
        End Function
    End Class

    Public NotInheritable Class Window
        Public Shared ReadOnly Property Current As New Window
        Public Property Content As UIElement

        ''' <summary>
        ''' Does nothing here; the real Activate shows the window and brings it to the foreground.
        ''' </summary>
        Public Sub Activate()
        End Sub
    End Class

    Public Class Application
        Private Shared app As Application
        Private Shared ReadOnly work As New BlockingCollection(Of Action)

        Public Sub New()
            app = Me
        End Sub

        Protected Friend Overridable Sub OnLaunched(args As ApplicationModel.Activation.LaunchActivatedEventArgs)
        End Sub

        ' Runs the app on this thread until standard input ends.
        Public Shared Sub Start(callback As Action(Of Object))
            SynchronizationContext.SetSynchronizationContext(New UIContext())
            work.Add(Sub()
                         ' The callback gets Nothing, where the real Start passes it a parameters
                         ' object.
                         callback(Nothing)
                         app.OnLaunched(New ApplicationModel.Activation.LaunchActivatedEventArgs())
                     End Sub)
            Dim reader As New Thread(Sub()
                                         Dim line = Console.ReadLine()
                                         Do While line IsNot Nothing
                                             Dim input = line
                                             work.Add(Sub() Press(input))
                                             line = Console.ReadLine()
                                         Loop
                                         work.Add(Nothing)
                                     End Sub)
            reader.IsBackground = True
            reader.Start()
            Dim shown = ""
            Do
                Dim job = work.Take()
                If job Is Nothing Then Exit Do
                job()
                Dim now = If(work.Count = 0, Screen(), shown)
                If now <> shown Then Console.Write(now)
                shown = now
            Loop
        End Sub

        ' The XAML loader: creates each named element of the file beside the program and registers its name.
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Dim doc = XDocument.Load(Path.Combine(AppContext.BaseDirectory, resourceLocator.AbsolutePath.TrimStart("/"c)))
            Dim x As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
            For Each el In doc.Descendants().Where(Function(e) e.Attribute(x + "Name") IsNot Nothing)
                DirectCast(component, Controls.Page).Names.Add(el.Attribute(x + "Name").Value, Create(el))
            Next
        End Sub

        Private Shared Function Create(el As XElement) As Object
            Dim ns = el.Name.NamespaceName
            Dim type = GetType(Application).Assembly.GetType(If(ns.StartsWith("using:"), ns.Substring(6), "Windows.UI.Xaml.Controls") & "." & el.Name.LocalName)
            Dim o = Activator.CreateInstance(type)
            For Each a In el.Attributes().Where(Function(at) at.Name.Namespace = XNamespace.None)
                ' An attribute that names no property of the type is skipped silently here, while
                ' the real XAML parser fails on an unknown member.
                Dim p = type.GetProperty(a.Name.LocalName)
                If p IsNot Nothing Then p.SetValue(o, If(p.PropertyType.IsEnum, [Enum].Parse(p.PropertyType, a.Value), Convert.ChangeType(a.Value, p.PropertyType)))
            Next
            For Each child In el.Elements()
                o.Items.Add(Create(child))
            Next
            Return o
        End Function

        Private Shared Function Page() As Controls.Page
            Return DirectCast(Window.Current.Content, Controls.Frame).Content
        End Function

        Private Shared Function Screen() As String
            Dim text As New StringBuilder()
            For Each named In Page().Names
                If named.Value.Visibility = Visibility.Visible Then text.AppendLine(named.Key & ": " & named.Value.State())
            Next
            If Popups.MessageDialog.Shown IsNot Nothing Then text.AppendLine("dialog: " & Popups.MessageDialog.Shown.State())
            Return text.AppendLine().ToString()
        End Function

        ' A line of input: a shown dialog's command label, a button's name, or a list's name and an index.
        Private Shared Sub Press(line As String)
            Dim dialog = Popups.MessageDialog.Shown
            Dim command = dialog?.Commands.Find(Function(c) c.Label = line)
            If command IsNot Nothing Then
                dialog.Choose(command)
                Return
            End If
            Dim words = line.Split(" "c)
            Dim el = Page().FindName(words(0))
            If words.Length = 2 AndAlso TypeOf el Is Controls.Selector Then
                el.SelectedIndex = CInt(words(1))
            ElseIf TypeOf el Is Controls.Button AndAlso el.IsEnabled Then
                DirectCast(el, Controls.Button).OnClick()
            End If
        End Sub

        ' Posts from awaits and timers run in order on the UI thread.
        Private Class UIContext
            Inherits SynchronizationContext

            Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
                work.Add(Sub() d(state))
            End Sub
        End Class
    End Class
End Namespace

Namespace Windows.UI.Xaml.Navigation
    Public Class NavigationEventArgs
        Inherits EventArgs
    End Class
End Namespace

Namespace Windows.ApplicationModel.Activation
    Public Class LaunchActivatedEventArgs
        Inherits EventArgs
    End Class
End Namespace
