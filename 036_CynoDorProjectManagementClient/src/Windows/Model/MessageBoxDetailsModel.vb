Imports System.Collections.ObjectModel

Namespace Windows.Model
''' <summary>
''' The texts MessageBoxDetails shows: a description, the detail lines and a footer.
''' </summary>
Public Class MessageBoxDetailsModel
    Public Property Description As String
    Public Property Details As New ObservableCollection(Of String)
    Public Property Footer As String
End Class
End Namespace
