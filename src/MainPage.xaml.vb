' This page lets the user take a photo with the camera or pick one from the library, then reads
' its EXIF data and lists the fields. It shows the image upright and scaled to fit, and can place
' the photo's GPS position on a map overlay. Both buttons launch a task whose Completed event goes
' to FileComplete, and captFlag records which task it was, so only camera shots are saved to the
' media library. FileComplete fills pinfo and DLat/DLon, which a later list selection uses to call
' centMap. DialogFLG tracks whether the map overlay is open; the close button or the back key
' clears it.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Ink
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports Microsoft.Phone.Controls
Imports System.Windows.Media.Imaging
Imports System.Device
Imports System.Device.Location

Imports Microsoft.Phone.Tasks
Imports Microsoft.Xna.Framework.Media
Imports ExifLib


Partial Public Class MainPage
    Inherits PhoneApplicationPage

    ''' <summary>
    ''' Image stream currently shown, already rotated upright when the photo needed it. The camera
    ''' path saves this stream to the media library.
    ''' </summary>
    Private CapImage As Stream = Nothing
    ''' <summary>
    ''' True when the pending result came from the camera rather than the chooser. FileComplete
    ''' saves the picture only in that case.
    ''' </summary>
    Private captFlag As Boolean = False

    Private pinfo As New List(Of PicInfo)
    ''' <summary>
    ''' Decimal degrees of the last photo, negative for south or west. A value of 0.0 means the
    ''' photo had no GPS data.
    ''' </summary>
    Private DLat As Double = 0.0
    Private DLon As Double = 0.0

    ''' <summary>
    ''' True while the map overlay is visible, so that the back key closes the overlay instead of
    ''' leaving the page.
    ''' </summary>
    Private DialogFLG As Boolean = False

    ''' <summary>
    ''' One list row: a field name and its value as text.
    ''' </summary>
    Public Class PicInfo
        Public Property _TTL As String
        Public Property _Data1 As String
    End Class


    Public Sub New()
        InitializeComponent()
        DataContext = App.ViewModel
    End Sub

    Private Sub MainPage_BackKeyPress(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.BackKeyPress
        If (DialogFLG = True) Then
            GridMap.Visibility = Windows.Visibility.Collapsed
            ' Cancelling keeps the page from navigating back while the overlay is being closed.
            e.Cancel = True
            DialogFLG = False

        End If
    End Sub

    Private Sub MainPage_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If (Not App.ViewModel.IsDataLoaded) Then
            App.ViewModel.LoadData()
        End If
    End Sub

    Private Sub ButtonCAM_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCAM.Click
        captFlag = True
        Dim fpicker As New CameraCaptureTask
        ' The camera and the chooser share FileComplete. captFlag, set before Show, is the only
        ' thing that tells the two apart.
        AddHandler fpicker.Completed, AddressOf FileComplete
        fpicker.Show()

    End Sub

    Private Sub ButtonSky_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonSky.Click

    End Sub

    Private Sub ButtonFile_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonFile.Click
        captFlag = False
        Dim fpicker As New PhotoChooserTask
        AddHandler fpicker.Completed, AddressOf FileComplete
        fpicker.ShowCamera = False
        fpicker.Show()

    End Sub

    Private Sub FileComplete(ByVal sender As Object, ByVal e As PhotoResult)


        ' A cancelled or failed task returns early, leaving the previous list, image and
        ' coordinates in place.
        If e.TaskResult <> TaskResult.OK Then
            Return
        End If

        ' Rewind so the EXIF reader starts at the JPEG header.
        e.ChosenPhoto.Position = 0
        Dim ex As JpegInfo = ExifReader.ReadJpeg(e.ChosenPhoto, e.OriginalFileName)

        Dim angle As Integer = 0
        ' Maps the EXIF orientation to the clockwise turn that makes the image upright. Mirrored
        ' orientations are not listed and leave angle at 0, so those images show unrotated.
        Select Case ex.Orientation
            Case ExifOrientation.TopLeft, ExifOrientation.Undefined
                angle = 0
            Case ExifOrientation.RightTop
                angle = 90
            Case ExifOrientation.BottomRight
                angle = 180
            Case ExifOrientation.LeftBottom
                angle = 270
        End Select

        ' ----- PivotItem の ListBox初期化  -----
        Try
            pinfo.RemoveRange(0, pinfo.Count)
        Catch ex1 As Exception

        End Try
        Try
            ' The binding is dropped before the refill, and pinfo is reassigned at the end, so the
            ' ListBox shows the new rows; a plain List raises no change events.
            FirstListBox.ItemsSource = Nothing
        Catch ex2 As Exception
        End Try

        pinfo.Add(New PicInfo With {._TTL = "DateTime", ._Data1 = ex.DateTime})
        pinfo.Add(New PicInfo With {._TTL = "FileName", ._Data1 = ex.FileName})
        pinfo.Add(New PicInfo With {._TTL = "FileSize", ._Data1 = ex.FileSize})

        Dim sign As Integer = 0
        ' A value of zero counts as no GPS data. DLat then stays 0.0, which also keeps the
        ' map from opening.
        If ex.GpsLatitude.Sum() > 0.0 Then
            sign = 1
            If ex.GpsLatitudeRef <> ExifGpsLatitudeRef.North Then
                sign = -1
            End If
            ' Degrees, minutes and seconds become decimal degrees. For example, 35 deg 30 min 36
            ' sec North gives 35 + 30/60 + 36/3600 = 35.51, and a southern reference gives -35.51.
            DLat = sign * (ex.GpsLatitude(0) + (ex.GpsLatitude(1) / 60.0) + (ex.GpsLatitude(2) / 60.0 / 60.0))

            pinfo.Add(New PicInfo With {._TTL = "GpsLatitude", ._Data1 = DLat})
        Else
            DLat = 0.0
            pinfo.Add(New PicInfo With {._TTL = "GpsLatitude", ._Data1 = "-"})
        End If
        If ex.GpsLongitude.Sum() > 0.0 Then
            sign = 1
            If ex.GpsLongitudeRef <> ExifGpsLongitudeRef.East Then
                sign = -1
            End If
            ' Same conversion as latitude. Any reference other than East makes the longitude
            ' negative.
            DLon = sign * (ex.GpsLongitude(0) + (ex.GpsLongitude(1) / 60.0) + (ex.GpsLongitude(2) / 60.0 / 60.0))
            pinfo.Add(New PicInfo With {._TTL = "GpsLongitude", ._Data1 = DLon})
        Else
            DLon = 0.0
            pinfo.Add(New PicInfo With {._TTL = "GpsLongitude", ._Data1 = "-"})
        End If


        pinfo.Add(New PicInfo With {._TTL = "Height", ._Data1 = ex.Height})
        pinfo.Add(New PicInfo With {._TTL = "Width", ._Data1 = ex.Width})
        pinfo.Add(New PicInfo With {._TTL = "Make", ._Data1 = ex.Make})
        pinfo.Add(New PicInfo With {._TTL = "Model", ._Data1 = ex.Model})
        pinfo.Add(New PicInfo With {._TTL = "Artist", ._Data1 = ex.Artist})
        pinfo.Add(New PicInfo With {._TTL = "Description", ._Data1 = ex.Description})
        pinfo.Add(New PicInfo With {._TTL = "UserComment", ._Data1 = ex.UserComment})
        FirstListBox.ItemsSource = pinfo

        CapImage = Nothing
        If angle > 0 Then
            ' RotateJpeg re-encodes the rotated pixels, so CapImage becomes a new stream rather
            ' than the chosen photo.
            CapImage = RotateJpeg(e.ChosenPhoto, angle)
        Else
            CapImage = e.ChosenPhoto
        End If

        ' ---- 向き補正
        Dim bi As New Windows.Media.Imaging.BitmapImage()
        bi.SetSource(CapImage)

        Dim w As Integer = bi.PixelWidth
        Dim h As Integer = bi.PixelHeight
        Dim s As Single = 0.0
        ' Scales the image to fit a 450 by 520 box while keeping its aspect ratio: width is fitted
        ' first, then height if that overflows. A 2592x1944 photo gives s = 450/2592 and shows at
        ' 450x337.5. A 1944x2592 photo would be 600 high, so s = 520/2592 and it shows at 390x520.
        s = 450 / w
        If s * h > 520 Then
            s = 520 / h
        End If

        Image1.Source = bi
        Image1.Width = s * w
        Image1.Height = s * h

        ' Switches the pivot to its second item.
        pv01.SelectedIndex = 1

        If captFlag Then
            If CapImage IsNot Nothing Then
                ' SetSource read the stream, so it must be rewound before saving.
                CapImage.Seek(0, System.IO.SeekOrigin.Begin)

                Dim library As New MediaLibrary
                ' A new GUID as the name keeps each saved picture from clashing with earlier ones.
                Dim fn As String = System.Guid.NewGuid().ToString()

                Try
                    library.SavePicture(fn, CapImage)
                Catch ex1 As Exception
                    MessageBox.Show(ex1.ToString(), "Save Error", MessageBoxButton.OK)
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Decodes the JPEG and copies its pixels into a new bitmap turned clockwise by 90, 180 or 270
    ''' degrees. It returns the result as a new JPEG stream rewound to the start.
    ''' </summary>
    Private Function RotateJpeg(ByVal strm As Stream, angle As Integer) As Stream

        strm.Position = 0
        Dim BI As New Windows.Media.Imaging.BitmapImage
        BI.SetSource(strm)
        Dim WBM As New WriteableBitmap(BI)

        Dim WBC As WriteableBitmap = Nothing
        ' Quarter turns swap width and height.
        If angle Mod 180 = 0 Then
            WBC = New WriteableBitmap(WBM.PixelWidth, WBM.PixelHeight)
        Else
            WBC = New WriteableBitmap(WBM.PixelHeight, WBM.PixelWidth)
        End If

        For x = 0 To WBM.PixelWidth - 1
            For y = 0 To WBM.PixelHeight - 1
                Select Case angle Mod 360
                    Case 90
                        ' Source pixel (x, y) lands at (H-1-y, x) in a target that is H pixels
                        ' wide. In a 4x3 image, the top-left pixel (0,0) goes to (2,0), the
                        ' target's top-right corner.
                        WBC.Pixels(WBM.PixelHeight - y - 1 + x * WBC.PixelWidth) = WBM.Pixels(x + y * WBM.PixelWidth)
                    Case 180
                        ' For 180 degrees the sizes match, so the source width also serves as the
                        ' target's row stride.
                        WBC.Pixels((WBM.PixelWidth - x - 1) + (WBM.PixelHeight - y - 1) * WBM.PixelWidth) = _
                                    WBM.Pixels(x + y * WBM.PixelWidth)
                    Case 270
                        ' Source pixel (x, y) lands at (y, W-1-x). In a 4x3 image, the top-left
                        ' pixel (0,0) goes to (0,3), the bottom-left corner of the 3x4 target.
                        WBC.Pixels(y + (WBM.PixelWidth - x - 1) * WBC.PixelWidth) = WBM.Pixels(x + y * WBM.PixelWidth)

                End Select

            Next
        Next

        Dim Msx As New MemoryStream
        ' Quality 100 limits loss from re-encoding; the rotation is now baked into the pixels.
        WBC.SaveJpeg(Msx, WBC.PixelWidth, WBC.PixelHeight, 0, 100)
        Msx.Position = 0
        Return Msx

    End Function


    ''' <summary>
    ''' Centres the map on the point, moves the pushpin there and opens the overlay.
    ''' </summary>
    Private Sub centMap(lat As Double, lon As Double)
        Map1.Center = New GeoCoordinate(lat, lon)
        Dim ploc As Microsoft.Phone.Controls.Maps.Platform.Location
        Dim cpin As Maps.Pushpin = Nothing

        ' The loop keeps the last pushpin it finds, so repeated calls reuse one pin instead of
        ' adding a new one each time.
        For ct = 0 To Map1.Children.Count - 1
            If TypeOf (Map1.Children(ct)) Is Maps.Pushpin Then
                cpin = Map1.Children(ct)

            End If
        Next

        Dim NewPinFLG As Boolean = False
        If cpin Is Nothing Then
            NewPinFLG = True
            cpin = New Maps.Pushpin
        End If

        ploc = New Microsoft.Phone.Controls.Maps.Platform.Location
        ploc.Latitude = lat
        ploc.Longitude = lon

        cpin.Location = ploc

        cpin.Background = New SolidColorBrush(Colors.Yellow)

        ' A new pin must be added to the map's children. An existing pin only needs a layout
        ' refresh for its new location.
        If NewPinFLG = True Then
            Map1.Children.Add(cpin)
        Else
            cpin.UpdateLayout()
        End If

        ' Recording the overlay as open lets the back key or ButtonCM close it.
        DialogFLG = True
        GridMap.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub ButtonCM_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCM.Click
        GridMap.Visibility = Windows.Visibility.Collapsed
        DialogFLG = False
    End Sub

    Private Sub FirstListBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles FirstListBox.SelectionChanged
        ' The map opens only when a row is selected and the photo had a latitude.
        If DLat <> 0.0 AndAlso FirstListBox.SelectedIndex >= 0 Then
            ' Any row opens the map, not only the GPS rows. A longitude of 0.0 is passed on as it
            ' is.
            centMap(DLat, DLon)
        End If
    End Sub

End Class
