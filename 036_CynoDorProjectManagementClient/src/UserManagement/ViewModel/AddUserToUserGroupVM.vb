' View model for a dialog that adds one user to user groups. Setting SelectedUserTreeViewItem
' loads, from ProjektManagementDataStoreBL, the groups that user is not yet in, wrapped as
' UserGroupTreeViewItem and sorted by name into UserGroups. The view fills SelectedUserGroups.
' OkCommand is enabled only while that list is non-empty; it adds the user to the chosen groups in
' one data store call and then raises CloseWindow. Errors in loading or saving are shown through
' Message.Show rather than rethrown.
Imports System.Windows.Input
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel

Namespace UserManagement.ViewModel
    Public Class AddUserToUserGroupVM
        Inherits ViewModelBase

#Region "Events"

        ''' <summary>
        ''' Raised by ExecuteOkCommand after the add attempt, even when that attempt failed and
        ''' showed an error.
        ''' </summary>
        Public Event CloseWindow()

#End Region ' Events

#Region "Properties"

        Private _selectedUserTreeViewItem As UserTreeViewItem
        Public Property SelectedUserTreeViewItem() As UserTreeViewItem
            Get
                Return _selectedUserTreeViewItem
            End Get
            Set(ByVal value As UserTreeViewItem)
                _selectedUserTreeViewItem = value

                ' Refreshing before the notification means bindings see groups that already match
                ' the new user. Setting Nothing skips the reload, so the old group list stays.
                RefreshUserGroups()
                RaisePropertyChanged("SelectedUserTreeViewItem")
            End Set
        End Property

        Private _selectedUserGroup As List(Of UserGroup)
        Public Property SelectedUserGroups() As List(Of UserGroup)
            Get
                ' Created lazily so the getter, and OkCommand's Count check, never see Nothing,
                ' even after the setter is given Nothing.
                If _selectedUserGroup Is Nothing Then _selectedUserGroup = New List(Of UserGroup)()
                Return _selectedUserGroup
            End Get
            Set(ByVal value As List(Of UserGroup))
                _selectedUserGroup = value
                RaisePropertyChanged("SelectedUserGroups")
            End Set
        End Property

        Private _userGroups As IEnumerable(Of UserGroupTreeViewItem)
        Public Property UserGroups() As IEnumerable(Of UserGroupTreeViewItem)
            Get
                Return _userGroups
            End Get
            Set(ByVal value As IEnumerable(Of UserGroupTreeViewItem))
                _userGroups = value
                RaisePropertyChanged("UserGroups")
            End Set
        End Property

#End Region ' Properties

#Region "Commands"

        Private _okCommand As ICommand
        Public ReadOnly Property OkCommand() As ICommand
            Get
                If _okCommand Is Nothing Then
                    ' CanExecute is true only when at least one group is selected.
                    _okCommand = New ViewModelCommand(Of AddUserToUserGroupVM)(Me, Function(Avm As AddUserToUserGroupVM) SelectedUserGroups.Count() > 0,
                                    Sub(Avm As AddUserToUserGroupVM)
                                        ExecuteOkCommand()
                                    End Sub)
                End If

                Return _okCommand
            End Get
        End Property

        Private Sub ExecuteOkCommand()
            AddUserToSelectedGroups()
            RaiseEvent CloseWindow()
        End Sub

#End Region ' Commands

#Region "Methoden"
        Private Sub RefreshUserGroups()
            Try
                If SelectedUserTreeViewItem IsNot Nothing Then
                    ' The data store object is disposed when this block ends.
                    Using projektBL As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                        Dim usrgrps = projektBL.GetUserGroupsExcludeUser(SelectedUserTreeViewItem.User.UserID)
                        Dim grps As List(Of UserGroupTreeViewItem) = New List(Of UserGroupTreeViewItem)()
                        For Each g In usrgrps
                            Dim uti As New UserGroupTreeViewItem(g)

                            grps.Add(uti)
                        Next

                        ' ToList gives the view a fixed, name-sorted list rather than a deferred
                        ' query.
                        UserGroups = grps.OrderBy(Function(u) u.Name).ToList()

                    End Using
                End If
            Catch ex As Exception
                ' On failure UserGroups keeps its previous contents.
                Message.Show(ex)
            End Try
        End Sub


        Private Sub AddUserToSelectedGroups()
            Try
                If SelectedUserGroups IsNot Nothing AndAlso SelectedUserGroups.Count > 0 Then
                    Using projektBL As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                        ' Expects SelectedUserTreeViewItem to be set. If it is Nothing, the
                        ' resulting exception is caught and shown below.
                        projektBL.AddUserToUserGroups(SelectedUserTreeViewItem.User, SelectedUserGroups)
                    End Using
                End If
            Catch ex As Exception
                ' Swallowing the exception lets ExecuteOkCommand go on to raise CloseWindow.
                Message.Show(ex)
            End Try

        End Sub

#End Region
    End Class
End Namespace
