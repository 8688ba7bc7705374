' Builds a stored procedure that returns GroupUser link rows, either all of them or only those of
' one user. The Group table is joined only to sort the rows by group name, and only GroupUser
' columns are returned.
Imports System.Text

Namespace StoredProcedures
Public Class GetGroupUser

    Public Const PROC_NAME As String = "GetGroupUser"

    Public Shared Function GetStoredProcedureInfo() As Data.DataTools.StoredProcedureInfo
        Dim info As New Data.DataTools.StoredProcedureInfo

        info.Name = PROC_NAME

        Dim builder As New StringBuilder
        builder.AppendLine(vbTab & "-- Add the parameters for the stored procedure here")
        ' Defaults to NULL, so omitting the argument returns every link row.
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
        builder.AppendLine("     SELECT [GroupUser].* FROM [GroupUser]")
        builder.AppendLine("         INNER JOIN [Group] ON [GroupUser].[GroupID] = [Group].[GroupID]")
        builder.AppendLine("         ORDER BY [Group].[Name]")
        builder.AppendLine(" END")
        builder.AppendLine(" ELSE")
        builder.AppendLine(" BEGIN")
        builder.AppendLine("     DECLARE @userName nvarchar(50);")
        builder.AppendLine("     SELECT @userName = [Name] FROM [User] WHERE [UserID] = @userID;")
        builder.AppendLine("")
        ' PRINT writes the user's name as a message; it does not add a result set.
        builder.AppendLine("     PRINT N'User: ' + @userName;")
        builder.AppendLine("")
        ' The inner join also drops link rows whose GroupID matches no group.
        builder.AppendLine("     SELECT [GroupUser].* FROM [GroupUser]")
        builder.AppendLine("         INNER JOIN [Group] ON [GroupUser].[GroupID] = [Group].[GroupID]")
        ' Example: a user in groups named B and A gets two rows, with the link to A first.
        builder.AppendLine("         WHERE [GroupUser].[UserID] = @userID")
        builder.AppendLine("         ORDER BY [Group].[Name]")
        builder.AppendLine(" END")
        builder.AppendLine("")
        builder.AppendLine("END")

        info.SQL = builder.ToString

        Return info
    End Function

End Class
End Namespace
