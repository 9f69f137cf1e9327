' Holds three lines of display text for one item and tells bound views when any of them changes.
' Each setter stores the new value and raises PropertyChanged with that property's name only when
' the value differs from the stored one. Assigning an equal string therefore causes no UI refresh.
Imports System.ComponentModel

Public Class ItemViewModel
    Implements INotifyPropertyChanged
    Private _lineOne As String
    Private _lineTwo As String
    Private _lineThree As String

    Public Property LineOne() As String
        Get
            Return _lineOne
        End Get
        Set(ByVal value As String)
            ' Equals is called on the incoming value, so assigning Nothing throws rather than
            ' clearing the field. The same holds for LineTwo and LineThree.
            If (Not value.Equals(_lineOne)) Then
                _lineOne = value
                NotifyPropertyChanged("LineOne")
            End If
        End Set
    End Property

    Public Property LineTwo() As String
        Get
            Return _lineTwo
        End Get
        Set(ByVal value As String)
            If (Not value.Equals(_lineTwo)) Then
                _lineTwo = value
                NotifyPropertyChanged("LineTwo")
            End If
        End Set
    End Property

    Public Property LineThree() As String
        Get
            Return _lineThree
        End Get
        Set(ByVal value As String)
            If (Not value.Equals(_lineThree)) Then
                _lineThree = value
                NotifyPropertyChanged("LineThree")
            End If
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
