' Stands in for XNA's Microsoft.Xna.Framework.Media: the phone's picture library is the folder MediaLibrary here.
Namespace Microsoft.Xna.Framework.Media
    Public Class Picture
        Public Property Name As String
    End Class

    Public Class MediaLibrary
        Public Function SavePicture(name As String, source As Stream) As Picture
            IO.Directory.CreateDirectory("MediaLibrary")
            Using target = File.Create(Path.Combine("MediaLibrary", name & ".jpg"))
                source.CopyTo(target)
            End Using
            Return New Picture With {.Name = name}
        End Function
    End Class
End Namespace
