' Tree node for one group collection in the user-group tree. It wraps a GroupCollection entity,
' gives its name and ID to the base tree item, and builds one GroupTreeViewItem child for each
' existing group and for each deleted group name. LoadChildren and IsValid both reload the
' collection from a fresh business-layer store by its GroupCollectionID and assign it back to
' GroupCollection, which raises PropertyChanged. User and UserGroup are passed unchanged to the
' children, so they must be set before LoadChildren runs.
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions.ManagementDataExtensions

Namespace ViewModel
Public Class GroupCollectionTreeViewItem : Inherits BaseTreeViewItem 'Zum Benutzergruppen baum

    Public Sub New()
        MyBase.New(Nothing, True)
        Me.AliasName = String.Empty 'Vermeiden wir Exceptions im Filter
    End Sub
    Public Sub New(groupCollection As GroupCollection)
        Me.New()
        Me.GroupCollection = groupCollection
    End Sub
    Public Property User As User
    Public Property UserGroup As UserGroup
    Private WithEvents _groupCollection As GroupCollection
    Public Property GroupCollection As GroupCollection
        Get
            Return Me._groupCollection
        End Get
        Set(value As GroupCollection)
            Me._groupCollection = value
            Me.RaisePropertyChanged(Function() Me.GroupCollection)
        End Set
    End Property

    Public Overrides Property Order As Integer

    Public Overrides Property AliasName As String

    Private _Hierarchy As Integer = 0
    ''' <summary>
    ''' Always 0 here, because _Hierarchy is only set by its initializer.
    ''' </summary>
    Public Overrides ReadOnly Property Hierarchy As Integer
        Get
            Return _Hierarchy
        End Get
    End Property

    Public Overrides Property Name As String
        Get
            If Me.GroupCollection.IsNotNull Then
                Return Me.GroupCollection.Name
            End If
            Return "" 'Dieser Umweg ist notwendig, falls das Item gelöscht wird. Dann wird alterdings kein Filter ausgeführt.
        End Get
        Set(value As String)
            If Me.GroupCollection.IsNotNull Then
                Me.GroupCollection.Name = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Valid only if the reloaded collection has at least one group and the store reports that
    ''' those groups contain tables. No collection or no groups gives False. Each read replaces
    ''' GroupCollection with a fresh copy from the database.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            If Me.GroupCollection.IsNotNull Then
                Using DB As [Shared].ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL

                    Me.GroupCollection = DB.GetGroupCollection(Me.GroupCollection.GroupCollectionID)

                    Me.GroupCollection.GroupCollectionGroup.Load()
                    Dim groups As List(Of Group) = Me.GroupCollection.GetGroups
                    If groups.Count > 0 Then Return DB.GroupContainsTables(groups)

                    Return False 'Hat das Gruppenset keine Tabellen so ist es nicht gültig
                End Using
            Else
                Return False
            End If
        End Get
    End Property
    Public Property CanDeleteOrRename As Boolean

    Public Overrides ReadOnly Property Id As Guid
        Get
            ' Without a collection the node reports Guid.Empty instead of throwing.
            Return If(Me.GroupCollection.IsNotNull, Me.GroupCollection.GroupCollectionID, Guid.Empty)
        End Get
    End Property

    ''' <summary>
    ''' Requires GroupCollection to be set, because its ID is read without a null check. Live groups
    ''' are added first, then deleted group names, and each child gets this node as its parent.
    ''' Deleted entries receive the User but no UserGroup.
    ''' </summary>
    Protected Overrides Sub LoadChildren()

        Using DB As [Shared].ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            Me.GroupCollection = DB.GetGroupCollection(Me.GroupCollection.GroupCollectionID)
            For Each grp As Group In Me.GroupCollection.GetAllGroups
                Me.Children.Add(New GroupTreeViewItem(grp, Me, Me.User, Me.UserGroup))
            Next

            For Each deletedGroupName As String In Me.GroupCollection.GetallDeletedGroups
                Me.Children.Add(New GroupTreeViewItem(deletedGroupName, Me, Me.User))
            Next
        End Using

    End Sub

    ''' <summary>
    ''' Left empty, so children keep the order in which LoadChildren added them.
    ''' </summary>
    Public Overrides Sub UpdateChildrenOrder(Optional ByVal firstOrder As Integer = 1)
    End Sub

End Class

End Namespace
