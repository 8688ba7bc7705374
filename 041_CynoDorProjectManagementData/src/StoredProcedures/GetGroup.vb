' Builds the name, parameter text and body of a stored procedure that lists groups. With no user
' it returns every group. For a given user it returns the groups reached directly or through that
' user's user groups, sorted by name.
Imports System.Text

Namespace StoredProcedures
Public Class GetGroup

    Public Const PROC_NAME As String = "GetGroup"

    Public Shared Function GetStoredProcedureInfo() As Data.DataTools.StoredProcedureInfo
        Dim info As New Data.DataTools.StoredProcedureInfo

        info.Name = PROC_NAME

        Dim builder As New StringBuilder
        builder.AppendLine(vbTab & "-- Add the parameters for the stored procedure here")
        ' The NULL default makes the parameter optional, so the procedure can be called without it
        ' to get all groups.
        builder.AppendLine(vbTab & "@userID uniqueidentifier = NULL")

        info.Params = builder.ToString

        builder = New StringBuilder
        builder.AppendLine("BEGIN")
        builder.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        builder.AppendLine(" -- interfering with SELECT statements.")
        builder.AppendLine(" SET NOCOUNT ON;")
        builder.AppendLine("")
        builder.AppendLine(" -- Insert statements for procedure here")
        ' NULL and the all-zero identifier both choose the unfiltered branch.
        builder.AppendLine(" IF @userID IS NULL OR @userID = N'00000000-0000-0000-0000-000000000000'")
        builder.AppendLine(" BEGIN")
        builder.AppendLine("     SELECT [Group].* FROM [Group] ORDER BY [Group].[Name]")
        builder.AppendLine(" END")
        builder.AppendLine(" ELSE")
        builder.AppendLine(" BEGIN")
        builder.AppendLine("     DECLARE @userName nvarchar(50);")
        builder.AppendLine("     SELECT @userName = [Name] FROM [User] WHERE [UserID] = @userID;")
        builder.AppendLine("")
        ' PRINT sends an informational message, not a result set, so readers of the rows see only
        ' the final SELECT.
        builder.AppendLine("     PRINT N'User: ' + @userName;")
        builder.AppendLine("")
        builder.AppendLine("     SELECT [Group].* FROM [Group] INNER JOIN")
        builder.AppendLine("         [GroupUser] ON [Group].[GroupID] = [GroupUser].[GroupID]")
        builder.AppendLine("         WHERE [GroupUser].[UserID] = @userID")
        ' UNION drops duplicates: a group linked to the user directly and also through one of the
        ' user's user groups appears once.
        builder.AppendLine("     UNION")
        builder.AppendLine("     SELECT [Group].* FROM [Group] INNER JOIN")
        builder.AppendLine("         [GroupUserGroup] ON [Group].[GroupID] = [GroupUserGroup].[GroupID] INNER JOIN")
        builder.AppendLine("         [UserGroup] ON [GroupUserGroup].[UserGroupID] = [UserGroup].[UserGroupID] INNER JOIN")
        builder.AppendLine("         [UserUserGroup] ON [UserGroup].[UserGroupID] = [UserUserGroup].UserGroupID")
        builder.AppendLine("         WHERE [UserUserGroup].[UserID] = @userID")
        ' This ORDER BY sorts the combined result of both branches.
        builder.AppendLine("         ORDER BY [Group].[Name];")
        builder.AppendLine(" END")
        builder.AppendLine("")
        builder.AppendLine("END")

        info.SQL = builder.ToString

        Return info
    End Function

End Class
End Namespace
