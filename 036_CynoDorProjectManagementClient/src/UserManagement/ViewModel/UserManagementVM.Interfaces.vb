' Reloads the user-interface list of the user management view model from the project-management
' data store, replacing the Interfaces property's value with the list sorted by name.
Imports CynoDor.Contracts.Shared
Imports CynoDor.Contracts.Shared.Webservice
Imports CynoDor.Project.Management.Client.Common
Imports CynoDor.Project.Management.Client.UserManagement.Model
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.SharedUI.Model
Imports CynoDor.SharedUI.ViewModel

Namespace UserManagement.ViewModel
Partial Public Class UserManagementVM
    Inherits ViewModelBase
    Implements IDropTarget

#Region "Interfaces"

    ' Interfaces: the notifying property stands in UserManagementVM.PropertiesAndCommands.vb.

#End Region

#Region "Refresh Funktionen"

    Private Sub RefreshInterfaces()
        ' The Using block disposes the business-layer object when the block ends, including when
        ' the query throws.
        Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
            ' Assigning through the property rather than a backing field lets bound views see the
            ' new list.
            Interfaces = bl.GetUserinterfacesOrderByName()
        End Using
    End Sub

#End Region


End Class
End Namespace
