' Drives MainPage as the phone stand-in's host does: taps, answers to the chooser, list selections and Back.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance for each test, so each test gets its own page, console capture and
''' working folder; tests run one at a time because Console and CurrentDirectory are process-wide.
''' </summary>
Public Class MainPageTests
    Implements IDisposable

    Private ReadOnly output As New StringWriter()
    Private ReadOnly page As New MainPage()
    Private ReadOnly list As ListBox = page.FindName("FirstListBox")
    Private ReadOnly image As Image = page.FindName("Image1")
    Private ReadOnly overlay As Grid = page.FindName("GridMap")
    Private ReadOnly map As Map = page.FindName("Map1")

    Public Sub New()
        ' MediaLibrary saves go to a relative folder, so each test works in a fresh temporary
        ' folder that Dispose removes.
        Environment.CurrentDirectory = Directory.CreateTempSubdirectory().FullName
        Console.SetOut(output)
        page.RaiseLoaded()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Environment.CurrentDirectory, True)
    End Sub

    Private Sub Choose(button As String, photo As String)
        ' Queues one answer for the chooser's ReadLine: an empty photo gives an empty line, which
        ' names no existing file and so reports Cancel; any other name becomes a path in the test
        ' output folder.
        Console.SetIn(New StringReader(If(photo = "", "", Path.Combine(AppContext.BaseDirectory, photo)) & vbLf))
        ' The tap raises Click and the chooser raises Completed inside Show, so the page has
        ' handled the photo by the time Choose returns.
        page.FindName(button).Tap()
    End Sub

    Private Function Rows() As Dictionary(Of String, String)
        Return list.ItemsSource.Cast(Of Object)().ToDictionary(Function(row) CStr(row._TTL), Function(row) CStr(row._Data1))
    End Function

    ' Whether the test photos' red top-left quadrant stands in this quadrant (0 or 1 across and down).
    Private Function RedAt(bitmap As BitmapSource, column As Integer, row As Integer) As Boolean
        Dim pixels As New WriteableBitmap(bitmap)
        ' Samples the centre of the quadrant: for a 40 by 20 bitmap, column 1 and row 0 give x =
        ' 120\4 = 30, y = 20\4 = 5, index 30 + 5 * 40 = 230.
        Dim pixel = pixels.Pixels((column * 2 + 1) * pixels.PixelWidth \ 4 + ((row * 2 + 1) * pixels.PixelHeight \ 4) * pixels.PixelWidth)
        ' Pixels are ARGB integers, so bits 16 to 23 hold red and 8 to 15 green; opaque red
        ' passes, white fails on green.
        Return (pixel >> 16 And 255) > 200 AndAlso (pixel >> 8 And 255) < 60
    End Function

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

    <Fact>
    Public Sub ChoosingAPhotoListsItsExifAndFitsIt()
        Choose("ButtonFile", "")
        Assert.Null(list.ItemsSource)
        Choose("ButtonFile", "gps.jpg")
        Dim exif = Rows()
        Assert.Equal({"DateTime", "FileName", "FileSize", "GpsLatitude", "GpsLongitude", "Height", "Width", "Make", "Model", "Artist", "Description", "UserComment"}, exif.Keys)
        Assert.Equal({"2026:12:01 10:20:30", Path.Combine(AppContext.BaseDirectory, "gps.jpg"), "1117", "20", "40", "TestMake", "TestModel", "Tester", "Quadrants", "hello"},
                     exif.Values.Where(Function(value, index) index < 3 OrElse index > 4))
        Assert.Equal({-35.51, -58.38}, {Math.Round(CDbl(exif("GpsLatitude")), 6), Math.Round(CDbl(exif("GpsLongitude")), 6)})
        Assert.Equal({450.0, 225.0}, {image.Width, image.Height})
        Assert.Equal(1, page.FindName("pv01").SelectedIndex)
        Assert.False(Directory.Exists("MediaLibrary"))
    End Sub

    <Fact>
    Public Sub TakingAPhotoSavesTheTurnedShotOrTellsOfAFailedSave()
        ' A file named MediaLibrary makes Directory.CreateDirectory throw, so the shot's save
        ' fails and the page must report it.
        File.WriteAllText("MediaLibrary", "")
        Choose("ButtonCAM", "gps.jpg")
        Assert.Contains("Save Error", output.ToString())
        Assert.NotNull(image.Source)
        File.Delete("MediaLibrary")
        Choose("ButtonCAM", "gps2.jpg")
        Dim saved As New BitmapImage()
        saved.SetSource(File.OpenRead(Directory.GetFiles("MediaLibrary").Single()))
        Assert.Equal({20, 40}, {saved.PixelWidth, saved.PixelHeight})
        ' The saved shot is 20 by 40 with red at top right, the same as the upright view of
        ' gps2.jpg in the theory below.
        Assert.True(RedAt(saved, 1, 0))
        Assert.Equal({260.0, 520.0}, {image.Width, image.Height})
    End Sub

    ''' <summary>
    ''' With red stored top left, a 20-wide view with red at column 1, row 0 is a quarter turn
    ''' clockwise; red at 1, 1 in a 40-wide view is a half turn; red at 0, 1 in a 20-wide view is a
    ''' quarter turn anticlockwise.
    ''' </summary>
    <Theory>
    <InlineData("gps2.jpg", 20, 1, 0)>
    <InlineData("o3.jpg", 40, 1, 1)>
    <InlineData("o8.jpg", 20, 0, 1)>
    <InlineData("o2.jpg", 40, 0, 0)>
    <InlineData("gps.jpg", 40, 0, 0)>
    Public Sub ShowsThePhotoUpright(photo As String, width As Integer, redColumn As Integer, redRow As Integer)
        Choose("ButtonFile", photo)
        Dim shown As BitmapSource = image.Source
        Assert.Equal({width, 60 - width}, {shown.PixelWidth, shown.PixelHeight})
        Assert.True(RedAt(shown, redColumn, redRow))
    End Sub

    <Fact>
    Public Sub SelectingARowShowsWhereThePhotoWasTaken()
        Choose("ButtonFile", "gps.jpg")
        ' Row 1 is FileName, not a GPS row, yet selecting it opens the map.
        list.SelectedIndex = 1
        Assert.Equal(Visibility.Visible, overlay.Visibility)
        Dim pin As Pushpin = map.Children.Single()
        Assert.Equal({-35.51, -58.38, -35.51, -58.38}, {map.Center.Latitude, map.Center.Longitude, pin.Location.Latitude, pin.Location.Longitude}.Select(Function(value) Math.Round(value, 6)))
        Assert.Equal(Colors.Yellow, CType(pin.Background, SolidColorBrush).Color)
        page.FindName("ButtonCM").Tap()
        Choose("ButtonFile", "gps2.jpg")
        Assert.Equal(Visibility.Collapsed, overlay.Visibility)
        ' The new ItemsSource reset SelectedIndex to -1, so this assignment still raises
        ' SelectionChanged.
        list.SelectedIndex = 2
        Assert.Same(pin, map.Children.Single())
        Assert.Equal({48.858, 2.2945}, {Math.Round(pin.Location.Latitude, 6), Math.Round(pin.Location.Longitude, 6)})
        page.FindName("ButtonCM").Tap()
        Choose("ButtonFile", "o3.jpg")
        ' A photo without a position lists "-" for latitude, and selecting a row then leaves the
        ' map closed.
        Assert.Equal("-", Rows()("GpsLatitude"))
        list.SelectedIndex = 3
        Assert.Equal(Visibility.Collapsed, overlay.Visibility)
    End Sub

    <Fact>
    Public Sub CloseAndBackHideTheMapAndBackThenLeaves()
        Choose("ButtonFile", "gps.jpg")
        list.SelectedIndex = 0
        ' PressBack returns the handler's Cancel: True means Back only closed the open map.
        Assert.True(page.PressBack())
        Assert.Equal(Visibility.Collapsed, overlay.Visibility)
        list.SelectedIndex = 1
        page.FindName("ButtonCM").Tap()
        Assert.Equal(Visibility.Collapsed, overlay.Visibility)
        ' With the map already closed, Back is not cancelled, which the host treats as leaving the
        ' app.
        Assert.False(page.PressBack())
    End Sub
End Class
