' Defines View_UserAppData: each stored user application setting as a row of user name,
' application name, key and value. It joins UserAppData to User and to CynoDorApplication by their
' IDs, naming no dbo schema.
Imports CynoDor.Data
Imports CynoDor.Data.DataTools

Namespace Views

Public Class ViewUserAppData
	Public Const Name As String = "View_UserAppData"

	Public Shared Function GetInfo() As ViewInfo
		Return New ViewInfo With
		{
			.ViewName = Name,
			.ViewSQL = <v><![CDATA[
SELECT  [User].[Name] AS [UserName], [CynoDorApplication].[Name] AS [AppName], [UserAppData].[Key], [UserAppData].[Value]
FROM    [User] 
INNER JOIN [UserAppData] ON [User].[UserID] = [UserAppData].[UserID]
INNER JOIN [CynoDorApplication] ON [UserAppData].[CynoDorApplicationID] = [CynoDorApplication].[CynoDorApplicationID]
			]]></v>.Value
		}
	End Function

End Class

End Namespace
