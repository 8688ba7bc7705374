' Wraps one group-folder tree item for a folder control, forwarding its renames as NameChanged and
' making sure the folder's groups are loaded when a new item is assigned. Assigning GroupFolderVM
' moves the PropertyChanged subscription from the old item to the new one, so only the current
' item's renames reach listeners.
Imports CynoDor.Project.Management.Client.GroupManagement.Extensions
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.ViewModel

Namespace GroupManagement.ViewModel
    Partial Public Class GroupFolderControlVM
        Inherits ViewModelBase

        Public Event NameChanged(ByRef item As GroupFolderTreeViewItem)

        Private _groupFolderVM As GroupFolderTreeViewItem
        Public Property GroupFolderVM() As GroupFolderTreeViewItem
            Get
                Return _groupFolderVM
            End Get
            Set(ByVal value As GroupFolderTreeViewItem)
                ' Reference comparison: reassigning the same item does nothing, so no duplicate
                ' handler is attached and no reload happens.
                If _groupFolderVM IsNot value Then
                    If _groupFolderVM.IsNotNull Then
                        ' Detaching first keeps a replaced item from still raising NameChanged
                        ' through this control.
                        RemoveHandler _groupFolderVM.PropertyChanged, AddressOf GroupFolder_PropertyChanged
                    End If
                    _groupFolderVM = value
                    AddHandler _groupFolderVM.PropertyChanged, AddressOf GroupFolder_PropertyChanged
                    ' When Groups is not loaded, the folder is fetched again with its children and
                    ' swapped onto the item before the change notification, so listeners see the
                    ' loaded groups.
                    If Not _groupFolderVM.GroupFolder.Groups.IsLoaded Then
                        Using HELP = New GroupTreeHelper(ApplicationInfo.GetInfo.ProjektManagementDataStore)
                            Dim groupfolderWithChildren As ManagementData.GroupFolder = HELP.GetGroupFolder(_groupFolderVM)
                            _groupFolderVM.GroupFolder = groupfolderWithChildren
                        End Using
                    End If
                    RaisePropertyChanged(Function() GroupFolderVM)
                End If
            End Set
        End Property

        Public Property IsReadonlyControl As Boolean
        Public Property ViewIsLoaded As Boolean

        Public ReadOnly Property TabManagerVisible As Boolean
            Get
                ' The tab manager is shown for every application alias except this one.
                Return Not Globals.AppInfo.AppAlias.IsEqual("quavovo", True)
            End Get
        End Property

        Private Sub GroupFolder_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            ' Only Name changes are forwarded; other property changes are ignored.
            If e.PropertyName = "Name" Then
                RaiseEvent NameChanged(TryCast(sender, GroupFolderTreeViewItem))
            End If
        End Sub
    End Class
End Namespace
