' Builds a stored procedure returning GroupUserGroup link rows, either for all user groups or for
' every user group a given user belongs to. Membership comes from UserUserGroup, and Group is
' joined only to sort by group name.
Imports System.Text

Namespace StoredProcedures
Public Class GetGroupUserGroup2

    Public Const PROC_NAME As String = "GetGroupUserGroup2"

    Public Shared Function GetStoredProcedureInfo() As Data.DataTools.StoredProcedureInfo
        Dim info As New Data.DataTools.StoredProcedureInfo

        info.Name = PROC_NAME

        Dim builder As New StringBuilder
        builder.AppendLine(vbTab & "-- Add the parameters for the stored procedure here")
        ' Optional parameter: NULL by default, which returns every link.
        builder.AppendLine(vbTab & "@userID uniqueidentifier = NULL")

        info.Params = builder.ToString

        builder = New StringBuilder
        builder.AppendLine("BEGIN")
        builder.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        builder.AppendLine(" -- interfering with SELECT statements.")
        builder.AppendLine(" SET NOCOUNT ON;")
        builder.AppendLine("")
        builder.AppendLine(" -- Insert statements for procedure here")
        ' NULL or the all-zero identifier selects the unfiltered branch.
        builder.AppendLine(" IF @userID IS NULL OR @userID = N'00000000-0000-0000-0000-000000000000'")
        builder.AppendLine(" BEGIN")
        builder.AppendLine("     SELECT [GroupUserGroup].* FROM [GroupUserGroup]")
        builder.AppendLine("         INNER JOIN [Group] ON [GroupUserGroup].[GroupID] = [Group].[GroupID]")
        builder.AppendLine("         ORDER BY [Group].[Name]")
        builder.AppendLine(" END")
        builder.AppendLine(" ELSE")
        builder.AppendLine(" BEGIN")
        builder.AppendLine("     DECLARE @userName nvarchar(50);")
        builder.AppendLine("     SELECT @userName = [Name] FROM [User] WHERE [UserID] = @userID;")
        builder.AppendLine("")
        ' Only a message; it adds no result set.
        builder.AppendLine("     PRINT N'User: ' + @userName;")
        builder.AppendLine("")
        builder.AppendLine("     SELECT [GroupUserGroup].* FROM [GroupUserGroup]")
        builder.AppendLine("         INNER JOIN [Group] ON [GroupUserGroup].[GroupID] = [Group].[GroupID]")
        ' The join fans out over every user group of the user and applies no DISTINCT. Example:
        ' the user is in user groups A and B, A links to groups X and Y, and B links to Y. The
        ' result has three rows, (X,A), (Y,A) and (Y,B), ordered by group name.
        builder.AppendLine("         INNER JOIN [UserUserGroup] ON [GroupUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
        builder.AppendLine("         WHERE [UserUserGroup].[UserID] = @userID")
        builder.AppendLine("         ORDER BY [Group].[Name]")
        builder.AppendLine(" END")
        builder.AppendLine("")
        builder.AppendLine("END")

        info.SQL = builder.ToString

        Return info
    End Function

End Class
End Namespace
