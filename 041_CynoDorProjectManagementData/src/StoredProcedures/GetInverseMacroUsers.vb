Imports System.Text
Imports CynoDor.Data.DataTools

Namespace StoredProcedures
''' <summary>
''' Builds the definition of a stored procedure that lists the users not linked to a given macro.
''' The result is text only.
''' </summary>
Public Class GetInverseMacroUsers

    ''' <summary>
    ''' Public so that callers share the name that is stored in the result's Name field.
    ''' </summary>
    Public Const PROC_NAME As String = "GetInverseMacroUsers"

    ''' <summary>
    ''' Sets Name, Params (the parameter declaration) and SQL (the body between BEGIN and END) on a
    ''' new StoredProcedureInfo.
    ''' </summary>
    Public Shared Function GetStoredProcedureInfo() As StoredProcedureInfo

        Dim result As New StoredProcedureInfo
        result.Name = PROC_NAME

        Dim tSql As New StringBuilder
        tSql.AppendLine("	-- Add the parameters for the stored procedure here")
        ' The macro GUID is named @macID, and the WHERE clause below must use the same spelling.
        tSql.AppendLine("	@macID uniqueidentifier")
        result.Params = tSql.ToString

        tSql = New StringBuilder
        tSql.AppendLine("BEGIN")
        tSql.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        tSql.AppendLine(" -- interfering with SELECT statements.")
        tSql.AppendLine(" SET NOCOUNT ON;")
        tSql.AppendLine("")
        tSql.AppendLine(" -- Insert statements for procedure here")
        ' Selecting User.* on both sides keeps the columns aligned, which the EXCEPT needs for its
        ' row-by-row comparison.
        tSql.AppendLine(" SELECT dbo.[User].*")
        tSql.AppendLine(" FROM dbo.[User]")
        ' EXCEPT drops every linked user and returns distinct rows. An unknown @macID returns all
        ' users. Row order is not fixed.
        tSql.AppendLine(" EXCEPT")
        tSql.AppendLine(" SELECT DISTINCT dbo.[User].*")
        tSql.AppendLine(" FROM dbo.[Macro] INNER JOIN")
        tSql.AppendLine("     dbo.[MacroUser] ON dbo.[Macro].[MacroID] = dbo.[MacroUser].[MacroID] INNER JOIN")
        tSql.AppendLine("     dbo.[User] ON dbo.[MacroUser].[UserID] = dbo.[User].[UserID]")
        ' For example, if users U1, U2 and U3 exist and MacroUser links U2 to the macro, the
        ' procedure returns U1 and U3.
        tSql.AppendLine(" WHERE dbo.[Macro].[MacroID] = @macID")
        tSql.AppendLine("END")
        result.SQL = tSql.ToString

        Return result

    End Function

End Class
End Namespace
