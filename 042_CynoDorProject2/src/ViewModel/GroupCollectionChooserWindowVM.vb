' Lets a user pick one of the group collections they can reach, their own or ones shared through
' their user groups, shown as a tree. RefreshGroupCollectionData loads the tree from the data
' store. It leaves out the currently open collection, and optionally the one named Standard, then
' preselects the most recently opened collection. Selecting a tree item sets
' SelectedGroupCollection and CanDeleteOrRename, and these decide whether the Delete and OK
' commands are enabled. Deleting reloads the tree, while OK only raises OkCommandExecute so the
' owner can act on the selection.
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports Caliburn.Micro

Namespace ViewModel
Public Class GroupCollectionChooserWindowVM
    Inherits SharedUI.ViewModel.ViewModelBase

#Region "Fields"
    Private _selectedTreeViewItem As SharedUI.ViewModel.TreeViewItemViewModel
#End Region

#Region "Constructor"
    ''' <summary>
    ''' The tree loads here, before a caller can set CurrentCollectionId or IsDefaultCollection, so
    ''' both filters are still Guid.Empty and False on this first load and only apply when
    ''' RefreshGroupCollectionData is called again.
    ''' </summary>
    Sub New(usr As User)
        User = usr
        RefreshGroupCollectionData()
    End Sub
#End Region

    Public Event OkCommandExecute()

    Public Property SelectedTreeViewItem As SharedUI.ViewModel.TreeViewItemViewModel
        Get
            Return Me._selectedTreeViewItem
        End Get
        Set(value As SharedUI.ViewModel.TreeViewItemViewModel)

            ' Only collection leaves count as a selection; a user-group node or Nothing clears the
            ' selected collection and turns off delete and rename.
            Dim gx = TryCast(value, GroupCollectionTreeViewItem)
            ' gruppenkollektion oder null
            If ObjectExtensions.IsNotNull(gx) Then
                SelectedGroupCollection = gx.GroupCollection
                Me._selectedTreeViewItem = value
                ' kann noch als standard ausgewählt werden
                CanDeleteOrRename = gx.CanDeleteOrRename
                RaisePropertyChanged(Function() Me.SelectedTreeViewItem)
            Else
                Me._selectedTreeViewItem = Nothing
                SelectedGroupCollection = Nothing
                CanDeleteOrRename = False
                RaisePropertyChanged(Function() Me.SelectedTreeViewItem)
            End If
            RaisePropertyChanged(Function() CanDeleteOrRename)
            ' OK depends on SelectedGroupCollection, so its enabled state must be re-evaluated
            ' after every selection change; the null check covers the command not existing yet.
            If ObjectExtensions.IsNotNull(Me.OkCommand) Then
                Me.OkCommand.Invalidate()
            End If


        End Set
    End Property
    Private Property User As User

    Private _usergroupCollectionUserData As IEnumerable(Of BaseTreeViewItem)

    Public Property UserGroupCollectionData As IEnumerable(Of BaseTreeViewItem)
        Get
            Return Me._usergroupCollectionUserData
        End Get
        Set(value As IEnumerable(Of BaseTreeViewItem))
            Me._usergroupCollectionUserData = value
            RaisePropertyChanged("UserGroupCollectionData")
        End Set
    End Property

    Private _CanDeleteorRename As Boolean

    Public Property CanDeleteOrRename As Boolean
        Get
            Return Me._CanDeleteorRename
        End Get
        Set(value As Boolean)
            Me._CanDeleteorRename = value
            RaisePropertyChanged(Function() CanDeleteOrRename)
        End Set
    End Property

    Private _GroupCollectionRootItems As ObjectModel.ObservableCollection(Of BaseTreeViewItem)

    Public Property GroupCollectionRootItems As ObjectModel.ObservableCollection(Of BaseTreeViewItem)
        Get
            Return Me._GroupCollectionRootItems
        End Get
        Set(value As ObjectModel.ObservableCollection(Of BaseTreeViewItem))
            Me._GroupCollectionRootItems = value
            RaisePropertyChanged(Function() Me.GroupCollectionRootItems)
        End Set
    End Property

    Public Sub RefreshGroupCollectionData()

        Me.GroupCollectionRootItems = New ObjectModel.ObservableCollection(Of BaseTreeViewItem)

        Dim gcItems As New List(Of GroupCollectionTreeViewItem)

        Using bl As ProjektManagementDataStoreBL = Globals.Info.ProjektManagementDataStoreBL
            ' gruppenkollektionen des benutzers hinzufügen
            Dim tmp = From gc In bl.GetGroupCollections(User, Nothing) Where gc.GroupCollectionID <> Me.CurrentCollectionId AndAlso (Not Me.IsDefaultCollection Or Not (gc.Name = "Standard"))
            ' The user's own collections, sorted by name, are the only items created with delete
            ' and rename allowed.
            Dim itemsGcUser = (From gc In tmp Order By gc.Name Select New GroupCollectionTreeViewItem With {.GroupCollection = gc, .User = Me.User, .CanDeleteOrRename = True}).ToList
            gcItems.AddRange(itemsGcUser)


            Dim gcItemsUserGroups As New List(Of GroupCollectionUserGroupTreeViewItem)

            ' For each of the user's groups, one node named after the group is built from its
            ' first collection by name. Groups with no collections left after filtering get no
            ' node. The node's children load at once so they can join gcItems as candidates for
            ' the preselection below.
            For Each ug In bl.GetUserInUserGroup(Me.User.UserID)

                Dim tmpGcUsergroup = From gc In bl.GetGroupCollections(Nothing, ug) Where gc.GroupCollectionID <> Me.CurrentCollectionId AndAlso (Not Me.IsDefaultCollection Or Not (gc.Name = "Standard"))
                Dim itemGcUserGroup = (From gc In tmpGcUsergroup Order By gc.Name Select New GroupCollectionUserGroupTreeViewItem With {.GroupCollection = gc, .User = Me.User, .UserGroup = ug, .Name = ug.Name, .CanDeleteOrRename = False, .ExcludingCollectionId = Me.CurrentCollectionId}).FirstOrDefault
                If Not itemGcUserGroup Is Nothing Then
                    gcItemsUserGroups.Add(itemGcUserGroup)
                    itemGcUserGroup.LoadChildrenIfNotLoaded()
                    gcItems.AddRange(itemGcUserGroup.Children.OfType(Of GroupCollectionTreeViewItem))
                End If

            Next

            Dim tmpItems As New ObjectModel.ObservableCollection(Of BaseTreeViewItem)
            ' The root level shows the user's own collections first, then one node per user group.
            tmpItems.AddRangeUnique((From t In itemsGcUser).Cast(Of BaseTreeViewItem))
            tmpItems.AddRangeUnique((From t In gcItemsUserGroups).Cast(Of BaseTreeViewItem))

            Me.GroupCollectionRootItems = tmpItems
            ' Picks the candidate not named standard with the latest LastOpened, e.g. A opened
            ' yesterday and B today gives B. With no candidates the default Id matches nothing,
            ' and the selection is cleared.
            Dim standardId = (From gc In gcItems Where Not gc.Name.IsEqual("standard", True) Order By gc.GroupCollection.LastOpened Descending Select gc.Id).FirstOrDefault()
            Dim su = From c In gcItems Where c.Id = standardId AndAlso Not c.Name.IsEqual("standard", True) AndAlso TypeOf c Is GroupCollectionTreeViewItem
            Dim standardCol = (From c In su Select c).FirstOrDefault
            If ObjectExtensions.IsNotNull(standardCol) Then
                Me.SelectedTreeViewItem = standardCol
                ' A collection under a user-group node is only visible once that node is expanded.
                If ObjectExtensions.IsNotNull(standardCol.Parent) Then
                    standardCol.Parent.IsExpanded = True
                End If
                Me.SelectedTreeViewItem.IsSelected = True
            Else
                Me.SelectedTreeViewItem = Nothing
            End If
        End Using

    End Sub


    ''' <summary>
    ''' Set only through SelectedTreeViewItem, so it follows the selected tree leaf.
    ''' </summary>
    Public Property SelectedGroupCollection As GroupCollection
        Private Set(value As GroupCollection)
            Me._selectedGroupCollection = value
            RaisePropertyChanged(Function() Me.SelectedGroupCollection)
        End Set
        Get
            Return Me._selectedGroupCollection
        End Get
    End Property

    Private _selectedGroupCollection As GroupCollection

    Private _loadWorkspace As Boolean = True

    Public Property LoadWorkspace As Boolean
        Get
            Return Me._loadWorkspace
        End Get
        Set(value As Boolean)
            Me._loadWorkspace = value
            RaisePropertyChanged(Function() LoadWorkspace)
        End Set
    End Property

    Private _isDefaultCollection As Boolean

    Public Property IsDefaultCollection As Boolean
        Get
            Return Me._isDefaultCollection
        End Get
        Set(value As Boolean)
            Me._isDefaultCollection = value
            RaisePropertyChanged("IsDefaultCollection")
        End Set
    End Property


    Public Property CurrentCollectionId As Guid

#Region "DELETE"

    ''' <summary>
    ''' Enabled only for a selected collection the user owns, because group-shared items carry
    ''' CanDeleteOrRename False.
    ''' </summary>
    ReadOnly Property DeleteCommand As SharedUI.Commands.ViewModelCommand(Of GroupCollectionChooserWindowVM) = New SharedUI.Commands.ViewModelCommand(Of GroupCollectionChooserWindowVM)(Me, Function() Me.SelectedGroupCollection IsNot Nothing AndAlso Me.CanDeleteOrRename, Sub() Me.ExecuteDeleteCommand())

    Private Sub ExecuteDeleteCommand()
        Dim result As MsgBoxResult

        ' Nothing is deleted unless the user answers Yes. If the delete throws, the refresh is
        ' skipped, the error goes to the global message service, and the tree stays as it was.
        result = MsgBox($"Wollen Sie die Collection ""{Me.SelectedGroupCollection.Name}"" wirklich löschen?", MsgBoxStyle.YesNo)

        If result = MsgBoxResult.Yes Then
            Try
                Using bl As ProjektManagementDataStoreBL = Globals.Info.ProjektManagementDataStoreBL
                    ' gruppenkollektion löschen
                    bl.DeleteGroupCollection(Me.SelectedGroupCollection.GroupCollectionID, True)
                End Using
                ' refresh
                Me.RefreshGroupCollectionData()
            Catch ex As Exception
                Globals.Info.Message.Show(ex)
            End Try
        End If
    End Sub

#End Region

#Region "OK"
    ''' <summary>
    ''' Enabled whenever a collection leaf is selected; the event it raises carries no arguments,
    ''' and the choice is available in SelectedGroupCollection.
    ''' </summary>
    ReadOnly Property OkCommand As SharedUI.Commands.ViewModelCommand(Of GroupCollectionChooserWindowVM) = New SharedUI.Commands.ViewModelCommand(Of GroupCollectionChooserWindowVM)(Me, Function() ObjectExtensions.IsNotNull(SelectedGroupCollection), Sub() ExecuteOkCommand())

    Private Sub ExecuteOkCommand()
        RaiseEvent OkCommandExecute()
    End Sub

#End Region

End Class
End Namespace
