' Stands in for the phone's System.Windows.Media and its Imaging, reading and writing JPEG through SkiaSharp.
Namespace System.Windows.Media
    Public Structure Color
        Public A, R, G, B As Byte

        Public Overrides Function ToString() As String
            Return $"#{A:X2}{R:X2}{G:X2}{B:X2}"
        End Function
    End Structure

    ''' <summary>
    ''' Only Yellow is defined here, while the phone's Colors class offers the whole set of named
    ''' colours.
    ''' </summary>
    Public Class Colors
        Public Shared ReadOnly Property Yellow As New Color With {.A = 255, .R = 255, .G = 255}
    End Class

    Public Class Brush
    End Class

    Public Class SolidColorBrush
        Inherits Brush
        Public Property Color As Color

        Public Sub New(color As Color)
            Me.Color = color
        End Sub
    End Class

    Public Class ImageSource
    End Class

    Public Class RotateTransform
        Public Property Angle As Double
    End Class
End Namespace

Namespace System.Windows.Media.Imaging
    Public Class BitmapSource
        Inherits ImageSource
        Friend Data As Integer()
        Public Property PixelWidth As Integer
        Public Property PixelHeight As Integer
    End Class

    Public Class BitmapImage
        Inherits BitmapSource

        Public Sub SetSource(streamSource As Stream)
            Dim bytes As New MemoryStream()
            streamSource.CopyTo(bytes)
            Using decoded = SKBitmap.Decode(bytes.ToArray()), bitmap = decoded.Copy(SKColorType.Bgra8888)
                PixelWidth = bitmap.Width
                PixelHeight = bitmap.Height
                Data = New Integer(PixelWidth * PixelHeight - 1) {}
                Buffer.BlockCopy(bitmap.Bytes, 0, Data, 0, Data.Length * 4)
            End Using
        End Sub
    End Class

    Public Class WriteableBitmap
        Inherits BitmapSource

        Public Sub New(source As BitmapSource)
            Me.New(source.PixelWidth, source.PixelHeight)
            source.Data.CopyTo(Data, 0)
        End Sub

        Public Sub New(width As Integer, height As Integer)
            PixelWidth = width
            PixelHeight = height
            Data = New Integer(width * height - 1) {}
        End Sub

        Public ReadOnly Property Pixels As Integer()
            Get
                Return Data
            End Get
        End Property
    End Class

    Public Module Extensions
        <Runtime.CompilerServices.Extension>
        Public Sub SaveJpeg(bitmap As WriteableBitmap, targetStream As Stream, targetWidth As Integer, targetHeight As Integer, orientation As Integer, quality As Integer)
            Using image As New SKBitmap(bitmap.PixelWidth, bitmap.PixelHeight, SKColorType.Bgra8888, SKAlphaType.Premul)
                Runtime.InteropServices.Marshal.Copy(bitmap.Pixels, 0, image.GetPixels(), bitmap.Pixels.Length)
                Using scaled = image.Resize(New SKImageInfo(targetWidth, targetHeight), SKSamplingOptions.Default), jpeg = scaled.Encode(SKEncodedImageFormat.Jpeg, quality)
                    jpeg.SaveTo(targetStream)
                End Using
            End Using
        End Sub
    End Module
End Namespace
