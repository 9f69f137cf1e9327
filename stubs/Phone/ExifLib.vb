' Stands in for ExifLib, reading the EXIF tags through MetadataExtractor.
Namespace ExifLib
    ''' <summary>
    ''' Only five orientation values are named here, while ExifLib's ExifOrientation names all eight
    ''' EXIF orientations; other tag values, such as 2, still pass through ReadJpeg as unnamed
    ''' numbers.
    ''' </summary>
    Public Enum ExifOrientation
        Undefined = 0
        TopLeft = 1
        BottomRight = 3
        RightTop = 6
        LeftBottom = 8
    End Enum

    Public Enum ExifGpsLatitudeRef
        North
        South
    End Enum

    Public Enum ExifGpsLongitudeRef
        East
        West
    End Enum

    Public Class JpegInfo
        Public FileName, DateTime, Make, Model, Artist, Description, UserComment As String
        Public FileSize As Long
        Public Width, Height As Integer
        Public Orientation As ExifOrientation
        Public GpsLatitude, GpsLongitude As Double()
        Public GpsLatitudeRef As ExifGpsLatitudeRef
        Public GpsLongitudeRef As ExifGpsLongitudeRef
    End Class

    Public Class ExifReader
        Public Shared Function ReadJpeg(stream As Stream, fileName As String) As JpegInfo
            Dim directories = JpegMetadataReader.ReadMetadata(stream)
            stream.Position = 0
            Dim ifd0 = directories.OfType(Of ExifIfd0Directory)().FirstOrDefault()
            Dim gps = directories.OfType(Of GpsDirectory)().FirstOrDefault()
            Dim frame = directories.OfType(Of JpegDirectory)().First()
            Dim orientation As Integer
            ifd0?.TryGetInt32(ExifDirectoryBase.TagOrientation, orientation)
            Return New JpegInfo With {
                .FileName = fileName, .FileSize = stream.Length,
                .DateTime = ifd0?.GetString(ExifDirectoryBase.TagDateTime),
                .Width = frame.GetImageWidth(), .Height = frame.GetImageHeight(), .Orientation = orientation,
                .Make = ifd0?.GetString(ExifDirectoryBase.TagMake), .Model = ifd0?.GetString(ExifDirectoryBase.TagModel),
                .Artist = ifd0?.GetString(ExifDirectoryBase.TagArtist),
                .Description = ifd0?.GetString(ExifDirectoryBase.TagImageDescription),
                .UserComment = directories.OfType(Of ExifSubIfdDirectory)().FirstOrDefault()?.GetDescription(ExifDirectoryBase.TagUserComment),
                .GpsLatitude = Degrees(gps, GpsDirectory.TagLatitude), .GpsLongitude = Degrees(gps, GpsDirectory.TagLongitude),
                .GpsLatitudeRef = If(gps?.GetString(GpsDirectory.TagLatitudeRef) = "S", ExifGpsLatitudeRef.South, ExifGpsLatitudeRef.North),
                .GpsLongitudeRef = If(gps?.GetString(GpsDirectory.TagLongitudeRef) = "W", ExifGpsLongitudeRef.West, ExifGpsLongitudeRef.East)}
        End Function

        Private Shared Function Degrees(gps As GpsDirectory, tag As Integer) As Double()
            Dim parts = gps?.GetRationalArray(tag)
            Return If(parts Is Nothing, New Double(2) {}, parts.Select(Function(part) part.ToDouble()).ToArray())
        End Function
    End Class
End Namespace
