Imports System.ComponentModel
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
  ''' <summary>
  ''' Entry of the list of the name dialog (a protocol line): its text must not be empty.
  ''' </summary>
  Public Class ProtokollVM
    Inherits ViewModelBase
    Implements IDataErrorInfo

    Private _text As String
    Public Property Text As String
      Get
        Return _text
      End Get
      Set(value As String)
        _text = value
        RaisePropertyChanged("Text")
      End Set
    End Property

    Public ReadOnly Property HasValidationErrors As Boolean
      Get
        Return Not String.IsNullOrEmpty(Me("Text"))
      End Get
    End Property

    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
      Get
        Return Me("Text")
      End Get
    End Property

    Default Public ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
      Get
        If columnName = "Text" AndAlso String.IsNullOrWhiteSpace(Text) Then Return "Bitte einen Text eingeben."
        Return String.Empty
      End Get
    End Property

  End Class
End Namespace
