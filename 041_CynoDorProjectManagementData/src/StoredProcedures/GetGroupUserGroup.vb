' Builds a stored procedure returning GroupUserGroup rows, which link groups to user groups,
' either all of them or those of one user group. Rows are joined to Group only to order them by
' group name, and only the link columns are returned.
Imports System.Text

Namespace StoredProcedures
Public Class GetGroupUserGroup

    Public Const PROC_NAME As String = "GetGroupUserGroup"

    Public Shared Function GetStoredProcedureInfo() As Data.DataTools.StoredProcedureInfo
        Dim info As New Data.DataTools.StoredProcedureInfo

        info.Name = PROC_NAME

        Dim builder As New StringBuilder
        builder.AppendLine(vbTab & "-- Add the parameters for the stored procedure here")
        ' Optional: the NULL default lets callers omit the user group and get every link.
        builder.AppendLine(vbTab & "@userGroupID uniqueidentifier = NULL")

        info.Params = builder.ToString

        builder = New StringBuilder
        builder.AppendLine("BEGIN")
        builder.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        builder.AppendLine(" -- interfering with SELECT statements.")
        builder.AppendLine(" SET NOCOUNT ON;")
        builder.AppendLine("")
        builder.AppendLine(" -- Insert statements for procedure here")
        ' NULL or the all-zero identifier chooses the unfiltered branch.
        builder.AppendLine(" IF @userGroupID IS NULL OR @userGroupID = N'00000000-0000-0000-0000-000000000000'")
        builder.AppendLine(" BEGIN")
        builder.AppendLine("     SELECT [GroupUserGroup].* FROM [GroupUserGroup]")
        builder.AppendLine("         INNER JOIN [Group] ON [GroupUserGroup].[GroupID] = [Group].[GroupID]")
        builder.AppendLine("         ORDER BY [Group].[Name]")
        builder.AppendLine(" END")
        builder.AppendLine(" ELSE")
        builder.AppendLine(" BEGIN")
        builder.AppendLine("     DECLARE @userName nvarchar(50);")
        ' @userName receives the name of the user group here, read from UserGroup, and is only
        ' printed as a message.
        builder.AppendLine("     SELECT @userName = [Name] FROM [UserGroup] WHERE [UserGroupID] = @userGroupID;")
        builder.AppendLine("")
        builder.AppendLine("     PRINT N'Usergroup: ' + @userName;")
        builder.AppendLine("")
        builder.AppendLine("     SELECT [GroupUserGroup].* FROM [GroupUserGroup]")
        builder.AppendLine("         INNER JOIN [Group] ON [GroupUserGroup].[GroupID] = [Group].[GroupID]")
        ' Example: a user group linked to groups named Y and X yields two rows, with the X link
        ' first. The inner join drops links whose GroupID matches no group.
        builder.AppendLine("         WHERE [GroupUserGroup].[UserGroupID] = @userGroupID")
        builder.AppendLine("         ORDER BY [Group].[Name]")
        builder.AppendLine(" END")
        builder.AppendLine("")
        builder.AppendLine("END")

        info.SQL = builder.ToString

        Return info
    End Function

End Class
End Namespace
