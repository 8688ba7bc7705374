' Exposes a message box details model that is created lazily on first access. Callers fill it only
' through write-only setters, which forward each value into that single shared model instance.
Imports System.Collections.ObjectModel
Imports CynoDor.Project.Management.Client.Windows.Model

Namespace Windows.ViewModel
Public Class MessageBoxDetailsVM
    Private _messageBoxDetailsModel As MessageBoxDetailsModel
    Public ReadOnly Property MessageBoxDetailsModel As MessageBoxDetailsModel
        Get
            If _messageBoxDetailsModel.IsNull Then _messageBoxDetailsModel = New MessageBoxDetailsModel()
            Return _messageBoxDetailsModel
        End Get
    End Property

    Public WriteOnly Property Details As List(Of String)
        Set(value As List(Of String))
            ' A Nothing list becomes empty, so the model always gets a collection; its entries are
            ' copied into a new ObservableCollection.
            If value.IsNull Then value = New List(Of String)()
            MessageBoxDetailsModel.Details = New ObservableCollection(Of String)(value)
        End Set
    End Property

    Public WriteOnly Property Description As String
        Set(value As String)
            MessageBoxDetailsModel.Description = value
        End Set
    End Property

    Public WriteOnly Property Footer As String
        Set(value As String)
            MessageBoxDetailsModel.Footer = value
        End Set
    End Property

End Class
End Namespace
