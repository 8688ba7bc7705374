' Defines View_Group_User: every user column plus the ID of a group the user joins through
' GroupUser. A user in three groups appears three times.
Imports CynoDor.Data
Imports CynoDor.Data.DataTools

Namespace Views

Public Class ViewGroupUser
	Public Const Name As String = "View_Group_User"

	Public Shared Function GetInfo() As ViewInfo
		Return New ViewInfo With
		{
			.ViewName = Name,
			.ViewSQL = <v><![CDATA[
				SELECT	dbo.[User].*, dbo.[Group].GroupID
				FROM	dbo.[Group] INNER JOIN
							dbo.GroupUser ON dbo.[Group].GroupID = dbo.GroupUser.GroupID INNER JOIN
								dbo.[User] ON dbo.GroupUser.UserID = dbo.[User].UserID
			]]></v>.Value
		}
	End Function

End Class

End Namespace
