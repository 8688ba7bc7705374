Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
  ''' <summary>
  ''' Tree node of a table (layer) of a group.
  ''' </summary>
  Public Class TableTreeViewItem
    Inherits BaseGroupTreeViewItem

    Private _isChecked As Boolean?

    Public Sub New()
      MyBase.New(Nothing, False)
    End Sub

    Public Sub New(tbl As Table, parent As TreeViewItemViewModel)
      MyBase.New(parent, False)
      Table = tbl
    End Sub

    Private _table As Table
    Public Property Table As Table
      Get
        Return _table
      End Get
      Set(value As Table)
        _table = value
        RaisePropertyChanged("Table")
        RaisePropertyChanged("Name")
      End Set
    End Property

    Public Overrides Property AliasName As String = String.Empty

    Public Overrides Property Name As String
      Get
        If Table Is Nothing Then Return BaseTreeViewItem.EmptyItemName
        Return Table.DisplayName
      End Get
      Set(value As String)
        If Table IsNot Nothing AndAlso Not String.IsNullOrEmpty(value) Then
          Table.DisplayName = value
          RaisePropertyChanged("Name")
        End If
      End Set
    End Property

    Public Overrides Property Order As Integer
      Get
        If Table Is Nothing Then Return -1
        Return Table.Order
      End Get
      Set(value As Integer)
        If Table IsNot Nothing Then Table.Order = value
      End Set
    End Property

    Public Overrides ReadOnly Property Id As Guid
      Get
        If Table Is Nothing Then Return Guid.Empty
        Return Table.TableID
      End Get
    End Property

    Public Overrides ReadOnly Property Hierarchy As Integer = 3

    Public Overrides ReadOnly Property ImgSource As String
      Get
        Return "pack://application:,,,/CynoDor.Management;component/Images/table.png"
      End Get
    End Property

    ''' <summary>
    ''' A table has no children.
    ''' </summary>
    Public Overrides Sub UpdateChildrenOrder(Optional firstOrder As Integer = 1)
    End Sub

    Protected Overrides Function GetIsChecked() As Boolean?
      Return _isChecked
    End Function

    Protected Overrides Sub SetIsChecked(value As Boolean?)
      SetIsChecked(value, False, True)
    End Sub

    Protected Friend Overrides Sub SetIsChecked(value As Boolean?, updateChildren As Boolean, updateParent As Boolean)
      If Nullable.Equals(value, _isChecked) Then Exit Sub
      _isChecked = value
      RaisePropertyChanged("IsChecked")
    End Sub

  End Class
End Namespace
