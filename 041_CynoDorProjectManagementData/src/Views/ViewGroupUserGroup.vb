' Defines View_Group_UserGroup: every UserGroup column plus a GroupID, joined through
' GroupUserGroup. A user group linked to two groups yields two rows, and an unlinked one yields
' none.
Imports CynoDor.Data
Imports CynoDor.Data.DataTools

Namespace Views

Public Class ViewGroupUserGroup
	Public Const Name As String = "View_Group_UserGroup"

	Public Shared Function GetInfo() As ViewInfo
		Return New ViewInfo With
		{
			.ViewName = Name,
			.ViewSQL = <v><![CDATA[
				SELECT	dbo.UserGroup.*, dbo.[Group].GroupID
				FROM	dbo.[Group] INNER JOIN
							dbo.GroupUserGroup ON dbo.[Group].GroupID = dbo.GroupUserGroup.GroupID INNER JOIN
								dbo.UserGroup ON dbo.GroupUserGroup.UserGroupID = dbo.UserGroup.UserGroupID
			]]></v>.Value
		}
	End Function

End Class

End Namespace
