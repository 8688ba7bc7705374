' A Guid key paired with a string value. PropertyChanged is raised on every assignment, even when
' the new value equals the old one, so any listener sees each set.
Imports System.ComponentModel

Public Class KeyValueObservableCollectionMembers
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Dim _key As Guid

    Public Property Key As Guid
        Set
            _key = Value
            ' The string passed must match the property name exactly, or bound listeners will not
            ' recognise which property changed.
            RaisePropertyChanged("Key")
        End Set
        Get
            Return _key
        End Get
    End Property

    Dim _value As String

    Public Property Value As String
        Set
            _value = Value

            RaisePropertyChanged("Value")
        End Set
        Get
            Return _value
        End Get
    End Property
End Class
