Imports System.Windows.Controls
Imports System.Windows.Data
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace TreeComboBox
  ''' <summary>
  ''' Combo box for choosing a group folder; the folders and the selection live in its ViewModel.
  ''' </summary>
  Public Class GroupFolderComboBox
    Inherits ComboBox

    Public ReadOnly Property ViewModel As New GroupFolderComboBoxVM

    Public Sub New()
      DataContext = ViewModel
      DisplayMemberPath = "Name"
      SetBinding(ItemsSourceProperty, New Binding("Items"))
      SetBinding(SelectedItemProperty, New Binding("SelectedItem") With {.Mode = BindingMode.TwoWay})
    End Sub

  End Class

  Public Class GroupFolderComboBoxVM
    Inherits ViewModelBase

    Private _items As List(Of GroupFolder)
    ''' <summary>
    ''' All group folders, by name; read from the database on first access.
    ''' </summary>
    Public ReadOnly Property Items As List(Of GroupFolder)
      Get
        If _items Is Nothing Then
          Using store = ApplicationInfo.GetInfo.ProjektManagementDataStore
            _items = New GroupAndFolderBL(store).GetGroupFolders().OrderBy(Function(gf) gf.Name).ToList()
          End Using
        End If
        Return _items
      End Get
    End Property

    Private _selectedItem As GroupFolder
    Public Property SelectedItem As GroupFolder
      Get
        Return _selectedItem
      End Get
      Set(value As GroupFolder)
        _selectedItem = value
        RaisePropertyChanged("SelectedItem")
      End Set
    End Property

  End Class
End Namespace
