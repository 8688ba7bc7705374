' Manages which users and user groups are assigned to one macro in a two-list assignment window.
' The left list is filled from the store's inverse macro queries, and the right list is filled
' from the macro's MacroUserGroup and MacroUser rows. Moving an item to the right adds an
' assignment row, and moving it to the left deletes that row. Each step opens its own data store
' and disposes it at the end, so every navigation property the tree items need is loaded while the
' store is still open. All queries key on the Macro passed to the constructor.
Imports System.Collections.ObjectModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Extensions
Imports System.ComponentModel

Namespace Manager.ViewModel
''' <summary>Beinhaltet die Funktionen zum Verwalten der Zuweisung von Benutzergruppen oder Benutzern zu verschiedenen Objekten</summary>
Public Class AssignUserOrUserGroupToMacroVM
    Inherits Windows.ViewModel.AssignmentWindowVM
#Region "Eigenschaften"
    ''' <summary>
    ''' The macro whose assignments are shown. Every query and every create or delete uses its
    ''' MacroID.
    ''' </summary>
    Private Property Macro As Macro
#End Region

#Region "Konstruktoren"
    ''' <summary>Konstruktor</summary>
    Sub New(ByVal mcro As Macro)
        ' With a null macro the constructor returns at once, so the texts stay unset, Macro stays
        ' Nothing and neither list is loaded.
        If mcro.IsNull Then Exit Sub
        Macro = mcro
        TitleText = "Berechtigungen verwalten"
        Icon = "/CynoDor.Management;component/Images/key.png"
        DescriptionText = "Bitte wählen Sie die Benutzer und die Benutzergruppen aus, die Sie hinzufügen möchten."
        SourceHeaderText = "Benutzer / Benutzergruppen"
        TargetHeaderText = "Berechtigungen"

        'Nun abfragem, welche Daten im Ziel-Datengrid dargestellt werden sollen...
        RefreshSourceData(Nothing)
        RefreshTargetData(Nothing)
    End Sub
#End Region

#Region "Methoden"
    ''' <summary>Wird aufgerufen, um die Datenquelle basierend auf dem Typ festzulegen</summary>
    Protected Overrides Sub RefreshSourceData(ByVal itemToSelect As Client.ViewModel.BaseTreeViewItem)
        Using dbContext = ApplicationInfo.GetInfo.ProjektManagementDataStore
            'Benutzergruppen
            Dim dbUserGroups = dbContext.GetInverseMacroUserGroups(Macro.MacroID).Select(Function(ug) ug).ToList.Select(Function(lug) ProtectedLoadUserGroupUserUserGroup(lug)).ToList
            Dim userGroupVMs = New List(Of Client.ViewModel.UserGroupTreeViewItem)
            For Each dbUserGroup In dbUserGroups
                Dim dbUsers = (From ug In dbUserGroup.UserUserGroup Select ug.User).ToList
                userGroupVMs.Add(New Client.ViewModel.UserGroupTreeViewItem With {.UserGroup = dbUserGroup, .DbUsers = dbUsers})
            Next
            'Benutzer
            Dim dbUsers2 = dbContext.GetInverseMacroUsers(Macro.MacroID).OrderBy(Function(u) u.Name)
            Dim userVMs = (From u In dbUsers2 Select New Client.ViewModel.UserTreeViewItem With {.User = u}).ToList
            'Zusammenführen um füztendlich die letzte Liste (mit Benutzern, Benutzergruppen und Organisationen) zu erhalten...
            Dim sourceItems = New ObservableCollection(Of Client.ViewModel.BaseTreeViewItem)
            ' Groups are added before users, so groups come first in the list, followed by users
            ' in name order.
            sourceItems.AddRangeUnique(userGroupVMs.Cast(Of Client.ViewModel.BaseTreeViewItem))
            sourceItems.AddRangeUnique(userVMs.Cast(Of Client.ViewModel.BaseTreeViewItem))
            Me.SourceData = sourceItems

            'Hier können wir die Daten auswählen. Bei diesem Zuweisungsfenster ist es sinnvoll sie nach dem ersten Eintrag der Liste auszuwählen...
            If itemToSelect.IsNotNull Then
                Dim item = Me.SourceData.Where(Function(g) g.Id = itemToSelect.Id).Select(Function(g) g).FirstOrDefault
                If item.IsNotNull Then item.IsSelected = True
                ' Exit Sub inside the Using block still disposes the store.
                Exit Sub
            End If
        End Using
    End Sub

    ''' <summary>Wird aufgerufen, um die Datenquelle basierend auf dem Typ festzulegen</summary>
    Protected Overrides Sub RefreshTargetData(ByVal itemToSelect As Client.ViewModel.BaseTreeViewItem)
        Using dbContext = ApplicationInfo.GetInfo.ProjektManagementDataStore
            'Benutzergruppen
            Dim dbUserGroups = (From ug In dbContext.MacroUserGroup
                                Where ug.Macro.MacroID = Macro.MacroID
                                Order By ug.UserGroup.Name).ToList.Select(Function(lug) ProtectedLoadMacroUserGroupUserUserGroup(lug).UserGroup).ToList
            Dim userGroupVMs = New List(Of Client.ViewModel.UserGroupTreeViewItem)
            For Each dbUserGroup In dbUserGroups
                Dim dbUsers = (From ug In dbUserGroup.UserUserGroup Select ug.User).ToList

                'Sicher laden der Benutzer und Konfigurationen...
                For Each dbUser In dbUsers
                    ' Loads each member's app data, and each entry's application reference, before
                    ' the store is disposed, so the group item can read them afterwards.
                    dbUser.UserAppData.LazyLoad
                    For Each dbConfig In dbUser.UserAppData
                        dbConfig.CynoDorApplicationReference.LazyLoad
                    Next
                Next
                userGroupVMs.Add(New Client.ViewModel.UserGroupTreeViewItem With {.UserGroup = dbUserGroup, .DbUsers = dbUsers})
            Next
            'Benutzer
            Dim dbUsers2 = From gu In dbContext.MacroUser Where gu.Macro.MacroID = Macro.MacroID Order By gu.User.Name

            ' Keeps the name order from the query, so the users follow the groups sorted by name.
            Dim userVMs = (From gu In dbUsers2 Select New Client.ViewModel.UserTreeViewItem With {.User = gu.User}).ToList

            'Zusammenführen um füztendlich die letzte Liste (mit Benutzern, Benutzergruppen und Organisationen) zu erhalten...
            Dim targetItems = New ObservableCollection(Of Client.ViewModel.BaseTreeViewItem)
            targetItems.AddRangeUnique(userGroupVMs.Cast(Of Client.ViewModel.BaseTreeViewItem))
            targetItems.AddRangeUnique(userVMs.Cast(Of Client.ViewModel.BaseTreeViewItem))
            Me.TargetData = targetItems

            'Hier können wir die Daten auswählen. Bei diesem Zuweisungsfenster ist es sinnvoll sie nach dem ersten Eintrag der Liste auszuwählen...
            If itemToSelect.IsNotNull Then
                Dim item = Me.TargetData.Where(Function(g) g.Id = itemToSelect.Id).Select(Function(g) g).FirstOrDefault
                If item.IsNotNull Then item.IsSelected = True
                Exit Sub
            End If
        End Using
    End Sub

#Region "Lazy-Loading"


    ''' <summary>Lädt eine Makro-Benutzergruppe und alle Eigenschaften</summary>
    ''' <param name="macrouserGr">Die Benutzergruppe</param>
    Private Function ProtectedLoadMacroUserGroupUserUserGroup(ByRef macrouserGr As MacroUserGroup) As MacroUserGroup
        ' The group reference is loaded first, because the next line reads UserGroup.
        macrouserGr.UserGroupReference.LazyLoad()

        Dim userGr = macrouserGr.UserGroup
        ' The helper returns the same group it was given, so this assignment puts the now-loaded
        ' group back in place.
        macrouserGr.UserGroup = ProtectedLoadUserGroupUserUserGroup(userGr)
        Return macrouserGr
    End Function

    ''' <summary>Lädt eine Benutzergruppe und alle Eigenschaften</summary>
    ''' <param name="userGr">Die Benutzergruppe</param>
    Private Function ProtectedLoadUserGroupUserUserGroup(ByRef userGr As UserGroup) As UserGroup
        ' Loads the group's link rows, then for each link its User and that user's UserAppData.
        userGr.UserUserGroup.LazyLoad()
        For Each userUG In userGr.UserUserGroup
            userUG.UserReference.LazyLoad()
            userUG.User.UserAppData.LazyLoad()
        Next
        Return userGr
    End Function


#End Region

    ''' <summary>Verschiebt das ausgewählte Element in die Ziel-Liste</summary>
    ''' <param name="itemtoMove">Das zubewegende Element</param>
    Protected Overrides Sub MoveSelectedSourceToTarget(ByVal itemtoMove As Client.ViewModel.BaseTreeViewItem)
        ' This method uses the BL store, while every other method here uses
        ' ProjektManagementDataStore.
        Using dbContext = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            ' Only user and group items create a row. For any other item type nothing is added,
            ' but SaveChanges still runs.
            If TypeOf (itemtoMove) Is Client.ViewModel.UserTreeViewItem Then
                Dim item = CType(itemtoMove, Client.ViewModel.UserTreeViewItem)
                Dim macroUser = dbContext.CreateMacroUser(Macro.MacroID, item.User.UserID)
                dbContext.AddToMacroUser(macroUser)
            ElseIf TypeOf (itemtoMove) Is Client.ViewModel.UserGroupTreeViewItem Then
                Dim item = CType(itemtoMove, Client.ViewModel.UserGroupTreeViewItem)
                Dim macroUserGroup = dbContext.CreateMacroUserGroup(Macro.MacroID, item.UserGroup.UserGroupID)
                dbContext.AddToMacroUserGroup(macroUserGroup)
            End If
            dbContext.SaveChanges()
        End Using
    End Sub

    ''' <summary>Verschiebt das ausgewählte Element in die Quell-Liste</summary>
    ''' <param name="itemToMove">Das zubewegende Element</param>
    Protected Overrides Sub MoveSelectedTargetToSource(ByVal itemToMove As Client.ViewModel.BaseTreeViewItem)
        Using dbContext = ApplicationInfo.GetInfo.ProjektManagementDataStore

            If TypeOf (itemToMove) Is Client.ViewModel.UserTreeViewItem Then
                Dim item = CType(itemToMove, Client.ViewModel.UserTreeViewItem)
                ' Only a user without a Parent has its direct MacroUser row deleted. A user that
                ' has a Parent is left unchanged in the database.
                If item.Parent Is Nothing Then
                    ' First throws if no MacroUser row links this user to the macro.
                    Dim macroUser = (From mu In dbContext.MacroUser Where mu.User.UserID = item.User.UserID AndAlso mu.Macro.MacroID = Macro.MacroID Select mu).First
                    dbContext.DeleteObject(macroUser)
                End If
            ElseIf TypeOf (itemToMove) Is Client.ViewModel.UserGroupTreeViewItem Then
                Dim item = CType(itemToMove, Client.ViewModel.UserGroupTreeViewItem)
                ' Looks up the link row by group ID and macro ID. First throws if the group is not
                ' assigned to this macro.
                Dim macroUserGroup = (From gug In dbContext.MacroUserGroup Where gug.UserGroup.UserGroupID = item.UserGroup.UserGroupID AndAlso gug.Macro.MacroID = Macro.MacroID Select gug).First
                dbContext.DeleteObject(macroUserGroup)
            End If
            ' Runs for every item type, including a user with a Parent, where nothing was deleted.
            dbContext.SaveChanges()
        End Using
    End Sub
#End Region
End Class
End Namespace
