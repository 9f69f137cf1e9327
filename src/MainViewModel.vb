Public Class MainViewModel
    Public Property IsDataLoaded As Boolean

    ' This program has no rows to load.
    Public Sub LoadData()
        IsDataLoaded = True
    End Sub
End Class
