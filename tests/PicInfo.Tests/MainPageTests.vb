' Drives MainPage as the phone stand-in's host does.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class MainPageTests
    Implements IDisposable

    Private ReadOnly output As New StringWriter()
    Private ReadOnly page As New MainPage()
    Private ReadOnly list As ListBox = page.FindName("FirstListBox")
    Private ReadOnly image As Image = page.FindName("Image1")
    Private ReadOnly overlay As Grid = page.FindName("GridMap")
    Private ReadOnly map As Map = page.FindName("Map1")

    Public Sub New()
        Environment.CurrentDirectory = Directory.CreateTempSubdirectory().FullName
        Console.SetOut(output)
        page.RaiseLoaded()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Environment.CurrentDirectory, True)
    End Sub

    <Fact>
    Public Sub StartsFromItsXaml()
        Assert.True(App.ViewModel.IsDataLoaded)
        Assert.Same(App.ViewModel, page.DataContext)
        For Each name In {"LayoutRoot", "pv01", "ButtonCAM", "ButtonFile", "ButtonSky", "ImageRotate", "ButtonCM"}
            Assert.NotNull(page.FindName(name))
        Next
        Assert.Equal(Visibility.Collapsed, overlay.Visibility)
        Assert.Equal(14.0, map.ZoomLevel)
    End Sub
End Class
