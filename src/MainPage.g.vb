' What the phone's XAML build generates for MainPage.xaml.
Partial Public Class MainPage
    Friend WithEvents LayoutRoot As System.Windows.Controls.Grid
    Friend WithEvents pv01 As Microsoft.Phone.Controls.Pivot
    Friend WithEvents ButtonCAM As System.Windows.Controls.Button
    Friend WithEvents ButtonFile As System.Windows.Controls.Button
    Friend WithEvents ButtonSky As System.Windows.Controls.Button
    Friend WithEvents Image1 As System.Windows.Controls.Image
    Friend WithEvents ImageRotate As System.Windows.Media.RotateTransform
    Friend WithEvents FirstListBox As System.Windows.Controls.ListBox
    Friend WithEvents GridMap As System.Windows.Controls.Grid
    Friend WithEvents Map1 As Microsoft.Phone.Controls.Maps.Map
    Friend WithEvents ButtonCM As System.Windows.Controls.Button

    Public Sub InitializeComponent()
        System.Windows.Application.LoadComponent(Me, New Uri("/PicInfo;component/MainPage.xaml", UriKind.Relative))
        LayoutRoot = FindName("LayoutRoot")
        pv01 = FindName("pv01")
        ButtonCAM = FindName("ButtonCAM")
        ButtonFile = FindName("ButtonFile")
        ButtonSky = FindName("ButtonSky")
        Image1 = FindName("Image1")
        ImageRotate = FindName("ImageRotate")
        FirstListBox = FindName("FirstListBox")
        GridMap = FindName("GridMap")
        Map1 = FindName("Map1")
        ButtonCM = FindName("ButtonCM")
    End Sub
End Class
