''' <summary>
''' Keeps one MainViewModel per process, created on the first read of ViewModel and returned by
''' every later read.
''' </summary>
Public Class App
    Inherits System.Windows.Application

    Private Shared _viewModel As MainViewModel = Nothing

    Public Shared ReadOnly Property ViewModel() As MainViewModel
        Get
            If _viewModel Is Nothing Then
                _viewModel = New MainViewModel()
            End If
            Return _viewModel
        End Get
    End Property
End Class
