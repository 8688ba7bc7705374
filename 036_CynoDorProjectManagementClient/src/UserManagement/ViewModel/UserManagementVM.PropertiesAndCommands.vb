' Exposes the bindable state and commands of the user-management view model. It covers the name,
' password and description of whichever user or user group is selected in the tree, several UI
' flags, commands built on first use, the computer names found on the network, twenty string lists
' and twenty address configurations. The Selected* properties hold no data of their own: they read
' and write through SelectedTreeViewItem and branch on whether it is a UserTreeViewItem or a
' UserGroupTreeViewItem. Each setter reports its change through RaisePropertyChanged from
' ViewModelBase so bound controls refresh. The twenty AdrConfig properties all pass through one
' private 1-based indexer, which raises the notification under the matching AdrConfig name.
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Server.ProjectManagementData
Imports CynoDor.Project.Management.Client.Controls.FileExplorer.BL
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports BaseTreeViewItem = CynoDor.Project.Management.Client.ViewModel.BaseTreeViewItem
Imports System.Windows.Threading
Imports System.Windows.Input
Imports CynoDor.Shared
Imports CynoDor.SharedUI
Imports CynoDor.Shared.Threading
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.DataCreator
Imports CynoDor.UI
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Dialogs
Imports System.Windows

Namespace UserManagement.ViewModel

    Partial Public Class UserManagementVM
        Inherits ViewModelBase
        Implements CynoDor.SharedUI.DragDrop.IDropTarget

#Region "Properties"
        ' SelectedTreeViewItem: the full property with its setter stands in UserManagementVM.DataAndSelection.vb.
        Public Property IsUsergroupSelected As Boolean
            Get
                ' Plain backing-field read; the value is set by the SelectedItemName getter as
                ' well as by direct assignment, so it reflects the kind of item last seen there.
                Return _isUsergroupSelected
            End Get
            Set(value As Boolean)
                ' Stores and notifies on every assignment, even when the value is unchanged.
                ' Because the SelectedItemName getter assigns this on each read, every read of the
                ' name with a user or group selected also raises IsUsergroupSelected.
                _isUsergroupSelected = value
                ' The literal must match the property name exactly; renaming the property without
                ' updating this string would silently stop the UI from refreshing.
                RaisePropertyChanged("IsUsergroupSelected")
            End Set
        End Property
        ''' <summary>
        ''' The getter returns the Name of the selected user or group and, as a side effect, records
        ''' in IsUsergroupSelected which kind is selected. With nothing selected, or an item of
        ''' another type, it returns Nothing and leaves IsUsergroupSelected as it was. For example,
        ''' selecting a group and reading this yields the group's Name and sets the flag to True.
        ''' </summary>
        Public Property SelectedItemName As String
            Get
                If SelectedTreeViewItem IsNot Nothing Then
                    ' The TypeOf test comes before the TryCast, so the cast below cannot yield
                    ' Nothing inside this branch.
                    If TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                        Dim user = TryCast(SelectedTreeViewItem, UserTreeViewItem)

                        ' The flag is written before the return so that bindings on
                        ' IsUsergroupSelected update whenever the name is read.
                        IsUsergroupSelected = False
                        Return user.Name
                    ElseIf TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then
                        Dim group = TryCast(SelectedTreeViewItem, UserGroupTreeViewItem)

                        IsUsergroupSelected = True
                        Return group.Name
                    End If
                End If

                ' Also reached when the selected item is neither a user nor a group, because
                ' neither branch above returns.
                Return Nothing
            End Get
            Set(value As String)

                ' Writes go straight to the selected tree item's Name. With nothing selected, the
                ' value is dropped and no notification is raised.
                If SelectedTreeViewItem IsNot Nothing Then
                    If TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                        Dim user = TryCast(SelectedTreeViewItem, UserTreeViewItem)

                        user.Name = value
                    ElseIf TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then
                        Dim group = TryCast(SelectedTreeViewItem, UserGroupTreeViewItem)

                        group.Name = value
                    End If

                    ' Raised for any non-Nothing selection, including an item that is neither user
                    ' nor group, in which case nothing was written.
                    RaisePropertyChanged("SelectedItemName")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only user items carry a password. For a group or no selection, the getter yields an
        ''' empty string instead of Nothing, so a bound password field shows blank rather than
        ''' receiving no value.
        ''' </summary>
        Public Property SelectedItemPassword As String
            Get
                Dim selectedUser = TryCast(SelectedTreeViewItem, UserTreeViewItem)
                ' TryCast returns Nothing for a group item as well as for no selection, so one
                ' check covers both cases here.
                Return If(selectedUser.IsNotNull(), selectedUser.Password, "")
            End Get
            Set(value As String)
                Dim selectedUser = TryCast(SelectedTreeViewItem, UserTreeViewItem)
                If selectedUser.IsNotNull() Then
                    selectedUser.Password = value
                End If

                ' Unlike the name and description setters, this raises even when no user is
                ' selected and the value was discarded.
                RaisePropertyChanged("SelectedItemPassword")
            End Set
        End Property

        ''' <summary>
        ''' The description lives on different objects for each kind: directly on a user item, but
        ''' on the wrapped UserGroup for a group item. A group's Name and its Description are
        ''' therefore reached through different paths.
        ''' </summary>
        Public Property SelectedItemDescription As String
            Get
                If SelectedTreeViewItem IsNot Nothing Then
                    If TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                        Dim user = TryCast(SelectedTreeViewItem, UserTreeViewItem)
                        Return user.Description
                    ElseIf TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then
                        Dim group = TryCast(SelectedTreeViewItem, UserGroupTreeViewItem)
                        ' Reads from the group's UserGroup rather than from the tree item,
                        ' matching where the setter below writes.
                        Return group.UserGroup.Description
                    End If
                End If

                ' Same fallback as SelectedItemName: Nothing when no user or group is selected.
                Return Nothing
            End Get
            Set(value As String)
                If SelectedTreeViewItem IsNot Nothing Then
                    If TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                        Dim user = TryCast(SelectedTreeViewItem, UserTreeViewItem)
                        user.Description = value
                    ElseIf TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then
                        Dim group = TryCast(SelectedTreeViewItem, UserGroupTreeViewItem)
                        ' Writes into the group's underlying UserGroup object, not into the tree
                        ' item wrapper.
                        group.UserGroup.Description = value
                    End If

                    ' Like the name setter, this is raised only when something is selected,
                    ' whether or not its type matched a branch above.
                    RaisePropertyChanged("SelectedItemDescription")
                End If
            End Set
        End Property

        Public Property PasswordBoxEnabled As Boolean
            Get
                Return _passwordBoxEnabled
            End Get
            Set(value As Boolean)
                _passwordBoxEnabled = value
                ' Raises on every assignment with no equality check, so setting the same value
                ' still refreshes bindings.
                RaisePropertyChanged("PasswordBoxEnabled")
            End Set
        End Property

        Public Property UserOptionsVisibility As Visibility
            Get
                Return _userOptionsVisibility
            End Get
            Set(value As Visibility)
                _userOptionsVisibility = value
                ' Holds a WPF Visibility value; bound elements follow it after each assignment.
                RaisePropertyChanged("UserOptionsVisibility")
            End Set
        End Property

        ''' <summary>
        ''' Stores the assigned sequence as given, without copying it. If a deferred LINQ query is
        ''' assigned, each consumer that enumerates it re-runs that query.
        ''' </summary>
        Public Property Interfaces As IEnumerable(Of String)
            Get
                Return _interfaces
            End Get
            Set(value As IEnumerable(Of String))
                _interfaces = value
                RaisePropertyChanged("Interfaces")
            End Set
        End Property

        ''' <summary>
        ''' Plain auto-property with no change notification, unlike the public properties above, and
        ''' visible only inside the class.
        ''' </summary>
        Private Property RefreshingGroupCollections As Boolean

#End Region

#Region "Commands"

        ''' <summary>
        ''' Each command is created on the first read and cached in its backing field, so every
        ''' binding and caller shares one instance. The first lambda is passed as the command's
        ''' condition and the second as its action. Here the condition is the constant True.
        ''' </summary>
        Public ReadOnly Property AddUserCommand As ICommand
            Get
                If _addUserCommand.IsNull() Then
                    _addUserCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() True, Sub() ExecuteAddUserCommand())
                End If

                Return _addUserCommand
            End Get
        End Property

        ''' <summary>
        ''' Same cache-on-first-read pattern, with a constant True condition and
        ''' ExecuteCopyUserCommand as the action.
        ''' </summary>
        Public ReadOnly Property CopyUserCommand As ICommand
            Get
                If _copyUserCommand.IsNull() Then
                    _copyUserCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() True, Sub() ExecuteCopyUserCommand())
                End If

                Return _copyUserCommand
            End Get
        End Property

        Public ReadOnly Property AddUserGroupCommand As ICommand
            Get
                If _addUserGroupCommand.IsNull() Then
                    _addUserGroupCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() True, Sub() ExecuteAddUserGroupCommand())
                End If

                Return _addUserGroupCommand
            End Get
        End Property

        Public ReadOnly Property DeleteCommand As ICommand
            Get
                If _deleteCommand.IsNull() Then
                    ' The condition is wrapped in a lambda rather than evaluated here, so
                    ' DeleteCommandVisible is called anew whenever the command consults it, not
                    ' fixed at creation time.
                    _deleteCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() DeleteCommandVisible(), Sub() ExecuteDeleteCommand())
                End If

                Return _deleteCommand
            End Get
        End Property

        Public ReadOnly Property DeleteStileCommand As ICommand
            Get
                If _deleteStileCommand.IsNull() Then
                    ' Kept apart from DeleteCommand with its own condition and action pair, so the
                    ' two can be enabled independently.
                    _deleteStileCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() DeleteStileCommandVisible(), Sub() ExecuteDeleteStileCommand())
                End If

                Return _deleteStileCommand
            End Get
        End Property

        Public ReadOnly Property AddGroupCommand As ICommand
            Get
                If _addGroupCommand.IsNull() Then
                    ' AddGroupCanExecute is wrapped the same way as the delete condition, so its
                    ' result is read at the time the command checks it.
                    _addGroupCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() AddGroupCanExecute(), Sub() ExecuteAddGroupCommand())
                End If

                Return _addGroupCommand
            End Get
        End Property

        ''' <summary>
        ''' The property name lacks the Command suffix used by the others. Its condition is
        ''' AddUserToCollections and its action is ExecuteAddToUserGroupCommand, so bindings must
        ''' use this exact name and changes must follow these pairings rather than the names.
        ''' </summary>
        Public ReadOnly Property AddUserToUserGroup As ICommand
            Get
                If _addUserToUserGroup.IsNull() Then
                    _addUserToUserGroup = New ViewModelCommand(Of UserManagementVM)(Me, Function() AddUserToCollections(), Sub() ExecuteAddToUserGroupCommand())
                End If

                Return _addUserToUserGroup
            End Get
        End Property

        Public ReadOnly Property RemoveGroupCommand As ICommand
            Get
                If _removeGroupCommand.IsNull() Then
                    ' The action calls RemoveGroup directly, with VisibleRemoveGroupCommand as the
                    ' condition.
                    _removeGroupCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() VisibleRemoveGroupCommand(), Sub() RemoveGroup())
                End If

                Return _removeGroupCommand
            End Get
        End Property

        Public ReadOnly Property DeleteGroupCollectionCommand As ICommand
            Get
                If _deleteGroupCollectionCommand.IsNull() Then
                    ' The condition is DeleteGroupCollectionCanExecute and the action is
                    ' ExecuteDeleteGroupCollectionCommand; these two names match each other.
                    _deleteGroupCollectionCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() DeleteGroupCollectionCanExecute(), Sub() ExecuteDeleteGroupCollectionCommand())
                End If

                Return _deleteGroupCollectionCommand
            End Get
        End Property

        Public ReadOnly Property ReportUserRightsCommand As ICommand
            Get
                If _reportUserRightsCommand.IsNull() Then
                    ' The condition is the constant True, so this command's condition never
                    ' depends on the selection.
                    _reportUserRightsCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() True, Sub() ExecuteReportUserRightsCommand())
                End If

                Return _reportUserRightsCommand
            End Get
        End Property

        Public ReadOnly Property RenameGroupCollectionCommand As ICommand
            Get
                If _renameGroupCollectionCommand.IsNull() Then
                    _renameGroupCollectionCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() RenameCanExecute(), Sub() ExecuteRenameGroupCollectionCommand())
                End If

                Return _renameGroupCollectionCommand
            End Get
        End Property

        Public ReadOnly Property UserCollectionCommand As ICommand
            Get
                If _userCollectionCommand.IsNull() Then
                    ' UserCollectionCommand pairs AddGroupCollectionCanExecute as its condition
                    ' with ExecuteUserCollectionCommand as its action. The names do not match, so
                    ' use this line to see which methods belong together before changing either.
                    _userCollectionCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() AddGroupCollectionCanExecute(), Sub() ExecuteUserCollectionCommand())
                End If

                Return _userCollectionCommand
            End Get
        End Property

        Public ReadOnly Property ArchiveGroupCollectionCommand As ICommand
            Get
                If _archiveGroupCollectionCommand.IsNull() Then
                    ' The action is ExecuteArchiveCollectionCommand, without Group in its name,
                    ' despite the property name.
                    _archiveGroupCollectionCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() ArchiveGroupCollectionCanExecute(), Sub() ExecuteArchiveCollectionCommand())
                End If

                Return _archiveGroupCollectionCommand
            End Get
        End Property

        Public ReadOnly Property EditAddressConfigCommand As ICommand
            Get
                If _editAddressConfigCommand.IsNull() Then
                    ' The condition is the constant True; the action is
                    ' ExecuteEditAddressConfigCommand.
                    _editAddressConfigCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() True, Sub() ExecuteEditAddressConfigCommand())
                End If

                Return _editAddressConfigCommand
            End Get
        End Property

        Public ReadOnly Property NewPasswordCommand As ICommand
            Get
                If _newPasswordCommand.IsNull() Then
                    ' The condition is the constant True, like the add, copy, report and address
                    ' commands above.
                    _newPasswordCommand = New ViewModelCommand(Of UserManagementVM)(Me, Function() True, Sub() ExecuteNewPasswordCommand())
                End If

                Return _newPasswordCommand
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Holds Nothing until InitComputerList has run. Bound controls receive Nothing until then
        ''' and are refreshed by the notification raised there, since this read-only property has no
        ''' setter to raise it.
        ''' </summary>
        Public ReadOnly Property ComputerNetworkList As IEnumerable(Of String)
            Get
                Return _computerNetworkList
            End Get
        End Property

        ''' <summary>
        ''' Builds the computer-name list only once: later calls see a non-Nothing field and return
        ''' without querying again. Select is deferred, so the projection to Name runs each time the
        ''' sequence is enumerated, not here.
        ''' </summary>
        Public Sub InitComputerList()
            If _computerNetworkList Is Nothing Then
                _computerNetworkList = NetworkHelper.GetComputersInNetwork(Nothing).Select(Function(c) c.Name)
                ' Needed because ComputerNetworkList is read-only and would otherwise never tell
                ' bindings that its value changed from Nothing.
                RaisePropertyChanged("ComputerNetworkList")
            End If
        End Sub

        ''' <summary>
        ''' The getter creates an empty list on first read, so callers never receive Nothing.
        ''' Assigning Nothing is accepted, and the next read replaces it with a fresh empty list.
        ''' Adding to or removing from the returned list raises no notification, because List(Of T)
        ''' has no change events; only assigning a new list refreshes bindings.
        ''' </summary>
        Public Property AddressValueList1 As List(Of String)
            Get
                If _addressValueList1 Is Nothing Then
                    _addressValueList1 = New List(Of String)
                End If

                Return _addressValueList1
            End Get
            Set(value As List(Of String))
                _addressValueList1 = value
                ' NameOf keeps the notification name in step with the property if it is renamed,
                ' unlike the string literals used earlier in the class.
                RaisePropertyChanged(NameOf(AddressValueList1))
            End Set
        End Property

        ''' <summary>
        ''' Same create-on-read and notify pattern as AddressValueList1, with its own backing field;
        ''' the twenty lists share no storage.
        ''' </summary>
        Public Property AddressValueList2 As List(Of String)
            Get
                If _addressValueList2 Is Nothing Then
                    _addressValueList2 = New List(Of String)
                End If

                Return _addressValueList2
            End Get
            Set(value As List(Of String))
                _addressValueList2 = value
                RaisePropertyChanged(NameOf(AddressValueList2))
            End Set
        End Property

        Public Property AddressValueList3 As List(Of String)
            Get
                If _addressValueList3 Is Nothing Then
                    _addressValueList3 = New List(Of String)
                End If

                Return _addressValueList3
            End Get
            Set(value As List(Of String))
                _addressValueList3 = value
                RaisePropertyChanged(NameOf(AddressValueList3))
            End Set
        End Property

        Public Property AddressValueList4 As List(Of String)
            Get
                If _addressValueList4 Is Nothing Then
                    _addressValueList4 = New List(Of String)
                End If

                Return _addressValueList4
            End Get
            Set(value As List(Of String))
                _addressValueList4 = value
                RaisePropertyChanged(NameOf(AddressValueList4))
            End Set
        End Property

        ''' <summary>
        ''' As with the other lists, a caller that keeps the returned reference and later assigns a
        ''' new list to this property still holds the old list.
        ''' </summary>
        Public Property AddressValueList5 As List(Of String)
            Get
                If _addressValueList5 Is Nothing Then
                    _addressValueList5 = New List(Of String)
                End If

                Return _addressValueList5
            End Get
            Set(value As List(Of String))
                _addressValueList5 = value
                RaisePropertyChanged(NameOf(AddressValueList5))
            End Set
        End Property

        Public Property AddressValueList6 As List(Of String)
            Get
                If _addressValueList6 Is Nothing Then
                    _addressValueList6 = New List(Of String)
                End If

                Return _addressValueList6
            End Get
            Set(value As List(Of String))
                _addressValueList6 = value
                RaisePropertyChanged(NameOf(AddressValueList6))
            End Set
        End Property

        Public Property AddressValueList7 As List(Of String)
            Get
                If _addressValueList7 Is Nothing Then
                    _addressValueList7 = New List(Of String)
                End If

                Return _addressValueList7
            End Get
            Set(value As List(Of String))
                _addressValueList7 = value
                RaisePropertyChanged(NameOf(AddressValueList7))
            End Set
        End Property

        Public Property AddressValueList8 As List(Of String)
            Get
                If _addressValueList8 Is Nothing Then
                    _addressValueList8 = New List(Of String)
                End If

                Return _addressValueList8
            End Get
            Set(value As List(Of String))
                _addressValueList8 = value
                RaisePropertyChanged(NameOf(AddressValueList8))
            End Set
        End Property

        ''' <summary>
        ''' Same pattern again; the number in each name is matched only by its own backing field and
        ''' NameOf.
        ''' </summary>
        Public Property AddressValueList9 As List(Of String)
            Get
                If _addressValueList9 Is Nothing Then
                    _addressValueList9 = New List(Of String)
                End If

                Return _addressValueList9
            End Get
            Set(value As List(Of String))
                _addressValueList9 = value
                RaisePropertyChanged(NameOf(AddressValueList9))
            End Set
        End Property

        Public Property AddressValueList10 As List(Of String)
            Get
                If _addressValueList10 Is Nothing Then
                    _addressValueList10 = New List(Of String)
                End If

                Return _addressValueList10
            End Get
            Set(value As List(Of String))
                _addressValueList10 = value
                RaisePropertyChanged(NameOf(AddressValueList10))
            End Set
        End Property

        Public Property AddressValueList11 As List(Of String)
            Get
                If _addressValueList11 Is Nothing Then
                    _addressValueList11 = New List(Of String)
                End If

                Return _addressValueList11
            End Get
            Set(value As List(Of String))
                _addressValueList11 = value
                RaisePropertyChanged(NameOf(AddressValueList11))
            End Set
        End Property

        Public Property AddressValueList12 As List(Of String)
            Get
                If _addressValueList12 Is Nothing Then
                    _addressValueList12 = New List(Of String)
                End If

                Return _addressValueList12
            End Get
            Set(value As List(Of String))
                _addressValueList12 = value
                RaisePropertyChanged(NameOf(AddressValueList12))
            End Set
        End Property

        ''' <summary>
        ''' Same pattern; only a full assignment notifies bindings, not changes to the list's
        ''' contents.
        ''' </summary>
        Public Property AddressValueList13 As List(Of String)
            Get
                If _addressValueList13 Is Nothing Then
                    _addressValueList13 = New List(Of String)
                End If

                Return _addressValueList13
            End Get
            Set(value As List(Of String))
                _addressValueList13 = value
                RaisePropertyChanged(NameOf(AddressValueList13))
            End Set
        End Property

        Public Property AddressValueList14 As List(Of String)
            Get
                If _addressValueList14 Is Nothing Then
                    _addressValueList14 = New List(Of String)
                End If

                Return _addressValueList14
            End Get
            Set(value As List(Of String))
                _addressValueList14 = value
                RaisePropertyChanged(NameOf(AddressValueList14))
            End Set
        End Property

        Public Property AddressValueList15 As List(Of String)
            Get
                If _addressValueList15 Is Nothing Then
                    _addressValueList15 = New List(Of String)
                End If

                Return _addressValueList15
            End Get
            Set(value As List(Of String))
                _addressValueList15 = value
                RaisePropertyChanged(NameOf(AddressValueList15))
            End Set
        End Property

        Public Property AddressValueList16 As List(Of String)
            Get
                If _addressValueList16 Is Nothing Then
                    _addressValueList16 = New List(Of String)
                End If

                Return _addressValueList16
            End Get
            Set(value As List(Of String))
                _addressValueList16 = value
                RaisePropertyChanged(NameOf(AddressValueList16))
            End Set
        End Property

        Public Property AddressValueList17 As List(Of String)
            Get
                If _addressValueList17 Is Nothing Then
                    _addressValueList17 = New List(Of String)
                End If

                Return _addressValueList17
            End Get
            Set(value As List(Of String))
                _addressValueList17 = value
                RaisePropertyChanged(NameOf(AddressValueList17))
            End Set
        End Property

        Public Property AddressValueList18 As List(Of String)
            Get
                If _addressValueList18 Is Nothing Then
                    _addressValueList18 = New List(Of String)
                End If

                Return _addressValueList18
            End Get
            Set(value As List(Of String))
                _addressValueList18 = value
                RaisePropertyChanged(NameOf(AddressValueList18))
            End Set
        End Property

        Public Property AddressValueList19 As List(Of String)
            Get
                If _addressValueList19 Is Nothing Then
                    _addressValueList19 = New List(Of String)
                End If

                Return _addressValueList19
            End Get
            Set(value As List(Of String))
                _addressValueList19 = value
                RaisePropertyChanged(NameOf(AddressValueList19))
            End Set
        End Property

        ''' <summary>
        ''' Last of the twenty lists, with the same create-on-read getter and notifying setter.
        ''' </summary>
        Public Property AddressValueList20 As List(Of String)
            Get
                If _addressValueList20 Is Nothing Then
                    _addressValueList20 = New List(Of String)
                End If

                Return _addressValueList20
            End Get
            Set(value As List(Of String))
                _addressValueList20 = value
                RaisePropertyChanged(NameOf(AddressValueList20))
            End Set
        End Property

        ''' <summary>
        ''' Maps the 1-based number used by AdrConfig1 to AdrConfig20 onto the 0-based backing
        ''' store: id 1 reads element 0, and id 20 reads element 19. All twenty public wrappers
        ''' share this single store.
        ''' </summary>
        Private Property AddressDataConfig(id As Integer) As UserAddressDataConfig
            Get
                Return _addressDataConfig(id - 1)
            End Get
            Set(value As UserAddressDataConfig)
                _addressDataConfig(id - 1) = value
                ' Builds the notification name from the number; for example, id 7 raises
                ' AdrConfig7, so the matching wrapper's binding refreshes. The wrappers below
                ' therefore raise nothing themselves.
                RaisePropertyChanged("AdrConfig" & id)
            End Set
        End Property

        ''' <summary>
        ''' Each AdrConfigN forwards to the indexer with the constant N. Changing a number here
        ''' moves both the stored slot and the notified property name, so each wrapper's name and
        ''' its constant must stay paired.
        ''' </summary>
        Public Property AdrConfig1 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(1)
            End Get
            Set(value As UserAddressDataConfig)
                ' The setter relies on the indexer to notify, and the notification goes out as
                ' AdrConfig1, the name of this property.
                Me.AddressDataConfig(1) = value
            End Set
        End Property
        Public Property AdrConfig2 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(2)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(2) = value
            End Set
        End Property
        Public Property AdrConfig3 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(3)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(3) = value
            End Set
        End Property
        Public Property AdrConfig4 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(4)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(4) = value
            End Set
        End Property
        Public Property AdrConfig5 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(5)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(5) = value
            End Set
        End Property
        Public Property AdrConfig6 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(6)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(6) = value
            End Set
        End Property
        ''' <summary>
        ''' Slot 6 of the store; the raised name AdrConfig7 comes from the constant, not from this
        ''' property's name.
        ''' </summary>
        Public Property AdrConfig7 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(7)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(7) = value
            End Set
        End Property
        Public Property AdrConfig8 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(8)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(8) = value
            End Set
        End Property
        Public Property AdrConfig9 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(9)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(9) = value
            End Set
        End Property
        ''' <summary>
        ''' From here the ids have two digits, and the raised names AdrConfig10 through AdrConfig20
        ''' still match these property names exactly.
        ''' </summary>
        Public Property AdrConfig10 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(10)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(10) = value
            End Set
        End Property
        Public Property AdrConfig11 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(11)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(11) = value
            End Set
        End Property
        Public Property AdrConfig12 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(12)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(12) = value
            End Set
        End Property
        Public Property AdrConfig13 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(13)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(13) = value
            End Set
        End Property
        Public Property AdrConfig14 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(14)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(14) = value
            End Set
        End Property
        ''' <summary>
        ''' Slot 14 of the store, notified as AdrConfig15.
        ''' </summary>
        Public Property AdrConfig15 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(15)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(15) = value
            End Set
        End Property
        Public Property AdrConfig16 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(16)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(16) = value
            End Set
        End Property
        Public Property AdrConfig17 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(17)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(17) = value
            End Set
        End Property
        Public Property AdrConfig18 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(18)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(18) = value
            End Set
        End Property
        Public Property AdrConfig19 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(19)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(19) = value
            End Set
        End Property
        ''' <summary>
        ''' Highest slot used, element 19. The backing store must hold at least twenty entries for
        ''' every wrapper to read and write.
        ''' </summary>
        Public Property AdrConfig20 As UserAddressDataConfig
            Get
                Return Me.AddressDataConfig(20)
            End Get
            Set(value As UserAddressDataConfig)
                Me.AddressDataConfig(20) = value
            End Set
        End Property
    End Class
End Namespace
