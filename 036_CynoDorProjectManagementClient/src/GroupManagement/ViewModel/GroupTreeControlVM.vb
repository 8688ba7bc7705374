Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports BaseTreeViewItem = CynoDor.Project.Management.Client.ViewModel.BaseTreeViewItem

Namespace GroupManagement.ViewModel
  ''' <summary>
  ''' View model of the group tree of the group management: the root folders and groups (or, for
  ''' the group info window, only the groups in ManagementInfoGroups with their folders), the
  ''' selected node, the name search (Filter, F3 = next hit) and deleting the selected node.
  ''' </summary>
  Public Class GroupTreeControlVM
    Inherits ViewModelBase

    Public Property Owner As GroupTreeControl
    Public Property IsReadonlyControl As Boolean
    Public Property PreventSelectedChanged As Boolean

    ''' <summary>
    ''' When filled, only these groups are shown.
    ''' </summary>
    Public ReadOnly Property ManagementInfoGroups As New List(Of Group)

    Private _items As ObservableCollection(Of BaseGroupTreeViewItem)
    Public ReadOnly Property Items As ObservableCollection(Of BaseGroupTreeViewItem)
      Get
        If _items Is Nothing Then _items = LoadItems()
        Return _items
      End Get
    End Property

    Private Function LoadItems() As ObservableCollection(Of BaseGroupTreeViewItem)
      Using helper As New GroupTreeHelper(ApplicationInfo.GetInfo.ProjektManagementDataStore)
        If ManagementInfoGroups.Count = 0 Then Return helper.GetRootItems(True)
        Dim needed As List(Of BaseGroupTreeViewItem) = Nothing
        Return New ObservableCollection(Of BaseGroupTreeViewItem)(helper.GetRootItemsOf(ManagementInfoGroups, needed, True, False))
      End Using
    End Function

    Public Sub Refresh()
      _items = LoadItems()
      RaisePropertyChanged("Items")
    End Sub

    Private _selectedMainItem As BaseTreeViewItem
    Public Property SelectedMainItem As BaseTreeViewItem
      Get
        Return _selectedMainItem
      End Get
      Set(value As BaseTreeViewItem)
        If Object.Equals(_selectedMainItem, value) Then Return
        _selectedMainItem = value
        RaisePropertyChanged("SelectedMainItem")
      End Set
    End Property

#Region "Search"
    Public Property IsVisibleFilter As Boolean = True

    Private _filter As String = String.Empty
    Public Property Filter As String
      Get
        Return _filter
      End Get
      Set(value As String)
        _filter = If(value, String.Empty)
        _hits = Nothing
        RaisePropertyChanged("Filter")
      End Set
    End Property

    Private _hits As List(Of BaseTreeViewItem)
    Private _hitIndex As Integer

    Public ReadOnly Property FindNextCommand As ICommand
      Get
        Return New ViewModelCommand(Of GroupTreeControlVM)(Me, Function() Filter.IsNotEmpty, Sub() FindNext())
      End Get
    End Property

    ''' <summary>
    ''' Selects the next folder, group or table whose name contains Filter (from the start again
    ''' after the last one).
    ''' </summary>
    Public Sub FindNext()
      If Filter.IsEmpty Then Return
      If _hits Is Nothing Then
        Using helper As New GroupTreeHelper(ApplicationInfo.GetInfo.ProjektManagementDataStore)
          _hits = helper.GetSearchItems(Filter)
        End Using
        _hitIndex = -1
      End If
      If _hits.Count = 0 Then Return
      _hitIndex = (_hitIndex + 1) Mod _hits.Count
      Dim hit = _hits(_hitIndex)
      Dim parent = hit.Parent
      While parent IsNot Nothing
        parent.IsExpanded = True
        parent = parent.Parent
      End While
      hit.IsSelected = True
      SelectedMainItem = hit
    End Sub

    ''' <summary>
    ''' A renamed node may no longer (or now) match the filter: the hits are searched again.
    ''' </summary>
    Public Sub CheckForFilterResult(ByRef item As GroupTreeViewItem)
      _hits = Nothing
    End Sub

    Public Sub CheckForFilterResult(ByRef item As GroupFolderTreeViewItem)
      _hits = Nothing
    End Sub

    Public Sub CheckForFilterResult(ByRef item As TableTreeViewItem)
      _hits = Nothing
    End Sub
#End Region

    ''' <summary>
    ''' Deletes the selected folder (its children move up), group (with its tables) or table
    ''' after asking, and reloads the tree.
    ''' </summary>
    Public Sub DeleteExecute()
      If IsReadonlyControl OrElse SelectedMainItem Is Nothing Then Return
      If [Shared].Helper.MessageBoxYesNo($"Möchten Sie {SelectedMainItem.ShowName.Highlight} löschen?", title:=Nothing, CynoDor.SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) <> MessageBoxResult.Yes Then Return
      Using store = ApplicationInfo.GetInfo.ProjektManagementDataStore
        Dim bl As New GroupAndFolderBL(store)
        If TypeOf SelectedMainItem Is GroupFolderTreeViewItem Then
          bl.DeleteGroupFolderAndMoveChildren(SelectedMainItem.Id)
        ElseIf TypeOf SelectedMainItem Is GroupTreeViewItem Then
          bl.DeleteGroup(bl.GetGroup(SelectedMainItem.Id))
        ElseIf TypeOf SelectedMainItem Is TableTreeViewItem Then
          Call New ProjektManagementDataStoreBL(store).DeleteTable(SelectedMainItem.Id, False)
        End If
        store.SaveChanges()
      End Using
      SelectedMainItem = Nothing
      Refresh()
    End Sub

  End Class
End Namespace
