' Stands in for the phone's Microsoft.Phone controls, Bing map (it draws nothing) and choosers, and System.Device.Location.
Namespace System.Device.Location
    Public Class GeoCoordinate
        Public Property Latitude As Double
        Public Property Longitude As Double

        Public Sub New(latitude As Double, longitude As Double)
            Me.Latitude = latitude
            Me.Longitude = longitude
        End Sub
    End Class
End Namespace

Namespace Microsoft.Phone.Controls
    Public Class PhoneApplicationPage
        Inherits FrameworkElement
        Public Property Content As Object
        Public Event BackKeyPress As EventHandler(Of ComponentModel.CancelEventArgs)

        Public Function PressBack() As Boolean
            Dim e As New ComponentModel.CancelEventArgs()
            RaiseEvent BackKeyPress(Me, e)
            Return e.Cancel
        End Function
    End Class

    Public Class Pivot
        Inherits ItemsControl
        Public Property Title As Object
        ''' <summary>
        ''' SelectedIndex is a plain stored value here: setting it raises no SelectionChanged and
        ''' switches no item, unlike the phone's Pivot.
        ''' </summary>
        Public Property SelectedIndex As Integer
    End Class

    Public Class PivotItem
        Inherits ContentControl
        Public Property Header As Object
    End Class
End Namespace

Namespace Microsoft.Phone.Controls.Maps
    Public Class Map
        Inherits Control
        Public Property Center As System.Device.Location.GeoCoordinate
        Public Property ZoomLevel As Double
        Public ReadOnly Property Children As New List(Of UIElement)
    End Class

    Public Class Pushpin
        Inherits ContentControl
        Public Property Location As Platform.Location
    End Class
End Namespace

Namespace Microsoft.Phone.Controls.Maps.Platform
    Public Class Location
        Public Property Latitude As Double
        Public Property Longitude As Double
    End Class
End Namespace

Namespace Microsoft.Phone.Tasks
    Public Enum TaskResult
        None
        OK
        Cancel
    End Enum

    Public Class PhotoResult
        Inherits EventArgs
        Public Property TaskResult As TaskResult
        Public Property ChosenPhoto As Stream
        Public Property OriginalFileName As String
    End Class

    Public Class ChooserBase
        Public Event Completed As EventHandler(Of PhotoResult)

        ''' <summary>
        ''' Completed fires before Show returns, while the phone's choosers return at once and raise
        ''' Completed only after the user picks or cancels.
        ''' </summary>
        Public Sub Show()
            Console.WriteLine("Path of a JPEG (empty to cancel):")
            Dim path = Console.ReadLine()
            Dim result As New PhotoResult With {.TaskResult = TaskResult.Cancel}
            If File.Exists(path) Then
                result = New PhotoResult With {.TaskResult = TaskResult.OK, .ChosenPhoto = New MemoryStream(File.ReadAllBytes(path)), .OriginalFileName = path}
            End If
            RaiseEvent Completed(Me, result)
        End Sub
    End Class

    Public Class CameraCaptureTask
        Inherits ChooserBase
    End Class

    Public Class PhotoChooserTask
        Inherits ChooserBase
        Public Property ShowCamera As Boolean
    End Class
End Namespace
