' Defines View_License, which lists each LicenseLog entry with the user's name, computer, file,
' licence type and time stamp. The inner join drops any entry whose UserID matches no user.
Imports CynoDor.Data
Imports CynoDor.Data.DataTools

Namespace Views

Public Class ViewLicense
	Public Const Name As String = "View_License"

	Public Shared Function GetInfo() As ViewInfo
		Return New ViewInfo With
		{
			.ViewName = Name,
			.ViewSQL = <v><![CDATA[
				SELECT	TOP (100) PERCENT dbo.[User].Name AS [UserName], dbo.LicenseLog.ComputerName, dbo.LicenseLog.FileName, dbo.LicenseLog.LicenseType, dbo.LicenseLog.TimeStamp
				FROM	dbo.[User] INNER JOIN
							dbo.LicenseLog ON dbo.[User].UserID = dbo.LicenseLog.UserID
			]]></v>.Value
		}
	End Function

End Class

End Namespace
