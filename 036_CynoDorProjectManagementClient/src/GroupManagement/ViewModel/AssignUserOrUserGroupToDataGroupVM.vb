' Builds a two-list assignment dialog for one data group: the source list holds users and user
' groups taken from the inverse-group queries, and the target list holds the users and user groups
' already linked to the group. The constructor stores the group and fills both lists. The
' overridden move methods insert or delete a link row, and the base class drives refreshes
' afterwards. Each refresh opens its own data store context and loads navigation references while
' that context is still in the `Using` block.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.Windows.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Localisation


Namespace GroupManagement.ViewModel
Public Class AssignUserOrUserGroupToDataGroupVM
    Inherits AssignmentWindowVM

#Region "Properties"

    ''' <summary>
    ''' Set only from a `GroupTreeViewItem`. Every refresh and move reads `GroupID` from it.
    ''' </summary>
    Private Property Group As Group

#End Region


#Region "Constructors and Destructors"

    Public Sub New(tvi As BaseTreeViewItem)
        Dim groupItem = TryCast(tvi, GroupTreeViewItem)
        ' If the passed item is not a `GroupTreeViewItem`, the constructor returns before loading,
        ' so `Group` stays unset and neither list is filled.
        If groupItem.IsNull Then Return

        Me.Group = groupItem.Group

        Me.TitleText = "Berechtigungen verwalten"
        Me.Icon = "/CynoDor.Management;component/Images/key.png"
        Me.DescriptionText = "Bitte wählen Sie die Benutzer und die Benutzergruppen aus, die Sie hinzufügen möchten."

        Me.SourceHeaderText = "Benutzer / Benutzergruppen"
        Me.TargetHeaderText = "Berechtigungen"

        ' `Nothing` means no item is reselected after the initial load.
        Me.RefreshSourceData(Nothing)
        Me.RefreshTargetData(Nothing)

    End Sub

#End Region

#Region "Private Methods"

    Protected Overrides Sub RefreshSourceData(itemToSelect As BaseTreeViewItem)
        Using context = ApplicationInfo.GetInfo.ProjektManagementDataStore

            Dim userGroupUserGroups = context.GetInverseGroupUserGroups(Group.GroupID).ToList()
            For Each userGroup In userGroupUserGroups
                ' Member links and their users are loaded here, before the context is disposed at
                ' `End Using`.
                userGroup.UserUserGroup.LazyLoad
                For Each userUserGroup In userGroup.UserUserGroup
                    userUserGroup.UserReference.LazyLoad
                Next
            Next

            ' User groups are sorted by name and wrapped in new tree items, so each refresh
            ' produces fresh item objects.
            Dim userGroupTreeViewItems = userGroupUserGroups.OrderBy(Function(ug) ug.Name).Select(Function(ug) New UserGroupTreeViewItem With {
                                                                      .UserGroup = ug
                                                                                      }).ToList

            Dim userTreeViewItems = context.GetInverseGroupUsers(Group.GroupID).OrderBy(Function(u) u.Name).Select(Function(u) New UserTreeViewItem With {
                                                            .User = u
                                                                                }).ToList

            Dim newSourceData = New ObservableCollection(Of BaseTreeViewItem)()
            ' User groups are added before users, so they appear first in the list.
            newSourceData.AddRangeUnique(userGroupTreeViewItems)
            newSourceData.AddRangeUnique(userTreeViewItems)

            Me.SourceData = newSourceData

            ' The new items are different objects from `itemToSelect`, so the match is made by
            ' `Id` and the selection flag is set on the fresh item.
            If itemToSelect.IsNotNull Then
                Dim retVal = Me.SourceData.Where(Function(g) g.Id = itemToSelect.Id).Select(Function(g) g).FirstOrDefault
                If retVal.IsNotNull Then retVal.IsSelected = True
            End If

        End Using
    End Sub

    Protected Overrides Sub RefreshTargetData(itemToSelect As BaseTreeViewItem)
        Using context = ApplicationInfo.GetInfo.ProjektManagementDataStore
            'Benutzer und Gruppen einer DatenGruppe
            Dim groupUserGroups = context.GroupUserGroup.ToList
            For Each gug In groupUserGroups
                ' The group, user group, member users and their application data are loaded while
                ' the context is open, since the filtering and tree items read them afterwards.
                gug.GroupReference.LazyLoad
                gug.UserGroupReference.LazyLoad
                gug.UserGroup.UserUserGroup.LazyLoad
                For Each uug In gug.UserGroup.UserUserGroup
                    uug.UserReference.LazyLoad
                    uug.User.UserAppData.LazyLoad
                    For Each uad In uug.User.UserAppData
                        uad.CynoDorApplicationReference.LazyLoad
                    Next
                Next
            Next

            Dim userGroups = groupUserGroups.Where(Function(gug) gug.Group.GroupID = Group.GroupID).OrderBy(Function(gug) gug.UserGroup.Name).Select(Function(gug) New UserGroupTreeViewItem With {
                                               .UserGroup = gug.UserGroup
                                                                        }).ToList

            ' Direct user links are filtered and sorted inside the query rather than in memory.
            Dim users = (From gu In context.GroupUser
                        Where gu.Group.GroupID = Group.GroupID
                        Order By gu.User.Name
                        Select New UserTreeViewItem With {
                                .User = gu.User
                                            }).ToList

            Dim data = New ObservableCollection(Of BaseTreeViewItem)()
            data.AddRangeUnique(userGroups)
            data.AddRangeUnique(users)

            Me.TargetData = data

            If itemToSelect.IsNotNull Then
                Dim retVal = Me.TargetData.Where(Function(g) g.Id = itemToSelect.Id).Select(Function(g) g).FirstOrDefault
                If retVal.IsNotNull Then retVal.IsSelected = True
            End If
        End Using
    End Sub


    ''' <summary>
    ''' Creates one link row, either group-user or group-usergroup, depending on the item type, then
    ''' saves once.
    ''' </summary>
    Protected Overrides Sub MoveSelectedSourceToTarget(itemtoMove As BaseTreeViewItem)
        Using pmd = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            If TypeOf itemtoMove Is UserTreeViewItem Then
                Dim ut = CType(itemtoMove, UserTreeViewItem)
                ' Arguments are passed group ID first, then user ID.
                Dim groupUser = pmd.CreateGroupUser(Group.GroupID, ut.User.UserID)
                pmd.AddToGroupUser(groupUser)
            ElseIf TypeOf itemtoMove Is UserGroupTreeViewItem Then
                Dim ugt = CType(itemtoMove, UserGroupTreeViewItem)
                Dim groupUserGroup = pmd.CreateGroupUserGroup(Group.GroupID, ugt.UserGroup.UserGroupID)
                pmd.AddToGroupUserGroup(groupUserGroup)
            End If

            ' Runs even when the item matches neither type, in which case nothing was added.
            pmd.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Removes the link matching the item type. The delete calls take the user or user group ID
    ''' first and the group ID second, the reverse of the create calls.
    ''' </summary>
    Protected Overrides Sub MoveSelectedTargetToSource(itemToMove As BaseTreeViewItem)
        Using pmd = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            If TypeOf itemToMove Is UserTreeViewItem Then
                Dim ut = CType(itemToMove, UserTreeViewItem)
                pmd.DeleteGroupUser(ut.User.UserID, Group.GroupID, True)
            ElseIf TypeOf itemToMove Is UserGroupTreeViewItem Then
                Dim ugt = CType(itemToMove, UserGroupTreeViewItem)
                pmd.DeleteGroupUserGroup(ugt.UserGroup.UserGroupID, Group.GroupID, True)
            End If
        End Using

    End Sub

#End Region


End Class
End Namespace
