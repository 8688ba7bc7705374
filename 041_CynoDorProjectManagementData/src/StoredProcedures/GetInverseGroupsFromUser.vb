' Builds a stored procedure that returns the groups a user is not a direct member of, as all
' groups EXCEPT those linked to the user through GroupUser, sorted by name.
Imports System.Text

Namespace StoredProcedures
Public Class GetInverseGroupsFromUser

    Public Const PROC_NAME As String = "GetInverseGroupsFromUser"

    Public Shared Function GetStoredProcedureInfo() As Data.DataTools.StoredProcedureInfo
        Dim info As New Data.DataTools.StoredProcedureInfo

        info.Name = PROC_NAME

        Dim builder As New StringBuilder
        builder.AppendLine(vbTab & "-- Add the parameters for the stored procedure here")
        builder.AppendLine(vbTab & "@userID uniqueidentifier")

        info.Params = builder.ToString

        builder = New StringBuilder
        builder.AppendLine("BEGIN")
        builder.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        builder.AppendLine(" -- interfering with SELECT statements.")
        builder.AppendLine(" SET NOCOUNT ON;")
        builder.AppendLine("")
        builder.AppendLine(" -- Insert statements for procedure here")
        builder.AppendLine(" SELECT dbo.[Group].*")
        builder.AppendLine(" FROM dbo.[Group]")
        ' Only GroupUser counts: a group reached through one of the user's user groups is still
        ' returned.
        builder.AppendLine(" EXCEPT")
        builder.AppendLine(" (SELECT DISTINCT dbo.[Group].*")
        builder.AppendLine(" FROM dbo.[User] INNER JOIN")
        builder.AppendLine("     dbo.[GroupUser] ON dbo.[User].[UserID] = dbo.[GroupUser].[UserID] INNER JOIN")
        builder.AppendLine("     dbo.[Group] ON dbo.[GroupUser].[GroupID] = dbo.[Group].[GroupID]")
        ' Example: with groups A, B and C and a GroupUser row for A only, the result is B and C;
        ' an unknown user gets every group.
        builder.AppendLine(" WHERE dbo.[User].[UserID] = @userID)")
        ' ORDER BY sorts the EXCEPT result as a whole.
        builder.AppendLine(" ORDER BY dbo.[Group].Name")
        builder.AppendLine("END")

        info.SQL = builder.ToString

        Return info
    End Function

End Class
End Namespace
