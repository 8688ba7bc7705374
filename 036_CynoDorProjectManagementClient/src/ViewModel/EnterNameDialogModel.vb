Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports CynoDor.Extensions
Namespace ViewModel
''' <summary>
''' View model for a name-entry dialog; column validation is handed to the current item through
''' IDataErrorInfo.
''' </summary>
Public Class EnterNameDialogModel
  Implements IDataErrorInfo

#Region " Einstellungen"
  Public Property Title As String
  Public Property Description As String
  Public Property ShowInAlphabeticOrder As Boolean
  Public Property AllowOverride As Boolean = True
#End Region

#Region " Current Item"
  ''' <summary>
  ''' ViewModel für aktuell gewähltes Element
  ''' </summary>
  Public Property CurrentItem As ProtokollVM
#End Region

  Public Property Liste As New ObservableCollection(Of ProtokollVM)
  Public Event OKButton_Click()

  Private Sub RaiseOKButtonClick()
    RaiseEvent OKButton_Click()
  End Sub
  Public Sub OkCommandExecute()
    RaiseOKButtonClick()
  End Sub

  Public ReadOnly Property CanOkCommandExecute As Boolean
    Get
      ' OK is allowed only while Error is empty.
      Return String.IsNullOrEmpty([Error])
    End Get
  End Property

#Region "Implementation of IDataErrorInfo"
  ''' <summary>
  ''' The setter discards assignments; Error is always computed from CurrentItem.
  ''' </summary>
  Public Property [Error] As String Implements IDataErrorInfo.Error
    Get
      ' No current item counts as no error.
      If CurrentItem Is Nothing Then Return String.Empty
      If CurrentItem.HasValidationErrors Then Return String.Empty
      Return "invalid"
    End Get
    Set(ByVal value As String)

    End Set
  End Property

  Default Public ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
    Get
      If CurrentItem Is Nothing Then Return String.Empty
      ' Column errors come from the current item's own IDataErrorInfo; without an item every
      ' column is valid.
      Dim imp As IDataErrorInfo = CurrentItem
      Return imp(columnName)
    End Get
  End Property
#End Region


End Class
End Namespace
