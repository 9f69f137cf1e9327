' Stands in for the phone's System.Windows.Controls.
Namespace System.Windows.Controls
    Public Class Control
        Inherits FrameworkElement
        Public Property Background As Brush
    End Class

    Public Class ContentControl
        Inherits Control
        Public Property Content As Object
    End Class

    Public Class Button
        Inherits ContentControl
        Public Event Click As RoutedEventHandler

        Public Sub Tap()
            RaiseEvent Click(Me, New RoutedEventArgs())
        End Sub
    End Class

    Public Class Panel
        Inherits FrameworkElement
        Public ReadOnly Property Children As New List(Of UIElement)
    End Class

    Public Class Grid
        Inherits Panel
    End Class

    Public Class StackPanel
        Inherits Panel
    End Class

    Public Class RowDefinition
    End Class

    Public Class Image
        Inherits FrameworkElement
        Public Property Source As ImageSource
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
        Public Property Text As String
    End Class

    Public Class ItemsControl
        Inherits Control
        ''' <summary>
        ''' Items here is its own list that ItemsSource never fills, while the phone's ItemsControl
        ''' shows the ItemsSource entries through Items once ItemsSource is set.
        ''' </summary>
        Public ReadOnly Property Items As New List(Of Object)
        Public Property ItemsSource As IEnumerable
        Public Property ItemTemplate As DataTemplate
    End Class

    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Class ListBox
        Inherits ItemsControl
        Private _selectedIndex As Integer = -1
        Public Event SelectionChanged As EventHandler(Of SelectionChangedEventArgs)

        Public Shadows Property ItemsSource As IEnumerable
            Get
                Return MyBase.ItemsSource
            End Get
            Set(value As IEnumerable)
                MyBase.ItemsSource = value
                SelectedIndex = -1
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(value As Integer)
                If value = _selectedIndex Then Return
                _selectedIndex = value
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs())
            End Set
        End Property
    End Class
End Namespace
