' Serves as the invisible root of a group tree used during import. It lazily loads the top-level
' group items from the project management data store and exposes them as MainItems. After an
' import, RefreshRootitemsAfterImport re-reads each root item's order from the store and puts a
' fresh item for the imported group at its order position. DragOver and Drop only raise events,
' and Drop first works out whether the drop lands at or before the target's position among its
' siblings.
Imports System.Collections.ObjectModel
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.SharedUI.ViewModel
Imports BaseTreeViewItem = CynoDor.Project.Management.Client.ViewModel.BaseTreeViewItem

Namespace ImExport.ViewModel
    Public Class GroupTreeControlVM
        Inherits BaseTreeViewItem
        Implements IDropTarget
        Public Event DoDragOver(ByVal dropInfo As IDropInfo)
        Public Event DoDrop(ByVal dropInfo As DragAndDropInfo)

        Public Sub New()
        End Sub


        Public Sub RefreshRootitemsAfterImport(ByVal groupToRefresh As Project.ManagementData.Group)
            ' Found before the loop so the stale item can be removed once the orders are
            ' refreshed; it is Nothing if the group is not shown yet.
            Dim groupViewItem As BaseGroupTreeViewItem = MainItems.Where(Function(ri) ri.Id = groupToRefresh.GroupID).FirstOrDefault()

            Using groupAndFolderBL As New Project.Management.Shared.GroupAndFolderBL(ApplicationInfo.GetInfo().ProjektManagementDataStore)
                For Each item In MainItems
                    If item.IsNotNull Then
                        Dim group As Project.ManagementData.Group = groupAndFolderBL.GetGroup(item.Id)

                        ' The imported group itself, and any item without a group record, fall
                        ' through to the folder lookup; if no folder exists either, the item keeps
                        ' its current order.
                        If group.IsNotNull AndAlso group.GroupID <> groupToRefresh.GroupID Then
                            item.Order = group.Order
                        Else
                            Dim groupFolder = groupAndFolderBL.GetGroupFolder(item.Id)
                            If groupFolder.IsNotNull Then
                                item.Order = groupFolder.Order
                            End If
                        End If

                    End If
                Next

                If groupViewItem.IsNotNull Then
                    MainItems.Remove(groupViewItem)
                End If
                Dim refreshedGroup = New GroupTreeViewItem() With {.Group = groupToRefresh}
                ' Order serves as the list position; for example, with 3 items and order 5, the
                ' group is appended and both orders become 4, the new count.
                If refreshedGroup.Order >= MainItems.Count Then
                    MainItems.Add(refreshedGroup)

                    Dim gr = groupAndFolderBL.GetGroup(refreshedGroup.Id)
                    gr.Order = MainItems.Count
                    refreshedGroup.Order = MainItems.Count
                Else
                    ' A negative Order would make Insert throw ArgumentOutOfRangeException.
                    MainItems.Insert(refreshedGroup.Order, refreshedGroup)
                End If
            End Using
        End Sub


        Private _mainItems As ObservableCollection(Of BaseGroupTreeViewItem)
        Public ReadOnly Property MainItems As ObservableCollection(Of BaseGroupTreeViewItem)
            Get
                ' Built only on first access; later reads return the same cached collection, so
                ' the Add and Remove calls in the refresh change the collection the view holds.
                If _mainItems.IsNull Then
                    _mainItems = GetRootItems()
                End If
                Return _mainItems
            End Get
        End Property

        Public Property IsReadonlyControl As Boolean


        Public Property PreventSelectedChanged As Boolean = False

        Private Function GetRootItems() As ObservableCollection(Of BaseGroupTreeViewItem)
            ' The helper is disposed as soon as the root items are returned.
            Using groupTreeHelper As New Project.Management.Client.GroupManagement.ViewModel.GroupTreeHelper(ApplicationInfo.GetInfo().ProjektManagementDataStore)
                Return groupTreeHelper.GetRootItems(True)
            End Using
        End Function


        Public Sub DragOver(dropInfo As IDropInfo) Implements IDropTarget.DragOver
            RaiseEvent DoDragOver(dropInfo)
        End Sub

        Public Sub Drop(dropInfo As IDropInfo) Implements IDropTarget.Drop
            Dim targetViewItem = TryCast(dropInfo.TargetItem, GroupTreeViewItem)
            ' Stays False when the target is not a GroupTreeViewItem.
            Dim insertBeforeTarget As Boolean

            If targetViewItem.IsNotNull Then
                If targetViewItem.Parent.IsNull Then
                    ' Root-level targets have no parent, so their position comes from MainItems.
                    ' For example, a target at index 2 with insert index 2 counts as before, and
                    ' insert index 3 counts as after.
                    insertBeforeTarget = dropInfo.InsertIndex <= MainItems.IndexOf(targetViewItem)
                Else
                    insertBeforeTarget = dropInfo.InsertIndex <= targetViewItem.Parent.Children.IndexOf(targetViewItem)
                End If
            End If


            RaiseEvent DoDrop(New DragAndDropInfo(dropInfo, insertBeforeTarget))
        End Sub

        Public Overrides Property Order As Integer = 0

        Public Overrides ReadOnly Property Hierarchy As Integer = 0

        Public Overrides Property Name As String = "Root"

        Public Overrides Property AliasName As String = String.Empty

        ''' <summary>
        ''' Nothing here yields Guid.Empty, because the root stands for no stored group.
        ''' </summary>
        Public Overrides ReadOnly Property Id As Guid
            Get
                Return Nothing
            End Get
        End Property


        ''' <summary>
        ''' The root does not renumber its children.
        ''' </summary>
        Public Overrides Sub UpdateChildrenOrder(Optional firstOrder As Integer = 1)
        End Sub

        Public Overrides Function CanChildMoveUp(item As BaseTreeViewItem) As Boolean
            Return False
        End Function
    End Class
End Namespace
