' Builds the definition of a stored procedure that reports a user's access level through an output
' parameter rather than a result set. Admin users get 1. Other users get 2 if they hold a nonzero
' Rights entry in UserAppData for the named application, and 3 otherwise. The Rights value itself
' is not returned, only which of these levels applies.
Imports System.Text
Imports CynoDor.Data.DataTools

Namespace StoredProcedures
Public Class GetUserAccessRights

    Public Const PROC_NAME As String = "GetUserAccessRights"

    Public Shared Function GetStoredProcedureInfo() As StoredProcedureInfo

        Dim result As New StoredProcedureInfo
        result.Name = PROC_NAME

        Dim tSql As New StringBuilder
        tSql.AppendLine("	-- Add the parameters for the stored procedure here")
        tSql.AppendLine("	@userID uniqueidentifier ,")
        ' The application name must match CynoDorApplication.Name exactly. The default is an
        ' empty string.
        tSql.AppendLine("	@cynodorAppName nvarchar(50) = '',")
        ' OUTPUT makes this the procedure's answer. Its final value is always 1, 2 or 3.
        tSql.AppendLine("	@accessRights int = 0 OUTPUT")
        result.Params = tSql.ToString

        tSql = New StringBuilder
        tSql.AppendLine("BEGIN")
        tSql.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        tSql.AppendLine(" -- interfering with SELECT statements.")
        tSql.AppendLine(" SET NOCOUNT ON;")
        tSql.AppendLine("")
        tSql.AppendLine(" -- Insert statements for procedure here")
        tSql.AppendLine(" DECLARE @isAdmin bit;")
        ' An unknown @userID leaves @isAdmin NULL. ISNULL then turns that into 0, so an unknown
        ' user is handled as a non-admin.
        tSql.AppendLine(" SELECT @isAdmin = [User].Admin FROM [User] WHERE [User].[UserID] = @userID")
        tSql.AppendLine(" IF ISNULL(@isAdmin, 0) = 0")
        tSql.AppendLine("     BEGIN")
        ' An assignment SELECT that finds no row leaves @accessRights unchanged. With the default
        ' input of 0 that leads to 3, but a caller passing in, say, 5 with no matching row would
        ' get 2.
        tSql.AppendLine("         SELECT @accessRights = [UserAppData].[Value] FROM [UserAppData]")
        tSql.AppendLine("             INNER JOIN [CynoDorApplication]")
        tSql.AppendLine("             ON [UserAppData].[CynoDorApplicationID] = [CynoDorApplication].[CynoDorApplicationID]")
        tSql.AppendLine("             WHERE [UserAppData].[UserID] = @userID")
        tSql.AppendLine("             AND [UserAppData].[Key] = N'Rights'")
        tSql.AppendLine("             AND [CynoDorApplication].Name= @cynodorAppName ;")
        tSql.AppendLine("")
        tSql.AppendLine("         IF @accessRights IS NULL Or @accessRights = 0")
        tSql.AppendLine("             BEGIN")
        tSql.AppendLine("                 SET @accessRights = 3")
        tSql.AppendLine("             END")
        tSql.AppendLine("         ELSE")
        tSql.AppendLine("             BEGIN")
        tSql.AppendLine("                 SET @accessRights = 2")
        tSql.AppendLine("             END")
        tSql.AppendLine("     END")
        tSql.AppendLine(" ELSE")
        tSql.AppendLine("     BEGIN")
        tSql.AppendLine("         SET @accessRights = 1")
        tSql.AppendLine("     END")
        tSql.AppendLine("END")
        result.SQL = tSql.ToString

        Return result

    End Function

End Class
End Namespace
