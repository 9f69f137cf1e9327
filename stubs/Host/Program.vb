' Stands in for the phone: starts PicInfo, shows its page as text and takes taps and Back from standard input.
Module Program
    Sub Main()
        Dim app As New PicInfo.App()
        Dim page As New PicInfo.MainPage()
        page.RaiseLoaded()
        Show(page, "")
        Dim line = Console.ReadLine()
        Do Until line Is Nothing
            Dim words = line.Split(" "c, StringSplitOptions.RemoveEmptyEntries)
            Dim target = If(words.Length > 1 AndAlso words(0) = "tap", page.FindName(words(1)), Nothing)
            Dim row As Integer
            If line.Trim() = "back" Then
                If Not page.PressBack() Then
                    Console.WriteLine("The app closes.")
                    Return
                End If
            ElseIf TypeOf target Is Button AndAlso words.Length = 2 Then
                target.Tap()
            ElseIf TypeOf target Is ListBox AndAlso words.Length = 3 AndAlso Integer.TryParse(words(2), row) Then
                target.SelectedIndex = row
            Else
                Console.WriteLine("Unknown command or name: " & line)
            End If
            Show(page, "")
            line = Console.ReadLine()
        Loop
    End Sub

    ' Prints a visible element, what it shows, and what is inside it.
    Sub Show(element As Object, indent As String)
        If element.Visibility = Visibility.Collapsed Then Return
        Dim text = indent & Trim(element.GetType().Name & " " & element.Name)
        If TypeOf element Is Pivot Then
            text &= $": {element.Title}, showing {element.Items(element.SelectedIndex).Header}"
        ElseIf TypeOf element Is PivotItem Then
            text &= ": " & element.Header
        ElseIf TypeOf element Is Button Then
            text &= ": " & element.Content
        ElseIf TypeOf element Is Image Then
            text &= $": {element.Width} x {element.Height}" & If(element.Source Is Nothing, "", $", bitmap {element.Source.PixelWidth} x {element.Source.PixelHeight}")
        ElseIf TypeOf element Is Map Then
            text &= $": centre {element.Center.Latitude}, {element.Center.Longitude}, zoom {element.ZoomLevel}"
        ElseIf TypeOf element Is Pushpin Then
            text &= $": {element.Location.Latitude}, {element.Location.Longitude}, {element.Background.Color}"
        End If
        Console.WriteLine(text)
        If TypeOf element Is ListBox AndAlso element.ItemsSource IsNot Nothing Then
            ' Unlike Silverlight bindings, which also accept dotted paths and options such as
            ' converters, this host prints only bindings written exactly as {Binding Name} with a
            ' single-word property path; any other binding in the row template is left out of the
            ' printed row.
            Dim paths = Regex.Matches(element.ItemTemplate.Xaml, "\{Binding (\w+)\}").Select(Function(m) m.Groups(1).Value).ToList()
            Dim index = 0
            For Each item In element.ItemsSource
                Console.WriteLine($"{indent}  {index}: " & String.Join(" | ", paths.Select(Function(p) CallByName(item, p, CallType.Get))))
                index += 1
            Next
        End If
        For Each name In {"Children", "Items", "Content"}
            Dim value = element.GetType().GetProperty(name)?.GetValue(element)
            For Each child In If(TypeOf value Is IList, DirectCast(value, IEnumerable), {value})
                If TypeOf child Is UIElement Then Show(child, indent & "  ")
            Next
        Next
    End Sub
End Module
