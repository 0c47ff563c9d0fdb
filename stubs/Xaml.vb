' Stand-in for the Windows Runtime's XAML types (Windows.UI.Xaml and its kin): only the members that
' the app's files call. It draws nothing and lays nothing out; Host.vb shows the element tree on the console.
Namespace Windows.Foundation
    Public Delegate Sub TypedEventHandler(Of TSender, TResult)(sender As TSender, args As TResult)

    Public Structure Point
        Public X, Y As Double
    End Structure

    Public Structure Rect
        Public Width, Height As Double
    End Structure
End Namespace

Namespace Windows.UI
    Public Structure Color
        Public A, R, G, B As Byte
    End Structure

    Public NotInheritable Class Colors
        Public Shared ReadOnly Property White As Color = New Color With {.A = 255, .R = 255, .G = 255, .B = 255}
    End Class
End Namespace

Namespace Windows.UI.Input
    Public Structure ManipulationDelta
        Public Translation As Point
        Public Scale, Rotation As Single
    End Structure
End Namespace

Namespace Windows.UI.Xaml
    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Structure Thickness
        Public Left, Top, Right, Bottom As Double

        Public Sub New(uniformLength As Double)
            Left = uniformLength : Top = uniformLength : Right = uniformLength : Bottom = uniformLength
        End Sub
    End Structure

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public NotInheritable Class DependencyProperty
        Friend ReadOnly Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class DependencyObject
        Friend ReadOnly Values As New Dictionary(Of DependencyProperty, Object)

        Public Sub SetValue(dp As DependencyProperty, value As Object)
            Values(dp) = value
        End Sub
    End Class

    Public Class UIElement
        Inherits DependencyObject
        Public Property Visibility As Visibility
        Public Property RenderTransform As Transform
        Public Property ManipulationMode As Input.ManipulationModes
        Public Event ManipulationDelta As EventHandler(Of Input.ManipulationDeltaRoutedEventArgs)

        Friend Sub RaiseManipulationDelta(e As Input.ManipulationDeltaRoutedEventArgs)
            RaiseEvent ManipulationDelta(Me, e)
        End Sub
    End Class

    Public Class FrameworkElement
        Inherits UIElement
        Friend ReadOnly Names As New Dictionary(Of String, Object)
        Public Property Name As String
        Public Property Width As Double
        Public Property Height As Double
        Public Property Margin As Thickness
        Public Property Tag As Object

        Public Function FindName(name As String) As Object
            ' This finds only the names that LoadComponent recorded on this same element, whereas
            ' Windows searches the element's whole namescope.
            Return Names.GetValueOrDefault(name)
        End Function
    End Class

    Public NotInheritable Class Window
        Friend ReadOnly Pane As New ApplicationSettings.SettingsPane
        Friend ReadOnly Popups As New List(Of Popup)
        Public Shared Property Current As Window
        Public Property Content As UIElement
        ''' <summary>
        ''' The size is fixed, whereas Windows reports the window's actual bounds, which change when
        ''' the window is resized.
        ''' </summary>
        Public ReadOnly Property Bounds As Rect = New Rect With {.Width = 1366, .Height = 768}

        ''' <summary>
        ''' This does nothing, whereas Windows shows the window and gives it focus.
        ''' </summary>
        Public Sub Activate()
        End Sub
    End Class
End Namespace

Namespace Windows.UI.Xaml.Controls
    Public Class Panel
        Inherits FrameworkElement
        Public ReadOnly Property Children As New List(Of UIElement)
    End Class

    Public Class StackPanel
        Inherits Panel
    End Class

    Public Class Grid
        Inherits Panel
    End Class

    Public Class Canvas
        Inherits Panel
        Public Shared ReadOnly Property LeftProperty As New DependencyProperty("Canvas.Left")
        Public Shared ReadOnly Property TopProperty As New DependencyProperty("Canvas.Top")
        Public Shared ReadOnly Property ZIndexProperty As New DependencyProperty("Canvas.ZIndex")
    End Class

    Public Class Control
        Inherits FrameworkElement
        Public Property IsEnabled As Boolean = True
        Public Property Foreground As Brush
    End Class

    Public Class ContentControl
        Inherits Control
        Public Property Content As Object
    End Class

    Public Class Button
        Inherits ContentControl
        Public Event Click As EventHandler(Of RoutedEventArgs)

        Friend Sub OnClick()
            RaiseEvent Click(Me, New RoutedEventArgs)
        End Sub
    End Class

    Public Class AppBar
        Inherits ContentControl
    End Class

    Public Class UserControl
        Inherits ContentControl
    End Class

    Public Class Page
        Inherits UserControl
        Public Property BottomAppBar As AppBar

        Protected Friend Overridable Sub OnNavigatedTo(e As Navigation.NavigationEventArgs)
        End Sub
    End Class

    Public Class Frame
        Inherits ContentControl

        ''' <summary>
        ''' The parameter is ignored and no back stack is kept, so the page gets empty
        ''' NavigationEventArgs. Windows puts the parameter in e.Parameter and records the page so
        ''' that GoBack can return to it.
        ''' </summary>
        Public Function Navigate(sourcePageType As Type, Optional parameter As Object = Nothing) As Boolean
            Dim newPage As Page = Activator.CreateInstance(sourcePageType)
            Content = newPage
            newPage.OnNavigatedTo(New Navigation.NavigationEventArgs)
            Return True
        End Function
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
        Public Property Text As String
    End Class

    Public Class Image
        Inherits FrameworkElement
        Public Property Source As ImageSource
    End Class

    Public Class CaptureElement
        Inherits FrameworkElement
        Public Property Source As Windows.Media.Capture.MediaCapture
    End Class

    Public Class MediaElement
        Inherits FrameworkElement
    End Class

    Public Class ItemsControl
        Inherits Control
        Public ReadOnly Property Items As New ObjectModel.ObservableCollection(Of Object)
    End Class

    Public Class GridView
        Inherits ItemsControl
    End Class

    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Class ComboBox
        Inherits ItemsControl
        Private index As Integer = -1
        Public Event SelectionChanged As EventHandler(Of SelectionChangedEventArgs)

        Public Sub New()
            AddHandler Items.CollectionChanged, Sub(sender, e) If Items.Count = 0 Then SelectedIndex = -1
        End Sub

        Public Property SelectedIndex As Integer
            Get
                Return index
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= Items.Count Then Throw New ArgumentException("no item " & value, NameOf(SelectedIndex))
                If value = index Then Return
                index = value
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs)
            End Set
        End Property
    End Class
End Namespace

Namespace Windows.UI.Xaml.Controls.Primitives
    Public Class Popup
        Inherits FrameworkElement
        Public Property Child As UIElement
        Public Property IsLightDismissEnabled As Boolean

        Public Property IsOpen As Boolean
            Get
                Return Window.Current.Popups.Contains(Me)
            End Get
            Set(value As Boolean)
                Window.Current.Popups.Remove(Me)
                If value Then Window.Current.Popups.Add(Me)
            End Set
        End Property
    End Class
End Namespace

Namespace Windows.UI.Xaml.Media
    Public Class Brush
        Inherits DependencyObject
    End Class

    Public Class SolidColorBrush
        Inherits Brush

        ''' <summary>
        ''' The color is dropped, whereas Windows keeps it in the brush's Color property.
        ''' </summary>
        Public Sub New(color As Windows.UI.Color)
        End Sub
    End Class

    Public Class Transform
        Inherits DependencyObject
    End Class

    Public Class CompositeTransform
        Inherits Transform
        Public Property TranslateX As Double
        Public Property TranslateY As Double
        Public Property ScaleX As Double = 1
        Public Property ScaleY As Double = 1
        Public Property CenterX As Double
        Public Property CenterY As Double
        Public Property Rotation As Double
    End Class

    Public Class ImageSource
        Inherits DependencyObject
    End Class
End Namespace

Namespace Windows.UI.Xaml.Media.Imaging
    Public Class BitmapImage
        Inherits ImageSource
        Friend FileName As String

        ''' <summary>
        ''' Nothing is decoded: only the file name is kept and the stream is closed, so a file of
        ''' any type is accepted. Windows decodes the image data.
        ''' </summary>
        Public Sub SetSource(streamSource As IRandomAccessStreamWithContentType)
            Using stream As IO.FileStream = streamSource
                FileName = IO.Path.GetFileName(stream.Name)
            End Using
        End Sub

        Public Function SetSourceAsync(streamSource As IRandomAccessStreamWithContentType) As Task
            SetSource(streamSource)
            Return Task.CompletedTask
        End Function
    End Class
End Namespace

Namespace Windows.UI.Xaml.Input
    Public Enum ManipulationModes
        All = &HFFFF
    End Enum

    Public Class ManipulationDeltaRoutedEventArgs
        Inherits RoutedEventArgs
        Public Property Delta As Windows.UI.Input.ManipulationDelta
    End Class
End Namespace

Namespace Windows.UI.Xaml.Navigation
    Public Class NavigationEventArgs
        Inherits EventArgs
    End Class
End Namespace
