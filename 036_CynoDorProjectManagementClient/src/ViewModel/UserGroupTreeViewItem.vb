' Wraps a UserGroup entity as a tree node whose children are UserTreeViewItem nodes for the
' group's members. The members are read lazily from the group's UserUserGroup links. A rename goes
' through Name, which validates the new name and checks the database before changing the in-memory
' entity. Save runs when the base raises SaveChanges and writes Name and Description back through
' a new data store context.
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.ManagementData

Namespace ViewModel
	Public Class UserGroupTreeViewItem
		Inherits BaseTreeViewItem

		Public Sub New()
			MyBase.New(Nothing, True)
		End Sub

		Public Sub New(usrGroup As UserGroup)
			MyBase.New(Nothing, True)

			UserGroup = usrGroup
		End Sub

		Public Property UserGroup As UserGroup

		Public ReadOnly Property AllowRename As Boolean
			Get
				' The built-in groups "Administratoren" and "Jeder" keep their names, so Name's
				' setter ignores changes to them.
				If UserGroup.Name = "Administratoren" OrElse UserGroup.Name = "Jeder" Then
					Return False
				End If
				Return True
			End Get
		End Property

		Protected Overrides Sub LoadChildren()
			If DbUsers.IsNull Then
				Return
			End If
			For Each dbu As User In DbUsers
				Children.Add(New UserTreeViewItem(dbu, Me))
			Next
		End Sub

		Private _dbAllUsers As List(Of User)

		Public Property DbUsers As List(Of User)
			Private Get
				' The member list is built once and cached, and a list assigned through the setter
				' replaces it. With no UserGroup it stays Nothing, so LoadChildren adds no nodes.
				If _dbAllUsers Is Nothing AndAlso Not UserGroup Is Nothing Then _dbAllUsers = UserGroup.UserUserGroup.Select(Function(u) u.User).ToList()
				Return _dbAllUsers
			End Get
			Set(value As List(Of User))
				_dbAllUsers = value
			End Set
		End Property

		Public Overrides Property Order As Integer

		Public Overrides Property AliasName As String = String.Empty

		Private _Hierarchy As Integer = 2

		Public Overrides ReadOnly Property Hierarchy As Integer
			Get
				Return _Hierarchy
			End Get
		End Property

		Public Overrides Property Name As String
			Get
				Return If(UserGroup.IsNotNull, UserGroup.Name, "")
			End Get
			Set
				' Without a group, or for a built-in group, the new value is dropped without an
				' error.
				If UserGroup.IsNotNull AndAlso AllowRename Then
					If value.IsEmpty Then Throw New ArgumentException("Der Benutzergruppenname darf nicht leer sein!")
					If value.Length > 50 Then Throw New ArgumentException("Der Benutzergruppenname darf aus maximal 50 Zeichen bestehen.")
					Using db = ApplicationInfo.GetInfo().ProjektManagementDataStore
						' The group's own current name passes because its UserGroupID is excluded,
						' so re-entering an unchanged name is accepted.
						If value = "Administratoren" OrElse value = "Jeder" OrElse (From u In db.UserGroup Where u.Name = value AndAlso Not u.UserGroupID = UserGroup.UserGroupID).Count() > 0 Then
							Throw New ArgumentException("Dieser Benutzergruppenname existiert schon!")
						End If
					End Using
					UserGroup.Name = value
				End If
			End Set
		End Property

		Public Overrides ReadOnly Property Id As Guid
			Get
				Return UserGroup.UserGroupID
			End Get
		End Property

		Public Overrides Sub Save() Handles MyBase.SaveChanges
			' Only the Modified state is handled; Added or Deleted groups fall through the Select
			' without being written.
			If (UserGroup Is Nothing) OrElse (UserGroup.EntityState = System.Data.Entity.EntityState.Unchanged) Then Exit Sub

			Using db = ApplicationInfo.GetInfo().ProjektManagementDataStore
				Select Case UserGroup.EntityState
					Case System.Data.Entity.EntityState.Modified
						' The edits are copied onto a row loaded fresh in this context; if that
						' row no longer exists, nothing is saved.
						Dim dbUG = (From u In db.UserGroup Where u.UserGroupID = UserGroup.UserGroupID Select u).FirstOrDefault()
						If dbUG.IsNull() Then Exit Sub
						dbUG.Description = UserGroup.Description
						dbUG.Name = UserGroup.Name
						db.SaveChanges()
				End Select
			End Using
		End Sub

		Public Overrides Sub UpdateChildrenOrder(Optional firstOrder As Integer = 1)
		End Sub
	End Class
End Namespace
