Imports System.Text
Imports CynoDor.Data.DataTools

Namespace StoredProcedures
''' <summary>
''' Builds the definition of a stored procedure that lists the users who are not members of a given
''' group. It returns the text and does not run it.
''' </summary>
Public Class GetInverseGroupUsers

    ''' <summary>
    ''' Exposed publicly so that callers can use the same procedure name that is written into the
    ''' result's Name.
    ''' </summary>
    Public Const PROC_NAME As String = "GetInverseGroupUsers"

    ''' <summary>
    ''' Returns a StoredProcedureInfo whose Params holds the parameter declaration and whose SQL
    ''' holds the BEGIN to END body. The two strings come from separate builders.
    ''' </summary>
    Public Shared Function GetStoredProcedureInfo() As StoredProcedureInfo

        Dim result As New StoredProcedureInfo
        result.Name = PROC_NAME

        Dim tSql As New StringBuilder
        tSql.AppendLine("	-- Add the parameters for the stored procedure here")
        ' The group GUID is the single input. It must keep the same name as in the WHERE clause
        ' further down.
        tSql.AppendLine("	@grpID uniqueidentifier")
        result.Params = tSql.ToString

        tSql = New StringBuilder
        tSql.AppendLine("BEGIN")
        tSql.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        tSql.AppendLine(" -- interfering with SELECT statements.")
        tSql.AppendLine(" SET NOCOUNT ON;")
        tSql.AppendLine("")
        tSql.AppendLine(" -- Insert statements for procedure here")
        ' User.* appears on both sides of the EXCEPT, so both sides return the same columns in the
        ' same order, and rows are compared column by column.
        tSql.AppendLine(" SELECT dbo.[User].*")
        tSql.AppendLine(" FROM dbo.[User]")
        ' EXCEPT drops every linked user and returns distinct rows. An unknown @grpID returns all
        ' users. Row order is not fixed without an ORDER BY.
        tSql.AppendLine(" EXCEPT")
        tSql.AppendLine(" SELECT DISTINCT dbo.[User].*")
        tSql.AppendLine(" FROM dbo.[Group] INNER JOIN")
        tSql.AppendLine("     dbo.[GroupUser] ON dbo.[Group].[GroupID] = dbo.[GroupUser].[GroupID] INNER JOIN")
        tSql.AppendLine("     dbo.[User] ON dbo.[GroupUser].[UserID] = dbo.[User].[UserID]")
        ' For example, if users A, B and C exist and only B is joined to the group through
        ' GroupUser, the procedure returns A and C.
        tSql.AppendLine(" WHERE dbo.[Group].[GroupID] = @grpID")
        tSql.AppendLine("END")
        result.SQL = tSql.ToString

        Return result

    End Function

End Class
End Namespace
