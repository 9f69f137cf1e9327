' Stands in for XNA's Microsoft.Xna.Framework.Media: the phone's picture library is the folder MediaLibrary here.
Namespace Microsoft.Xna.Framework.Media
    Public Class MediaLibrary
        Public Sub SavePicture(name As String, source As Stream)
            IO.Directory.CreateDirectory("MediaLibrary")
            Using target = File.Create(Path.Combine("MediaLibrary", name & ".jpg"))
                source.CopyTo(target)
            End Using
        End Sub
    End Class
End Namespace
