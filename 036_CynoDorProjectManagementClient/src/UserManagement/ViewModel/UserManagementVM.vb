' Presents users and user groups as a tree for the user management view, with commands, address
' configuration slots and group collections held alongside. The constructor fills the tree data,
' interfaces and group collections in that order. The tree built for letter navigation is loaded
' from the management data store. The visibility helpers decide from the current selections which
' commands apply. CheckNode serves both keyboard letter search and filtering.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows.Input
Imports System.Windows.Data

Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel
Imports BaseTreeViewItem = CynoDor.Project.Management.Client.ViewModel.BaseTreeViewItem
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.Extensions
Imports CynoDor.Project.ManagementData.ManagementDataExtensions
Imports System.Data.Entity.Core.Objects

Imports CynoDor.SharedUI.Contracts
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Windows
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Shared
Imports CynoDor.UpdateBase.Lib
Imports System.Data.Entity.Validation

Namespace UserManagement.ViewModel

    Partial Public Class UserManagementVM
        Inherits ViewModelBase
        Implements IDropTarget

#Region "member variables"

        ''' <summary>
        ''' Created lazily by the LetterNavigator getter, which also rebuilds UserData as a side
        ''' effect the first time it is read.
        ''' </summary>
        Private _LetterNavigator As TreeViewLetterSearchNavigator(Of TreeViewItemViewModel)
        Private _viewIsLoaded As Boolean
        Private _userDataView As CollectionView
        Private _userData As ObservableCollection(Of TreeViewItemViewModel)
        Private _usergroupCollectionUserData As IEnumerable(Of BaseTreeViewItem)
        ''' <summary>
        ''' Dim at class level is Private, so this behaves like the other private fields.
        ''' </summary>
        Dim _selectedTreeViewItem As BaseTreeViewItem
        Private _selectedUser As UserTreeViewItem
        Private _userGroupAuthorizationData As IEnumerable(Of BaseGroupTreeViewItem)
        Private _selectedGroupAuthorizationItem As GroupTreeViewItem
        Private _selectedGroupCollectionItem As GroupCollectionTreeViewItem
        Private _isUsergroupSelected As Boolean
        Private _passwordBoxEnabled As Boolean
        Private _userOptionsVisibility As Visibility
        Private _interfaces As IEnumerable(Of String)

        'Commands
        Private _addUserCommand As ICommand
        Private _copyUserCommand As ICommand
        Private _addUserGroupCommand As ICommand
        Private _deleteCommand As ICommand
        Private _deleteStileCommand As ICommand
        Private _addGroupCommand As ICommand
        Private _addUserToUserGroup As ICommand
        Private _removeGroupCommand As ICommand
        Private _deleteGroupCollectionCommand As ICommand
        Private _reportUserRightsCommand As ICommand
        Private _renameGroupCollectionCommand As ICommand
        Private _userCollectionCommand As ICommand
        Private _archiveGroupCollectionCommand As ICommand
        Private _editAddressConfigCommand As ICommand
        Private _newPasswordCommand As ICommand

        'Address Configuration 
        Private _computerNetworkList As IEnumerable(Of String)
        Private _addressValueList1 As List(Of String)
        Private _addressValueList2 As List(Of String)
        Private _addressValueList3 As List(Of String)
        Private _addressValueList4 As List(Of String)
        Private _addressValueList5 As List(Of String)
        Private _addressValueList6 As List(Of String)
        Private _addressValueList7 As List(Of String)
        Private _addressValueList8 As List(Of String)
        Private _addressValueList9 As List(Of String)
        Private _addressValueList10 As List(Of String)
        Private _addressValueList11 As List(Of String)
        Private _addressValueList12 As List(Of String)
        Private _addressValueList13 As List(Of String)
        Private _addressValueList14 As List(Of String)
        Private _addressValueList15 As List(Of String)
        Private _addressValueList16 As List(Of String)
        Private _addressValueList17 As List(Of String)
        Private _addressValueList18 As List(Of String)
        Private _addressValueList19 As List(Of String)
        Private _addressValueList20 As List(Of String)

        ''' <summary>
        ''' Twenty slots, indexes 0 through 19; ReadOnly fixes the array reference only, and its
        ''' elements can still be replaced.
        ''' </summary>
        Private ReadOnly _addressDataConfig(19) As ManagementData.UserAddressDataConfig

        Private _groupCollection As List(Of GroupCollectionVM)
        Private _GroupCollectionViews As ListCollectionView
        Private _SelectedGroupCollection As GroupCollectionVM

#End Region

        'constructor

        Public Sub New()

            ' Delegates to the two-argument overload with no user and no group.
            RefreshUserData()
            RefreshInterfaces()
            RefreshGroupCollections()

        End Sub

#Region "properties"

        Public ReadOnly Property LetterNavigator As TreeViewLetterSearchNavigator(Of TreeViewItemViewModel)
            Get
                ' Built only once; later reads return the cached navigator without touching the
                ' data store again.
                If _LetterNavigator Is Nothing Then
                    _LetterNavigator = New TreeViewLetterSearchNavigator(Of TreeViewItemViewModel)
                    ' Clears the tree before reloading, so bindings see an empty list until the
                    ' new collection is assigned below.
                    Me.UserData = Nothing

                    ' Everything the tree needs is loaded inside this block, including the
                    ' navigation collections, before the store is disposed.
                    Using reps = ApplicationInfo.GetInfo.ProjektManagementDataStore

                        Dim allUser = (From u In reps.User
                                       Select u Order By u.Name).ToList()


                        ' The group named "Jeder" is left out of the tree; the rest are sorted by
                        ' name and wrapped in UserGroupTreeViewItem instances.
                        Dim allGroups = (From g In reps.UserGroup
                                         Where Not g.Name = "Jeder"
                                         Order By g.Name
                                         Select g).ToList().Select(Function(g) New UserGroupTreeViewItem() With {.UserGroup = g})
                        Dim userGroupVMs As New ObservableCollection(Of TreeViewItemViewModel)

                        For Each grp In allGroups
                            Dim groupId = grp.UserGroup.UserGroupID
                            ' Runs one query per group, joining users to UserUserGroup rows for
                            ' that group ID, so group members also come out sorted by name.
                            Dim usersInGroup = (From u In reps.User
                                                Join uug In (From ug In reps.UserUserGroup
                                                             Where ug.UserGroup.UserGroupID = groupId)
                                                On u Equals uug.User
                                                Order By u.Name
                                                Select u).ToList()

                            grp.DbUsers = usersInGroup
                            ' Loads the group's membership collection and each membership's user
                            ' reference while the store is still open; afterwards the data is read
                            ' from already loaded entities.
                            If Not grp.UserGroup.UserUserGroup.IsLoaded Then
                                grp.UserGroup.UserUserGroup.Load()
                                For Each uug As UserUserGroup In grp.UserGroup.UserUserGroup
                                    uug.UserReference.LazyLoad()
                                Next

                            End If
                            userGroupVMs.Add(grp)
                        Next

                        ' Users come after all groups at the root. Every user is added, including
                        ' group members, and AddRangeUnique decides which duplicates are skipped.
                        userGroupVMs.AddRangeUnique((From u In allUser Select New UserTreeViewItem() With {.User = u}))
                        Me.UserData = userGroupVMs
                    End Using

                    _LetterNavigator.TreeViewItems = Me.UserData
                    ' Letter search only considers nodes that are currently visible, so users
                    ' inside collapsed groups are not reached.
                    _LetterNavigator.Strategy = ScanStrategy.ScanOnlyVisibleItems
                    _LetterNavigator.ItemStartsWithFunction = AddressOf Me.CheckNode
                End If

                Return _LetterNavigator
            End Get
        End Property

        Public ReadOnly Property CanClose As Boolean
            Get
                ' Closing is allowed only if the selected item saves without error. On an
                ' exception, the message is shown and False keeps the view open.
                Try
                    If SelectedTreeViewItem IsNot Nothing Then SelectedTreeViewItem.Save()
                    Return True
                Catch ex As Exception
                    Fehler.Message.Show(ex)
                    Return False
                End Try

            End Get
        End Property

        ''' <summary>
        ''' With no selection, this returns False. The groups "Administratoren" and "Jeder" return
        ''' False. Any other group, and every user item, returns True.
        ''' </summary>
        Private Function DeleteCommandVisible() As Boolean
            If SelectedTreeViewItem Is Nothing Then
                Return False
            End If
            Dim usergroup As UserGroupTreeViewItem = TryCast(SelectedTreeViewItem, UserGroupTreeViewItem)
            If Not usergroup Is Nothing Then
                ' Matching is by exact name, so a group called "Jeder " with a trailing space
                ' would still count as deletable.
                Select Case usergroup.UserGroup.Name
                    Case "Administratoren"
                        Return False
                    Case "Jeder"
                        Return False
                End Select
            End If
            Return True
        End Function

        Private Function DeleteStileCommandVisible() As Boolean
            ' True only when a user, not a group, is selected in the main tree.
            Return TypeOf SelectedTreeViewItem Is UserTreeViewItem
        End Function

        ''' <summary>
        ''' Hidden when there is no authorization item or it has no Group. It is also hidden when
        ''' the item is a GroupUserGroupRightsTreeViewItem or GroupUserGroupRightsTreeViewItems
        ''' while a user is selected, so rights inherited through user groups cannot be removed from
        ''' a single user.
        ''' </summary>
        Private Function VisibleRemoveGroupCommand() As Boolean
            If SelectedGroupAuthorizationItem Is Nothing OrElse SelectedGroupAuthorizationItem.Group Is Nothing Then
                Return False
            ElseIf TypeOf SelectedGroupAuthorizationItem Is GroupUserGroupRightsTreeViewItem AndAlso TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                Return False
            ElseIf TypeOf SelectedGroupAuthorizationItem Is GroupUserGroupRightsTreeViewItems AndAlso TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Nodes that are not BaseTreeViewItem never match. Otherwise, the Name is tested with
        ''' StartsWithIC, for example "Meier" against "M".
        ''' </summary>
        Private Function CheckNode(ByVal node As ITreeViewNode, ByVal letter As String) As Boolean
            Dim vm As BaseTreeViewItem = TryCast(node, BaseTreeViewItem)
            If vm IsNot Nothing Then
                If vm.Name.StartsWithIC(letter) Then
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Exposes the same predicate as letter search, so filtering and key navigation agree on
        ''' what matches.
        ''' </summary>
        Public ReadOnly Property ItemCompliesFilterFunction As TreeViewItemCheckerHandler
            Get
                Return AddressOf Me.CheckNode
            End Get
        End Property

#End Region 'properties

#Region "methods"

        ''' <summary>
        ''' The first key press reads LetterNavigator and so triggers the full tree load if it has
        ''' not happened yet.
        ''' </summary>
        Public Sub FindByLetter(ByVal keyPressed As Key)
            Me.LetterNavigator.FindByLetter(keyPressed)
        End Sub


#Region "user data"

        Private Sub RefreshUserData()
            RefreshUserData(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Refreshes the tree around an element. Nothing means a full refresh. A user item passes
        ''' its user, plus its parent group when it sits under one. A group item passes only its
        ''' group. Any other item type does nothing.
        ''' </summary>
        Private Sub RefreshUserData(ByVal elm As TreeViewItemViewModel)
            If elm.IsNull() Then
                RefreshUserData()
            Else
                If TypeOf elm Is UserTreeViewItem Then
                    If TypeOf elm.Parent Is UserGroupTreeViewItem Then
                        RefreshUserData(DirectCast(elm, UserTreeViewItem).User, DirectCast(elm.Parent, UserGroupTreeViewItem).UserGroup)
                    Else
                        RefreshUserData(DirectCast(elm, UserTreeViewItem).User, Nothing)
                    End If
                ElseIf TypeOf elm Is UserGroupTreeViewItem Then
                    RefreshUserData(Nothing, DirectCast(elm, UserGroupTreeViewItem).UserGroup)
                End If
            End If
        End Sub

#End Region


#End Region 'methods



    End Class

End Namespace
