' Stands in for the phone's System.Windows: elements, routed events, MessageBox and the XAML loader.
Namespace System.Windows
    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub RoutedEventHandler(sender As Object, e As RoutedEventArgs)

    Public Enum MessageBoxButton
        OK
    End Enum

    Public Class MessageBox
        ''' <summary>
        ''' Show only prints caption and text; the phone's blocks on a dialog and returns a
        ''' MessageBoxResult.
        ''' </summary>
        Public Shared Sub Show(messageBoxText As String, caption As String, button As MessageBoxButton)
            Console.WriteLine(caption & ": " & messageBoxText)
        End Sub
    End Class

    Public Class UIElement
        Public Property Visibility As Visibility

        ''' <summary>
        ''' Empty here; the phone's UpdateLayout runs a measure and arrange pass.
        ''' </summary>
        Public Sub UpdateLayout()
        End Sub
    End Class

    Public Class FrameworkElement
        Inherits UIElement
        Friend ReadOnly NameScope As New Dictionary(Of String, Object)
        Public Property Name As String
        Public Property Width As Double = Double.NaN
        Public Property Height As Double = Double.NaN
        Public Property DataContext As Object
        Public Event Loaded As RoutedEventHandler

        Public Sub RaiseLoaded()
            RaiseEvent Loaded(Me, New RoutedEventArgs())
        End Sub

        ''' <summary>
        ''' Only the element that LoadComponent filled finds names here and other elements give
        ''' Nothing, while the phone's FindName searches the whole namescope from any element in it.
        ''' </summary>
        Public Function FindName(name As String) As Object
            Return NameScope.GetValueOrDefault(name)
        End Function
    End Class

    Public Class DataTemplate
        Public Property Xaml As String
    End Class

    Public Class Application
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Dim parts = resourceLocator.OriginalString.TrimStart("/"c).Split(";component/")
            Using stream = Reflection.Assembly.Load(parts(0)).GetManifestResourceStream(parts(1))
                Fill(component, XElement.Load(stream), component)
            End Using
        End Sub

        Private Shared Sub Fill(target As Object, element As XElement, root As FrameworkElement)
            For Each attribute In element.Attributes()
                Dim isName = attribute.Name = XName.Get("Name", "http://schemas.microsoft.com/winfx/2006/xaml")
                If isName Then root.NameScope(attribute.Value) = target
                If isName OrElse attribute.Name.Namespace = XNamespace.None Then SetText(target, attribute.Name.LocalName, attribute.Value)
            Next
            If TypeOf target Is DataTemplate Then
                target.Xaml = String.Concat(element.Nodes())
                Return
            End If
            For Each child In element.Elements()
                Dim names = child.Name.LocalName.Split("."c)
                If names.Length = 1 Then
                    AddChild(target, Create(child, root))
                    Continue For
                End If
                Dim prop = target.GetType().GetProperty(names(1))
                For Each value In child.Elements().Select(Function(e) Create(e, root))
                    prop?.SetValue(target, value)
                Next
            Next
        End Sub

        Private Shared Function Create(element As XElement, root As FrameworkElement) As Object
            Dim clr = element.Name.NamespaceName
            ' The default XAML namespace stands for these three.
            Dim namespaces = If(clr.StartsWith("clr-namespace:"), {clr.Substring(14).Split(";"c)(0)}, {"System.Windows.Controls", "System.Windows.Media", "System.Windows"})
            Dim type = namespaces.Select(Function(n) GetType(Application).Assembly.GetType(n & "." & element.Name.LocalName)).FirstOrDefault(Function(t) t IsNot Nothing)
            If type Is Nothing Then Throw New NotSupportedException("No stand-in for the XAML element " & element.Name.LocalName)
            Dim created = Activator.CreateInstance(type)
            Fill(created, element, root)
            Return created
        End Function

        Private Shared Sub SetText(target As Object, name As String, text As String)
            Dim prop = target.GetType().GetProperty(name)
            ' Braced values such as Binding are skipped, so no markup extension applies, unlike
            ' the phone's loader.
            If prop Is Nothing OrElse text.StartsWith("{") Then Return
            Dim type = prop.PropertyType
            prop.SetValue(target, If(type.IsEnum, [Enum].Parse(type, text), Convert.ChangeType(text, type, Globalization.CultureInfo.InvariantCulture)))
        End Sub

        Private Shared Sub AddChild(parent As Object, child As Object)
            For Each name In {"Children", "Items"}
                Dim prop = parent.GetType().GetProperty(name)
                If prop IsNot Nothing Then
                    DirectCast(prop.GetValue(parent), IList).Add(child)
                    Return
                End If
            Next
            parent.Content = child
        End Sub
    End Class
End Namespace
