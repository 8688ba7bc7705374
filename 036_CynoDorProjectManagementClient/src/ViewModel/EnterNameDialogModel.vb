' Validation model behind the name-entry dialog, exposed through IDataErrorInfo. With no
' CurrentItem, only the Name column is checked; with one, errors come from that item instead.
' CanOkCommandExecute is true when Error is empty, and OkCommandExecute raises OKButton_Click,
' which EnterNameDialog turns into a true DialogResult.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports CynoDor.Extensions
Namespace ViewModel
Public Class EnterNameDialogModel
  Implements IDataErrorInfo

#Region " Einstellungen"
  Public Property Title As String
  Public Property Description As String
  Public Property ShowInAlphabeticOrder As Boolean
  Public Property AllowOverride As Boolean = True
  ''' <summary>
  ''' Names already taken; without AllowOverride the dialog accepts none of them.
  ''' </summary>
  Public Property CompareList As List(Of String)
  Public Property User As ManagementData.User
  ''' <summary>
  ''' Whether the entry becomes the user's start group collection.
  ''' </summary>
  Public Property HasStartGroupCollection As Boolean
#End Region

#Region " Name"
  Public Property Name As String

  ''' <summary>
  ''' An empty name, or (without AllowOverride) one of CompareList, is not accepted.
  ''' </summary>
  Public ReadOnly Property NameError As String
    Get
      If String.IsNullOrWhiteSpace(Name) Then Return "Bitte einen Namen eingeben."
      ' Name is trimmed and compared ignoring case, but list entries are not trimmed: with
      ' CompareList {"Alpha"}, " alpha " is rejected, while a list entry "Alpha " matches nothing.
      If Not AllowOverride AndAlso CompareList IsNot Nothing AndAlso CompareList.Any(Function(n) String.Equals(n, Name.Trim, StringComparison.OrdinalIgnoreCase)) Then Return "Der Name ist schon vergeben."
      Return String.Empty
    End Get
  End Property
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
      Return String.IsNullOrEmpty([Error])
    End Get
  End Property

#Region "Implementation of IDataErrorInfo"
  Public Property [Error] As String Implements IDataErrorInfo.Error
    Get
      ' An item with errors yields the generic "invalid" here, not the per-column text available
      ' through Item.
      If CurrentItem Is Nothing Then Return NameError
      If Not CurrentItem.HasValidationErrors Then Return String.Empty
      Return "invalid"
    End Get
    Set(ByVal value As String)

    End Set
  End Property

  Default Public ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
    Get
      ' With no item selected, every column other than Name reports no error.
      If CurrentItem Is Nothing Then Return If(columnName = "Name", NameError, String.Empty)
      Dim imp As IDataErrorInfo = CurrentItem
      Return imp(columnName)
    End Get
  End Property
#End Region


End Class
End Namespace
