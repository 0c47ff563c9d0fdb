' Stand-in for the Windows Runtime's host: the app model (Application.Start, LoadComponent, launch and
' suspension), the settings pane and message dialogs. The screen and the touch are the console: the
' element tree is printed after the launch and after each command read from standard input.
Namespace Windows.ApplicationModel
    Public NotInheritable Class SuspendingEventArgs
        Public ReadOnly Property SuspendingOperation As New SuspendingOperation
    End Class

    Public NotInheritable Class SuspendingOperation
        Public Function GetDeferral() As SuspendingDeferral
            Return New SuspendingDeferral
        End Function
    End Class

    Public NotInheritable Class SuspendingDeferral
        Public Sub Complete()
            Console.WriteLine("suspending: deferral completed")
        End Sub
    End Class
End Namespace

Namespace Windows.ApplicationModel.Activation
    Public Enum ApplicationExecutionState
        NotRunning = 0
        Terminated = 3
    End Enum

    Public NotInheritable Class LaunchActivatedEventArgs
        ''' <summary>
        ''' These are fixed values, so every launch looks like a first launch with no arguments.
        ''' </summary>
        Public ReadOnly Property PreviousExecutionState As ApplicationExecutionState = ApplicationExecutionState.NotRunning
        Public ReadOnly Property Arguments As String = ""
    End Class
End Namespace

Namespace Windows.UI.Popups
    Public Interface IUICommand
    End Interface

    Public Delegate Sub UICommandInvokedHandler(command As IUICommand)

    Public NotInheritable Class MessageDialog
        Private ReadOnly text As String

        Public Sub New(content As String)
            text = content
        End Sub

        ''' <summary>
        ''' This returns at once with Nothing, whereas Windows waits for the user to dismiss the
        ''' dialog and then returns the command they chose.
        ''' </summary>
        Public Function ShowAsync() As Task(Of IUICommand)
            Console.WriteLine("dialog: " & text)
            Return Task.FromResult(Of IUICommand)(Nothing)
        End Function
    End Class
End Namespace

Namespace Windows.UI.ApplicationSettings
    Public NotInheritable Class SettingsPane
        Public Event CommandsRequested As TypedEventHandler(Of SettingsPane, SettingsPaneCommandsRequestedEventArgs)

        Public Shared Function GetForCurrentView() As SettingsPane
            Return Window.Current.Pane
        End Function

        Friend Function Open() As List(Of SettingsCommand)
            Dim args As New SettingsPaneCommandsRequestedEventArgs
            RaiseEvent CommandsRequested(Me, args)
            Return args.Request.ApplicationCommands
        End Function
    End Class

    Public NotInheritable Class SettingsPaneCommandsRequestedEventArgs
        Public ReadOnly Property Request As New SettingsPaneCommandsRequest
    End Class

    Public NotInheritable Class SettingsPaneCommandsRequest
        Public ReadOnly Property ApplicationCommands As New List(Of SettingsCommand)
    End Class

    Public NotInheritable Class SettingsCommand
        Implements IUICommand
        Public ReadOnly Property Id As Object
        Public ReadOnly Property Label As String
        Public ReadOnly Property Invoked As UICommandInvokedHandler

        Public Sub New(settingsCommandId As Object, label As String, handler As UICommandInvokedHandler)
            Id = settingsCommandId
            Me.Label = label
            Invoked = handler
        End Sub
    End Class
End Namespace

Namespace Windows.UI.Xaml
    Public Class Application
        Private Shared ReadOnly XamlName As XName = XNamespace.Get("http://schemas.microsoft.com/winfx/2006/xaml") + "Name"
        ''' <summary>The last screen: each element shown, with the index of its parent (-1 for none).</summary>
        Private Shared ReadOnly Screen As New List(Of (Element As UIElement, Parent As Integer))
        Public Event Suspending As EventHandler(Of ApplicationModel.SuspendingEventArgs)

        Protected Friend Overridable Sub OnLaunched(args As ApplicationModel.Activation.LaunchActivatedEventArgs)
        End Sub

        ''' <summary>Launches the app in a new window, then shows the screen and carries out the commands
        ''' on standard input until "exit" or its end, and suspends the app.</summary>
        Public Shared Sub Start(callback As Func(Of Object, Application))
            Window.Current = New Window
            ' The callback gets Nothing in place of the parameters object that Windows passes.
            Dim app = callback(Nothing)
            app.OnLaunched(New ApplicationModel.Activation.LaunchActivatedEventArgs)
            Show()
            Dim line = Console.ReadLine()
            While line IsNot Nothing AndAlso line.Trim() <> "exit"
                Dim words = line.Split(" "c, StringSplitOptions.RemoveEmptyEntries)
                If words.Length > 0 Then
                    Try
                        Perform(words)
                    Catch ex As Exception
                        Console.WriteLine("error: " & ex.Message)
                    End Try
                    Show()
                End If
                line = Console.ReadLine()
            End While
            app.Suspend()
        End Sub

        Private Sub Suspend()
            RaiseEvent Suspending(Me, New ApplicationModel.SuspendingEventArgs)
        End Sub

        ''' <summary>Reads the .xaml file that the ms-appx URI names from the output folder into component.</summary>
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Dim file = IO.Path.Combine(AppContext.BaseDirectory, resourceLocator.AbsolutePath.TrimStart("/"c))
            Build(XElement.Load(file), component, component)
        End Sub

        Private Shared Function Build(x As XElement, component As Object, Optional target As Object = Nothing) As Object
            Dim typeName = x.Name.LocalName
            ' Element types are looked up only in Controls and Controls.Primitives, so a tag
            ' naming a type from any other namespace leaves the type as Nothing and the creation
            ' fails.
            If target Is Nothing Then target = Activator.CreateInstance(If(GetType(Panel).Assembly.GetType("Windows.UI.Xaml.Controls." & typeName), GetType(Popup).Assembly.GetType("Windows.UI.Xaml.Controls.Primitives." & typeName)))
            For Each a In x.Attributes()
                Dim p = target.GetType().GetProperty(a.Name.LocalName)
                If a.Name = XamlName Then
                    target.Name = a.Value
                    DirectCast(component, FrameworkElement).Names(a.Value) = target
                ElseIf p IsNot Nothing AndAlso a.Name.Namespace = XNamespace.None AndAlso Not a.Value.StartsWith("{") Then
                    Try
                        p.SetValue(target, If(p.PropertyType.IsEnum, [Enum].Parse(p.PropertyType, a.Value), CTypeDynamic(a.Value, p.PropertyType)))
                    Catch ex As InvalidCastException
                        ' A value that the stand-in cannot read, such as a Margin, is skipped.
                    End Try
                End If
            Next
            For Each c In x.Elements()
                Dim propertyName = c.Name.LocalName.Split("."c)
                If propertyName.Length = 2 Then
                    target.GetType().GetProperty(propertyName(1)).SetValue(target, Build(c.Elements().First(), component))
                ElseIf TypeOf target Is Panel Then
                    target.Children.Add(Build(c, component))
                ElseIf TypeOf target Is Popup Then
                    target.Child = Build(c, component)
                Else
                    target.Content = Build(c, component)
                End If
            Next
            Return target
        End Function

        Private Shared Sub Show()
            Screen.Clear()
            Console.WriteLine()
            Add(Window.Current.Content, -1, 0)
            For Each p In Window.Current.Popups.ToList()
                Add(p, -1, 0)
            Next
        End Sub

        Private Shared Sub Add(e As UIElement, parent As Integer, depth As Integer)
            If e Is Nothing OrElse e.Visibility = Visibility.Collapsed Then Return
            Screen.Add((e, parent))
            Dim index = Screen.Count - 1
            Console.WriteLine(New String(" "c, 2 * depth) & Screen.Count & " " & Describe(e))
            Dim kids As New List(Of Object)
            If TypeOf e Is Panel Then kids.AddRange(DirectCast(e, Panel).Children)
            If TypeOf e Is ItemsControl Then kids.AddRange(DirectCast(e, ItemsControl).Items)
            If TypeOf e Is ContentControl Then kids.Add(DirectCast(e, ContentControl).Content)
            If TypeOf e Is Page Then kids.Add(DirectCast(e, Page).BottomAppBar)
            If TypeOf e Is Popup Then kids.Add(DirectCast(e, Popup).Child)
            For Each k In kids.OfType(Of UIElement)()
                Add(k, index, depth + 1)
            Next
        End Sub

        Private Shared Function Describe(e As FrameworkElement) As String
            Dim s = e.GetType().Name & If(String.IsNullOrEmpty(e.Name), "", " " & e.Name)
            Dim text = If(TryCast(e, TextBlock)?.Text, TryCast(TryCast(e, Button)?.Content, String))
            If text IsNot Nothing Then s &= " """ & text & """"
            Dim combo = TryCast(e, ComboBox)
            If combo IsNot Nothing Then s &= " [" & String.Join(", ", combo.Items.Select(Function(item, i) If(i = combo.SelectedIndex, "*", "") & item)) & "]"
            Dim bitmap = TryCast(TryCast(e, Image)?.Source, BitmapImage)
            If bitmap IsNot Nothing Then s &= " " & bitmap.FileName
            Dim capture = TryCast(e, CaptureElement)?.Source
            If capture IsNot Nothing AndAlso capture.Previewing Then s &= " previewing " & capture.Camera.Name
            If TypeOf e Is Control AndAlso Not DirectCast(e, Control).IsEnabled Then s &= " disabled"
            For Each v In e.Values
                s &= " " & v.Key.Name & "=" & v.Value
            Next
            Dim t = TryCast(e.RenderTransform, CompositeTransform)
            If t IsNot Nothing Then s &= $" translate={t.TranslateX},{t.TranslateY} scale={t.ScaleX},{t.ScaleY} rotation={t.Rotation}"
            If TypeOf e Is Popup Then s &= $" size={e.Width}x{e.Height}"
            Return s
        End Function

        ''' <summary>The element that T names (a number on the last screen or an x:Name), then its parents.</summary>
        Private Shared Function PathTo(t As String) As List(Of UIElement)
            Dim i As Integer
            If Integer.TryParse(t, i) Then i -= 1 Else i = Screen.FindIndex(Function(x) DirectCast(x.Element, FrameworkElement).Name = t)
            If i < 0 OrElse i >= Screen.Count Then Throw New ArgumentException("nothing on the screen is " & t)
            Dim path As New List(Of UIElement)
            While i >= 0
                path.Add(Screen(i).Element)
                i = Screen(i).Parent
            End While
            Return path
        End Function

        Private Shared Sub Perform(words As String())
            Select Case words(0)
                Case "tap"
                    Dim path = PathTo(words(1))
                    Dim popup = Window.Current.Popups.LastOrDefault(Function(p) p.IsLightDismissEnabled)
                    If popup IsNot Nothing AndAlso Not path.Contains(popup) Then
                        popup.IsOpen = False
                    ElseIf path.OfType(Of Control)().Any(Function(c) Not c.IsEnabled) Then
                        Console.WriteLine(words(1) & " is disabled")
                    Else
                        path.OfType(Of Button)().FirstOrDefault()?.OnClick()
                    End If
                Case "select"
                    DirectCast(PathTo(words(1))(0), ComboBox).SelectedIndex = CInt(words(2))
                Case "drag"
                    Dim delta As New Windows.UI.Input.ManipulationDelta With {
                        .Translation = New Point With {.X = CDbl(words(2)), .Y = CDbl(words(3))},
                        .Scale = If(words.Length > 4, CSng(words(4)), 1),
                        .Rotation = If(words.Length > 5, CSng(words(5)), 0)}
                    For Each e In PathTo(words(1))
                        ' The delta is raised on the tapped element and then on each of its
                        ' parents, whatever their ManipulationMode, and there is no Handled flag
                        ' to stop it. Windows starts a manipulation only on an element whose
                        ' ManipulationMode allows it.
                        e.RaiseManipulationDelta(New Input.ManipulationDeltaRoutedEventArgs With {.Delta = delta})
                    Next
                Case "settings"
                    Dim commands = Window.Current.Pane.Open()
                    If words.Length = 1 Then
                        Console.WriteLine("settings: " & String.Join(", ", commands.Select(Function(c) c.Label)))
                    Else
                        Dim command = commands.First(Function(c) c.Label = words(1))
                        command.Invoked.Invoke(command)
                    End If
                Case Else
                    Console.WriteLine("commands: tap T, select T I, drag T DX DY [SCALE [ROTATION]], settings [LABEL], exit")
            End Select
        End Sub
    End Class
End Namespace
