' Exposes write-only setters that fill a MessageBoxDetailsModel created on first access, which a
' view reads through the MessageBoxDetailsModel property.
Imports CynoDor.Wpf.Model
Imports System.Collections.ObjectModel

Namespace Windows.ViewModel
Public Class MessageBoxDetailsVM

    Public ReadOnly Property MessageBoxDetailsModel As MessageBoxDetailsModel
        Get
            If (_messageBoxDetailsModel.IsNull()) Then
                _messageBoxDetailsModel = New MessageBoxDetailsModel()
            End If
            Return _messageBoxDetailsModel
        End Get
    End Property
    Private _messageBoxDetailsModel As MessageBoxDetailsModel


    ''' <summary>
    ''' Nothing becomes an empty list. The values are copied into a new ObservableCollection, so
    ''' later changes to the passed list do not reach the model, and each assignment replaces the
    ''' model's collection.
    ''' </summary>
    Public WriteOnly Property Details() As List(Of String)
        Set(value As List(Of String))
            If value.IsNull() Then
                value = New List(Of String)()
            End If
            MessageBoxDetailsModel.Details = New ObservableCollection(Of String)(value)
        End Set
    End Property

    Public WriteOnly Property Description() As String
        Set(value As String)
            MessageBoxDetailsModel.Description = value
        End Set
    End Property

    Public WriteOnly Property Footer() As String
        Set(value As String)
            MessageBoxDetailsModel.Footer = value
        End Set
    End Property

End Class
End Namespace
