Imports System.Text
Imports CynoDor.Data.DataTools

Namespace StoredProcedures
''' <summary>
''' Builds the definition of a stored procedure that returns every Table row belonging to any group
''' in a list passed as XML. It produces text only.
''' </summary>
Public Class GetTablesOfGroups

    ''' <summary>
    ''' Public so that callers refer to the procedure by the same name that is stored in Name.
    ''' </summary>
    Public Const PROC_NAME As String = "GetTablesOfGroups"

    ''' <summary>
    ''' Returns a StoredProcedureInfo with Name, Params (the XML parameter) and SQL (the body). The
    ''' body first parses the XML into a table variable and then joins against it.
    ''' </summary>
    Public Shared Function GetStoredProcedureInfo() As StoredProcedureInfo

        Dim result As New StoredProcedureInfo
        result.Name = PROC_NAME

        Dim tSql As New StringBuilder
        tSql.AppendLine("	-- Add the parameters for the stored procedure here")
        ' The input is XML rather than a single GUID, so one call can pass any number of groups.
        tSql.AppendLine("	@groupIDs XML")
        result.Params = tSql.ToString

        tSql = New StringBuilder
        tSql.AppendLine("BEGIN")
        tSql.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        tSql.AppendLine(" -- interfering with SELECT statements.")
        tSql.AppendLine(" SET NOCOUNT ON;")
        tSql.AppendLine("")
        tSql.AppendLine(" -- Insert statements for procedure here")
        tSql.AppendLine("")
        ' This table variable holds the GUIDs parsed from the XML so that the later SELECT can
        ' join to them like an ordinary table.
        tSql.AppendLine(" DECLARE @tblGroups TABLE ([GroupID] uniqueidentifier);")
        tSql.AppendLine("")
        ' Expects XML shaped as Groups/Group/GroupID. The join has no DISTINCT, so a repeated
        ' GroupID returns its tables twice. An empty document returns no rows.
        tSql.AppendLine(" INSERT INTO @tblGroups ([GroupID]) (SELECT a.b.query('GroupID').value('.','uniqueidentifier') AS GroupID")
        tSql.AppendLine("                     FROM @groupIDs.nodes('Groups/Group') a(b));")
        tSql.AppendLine("")
        ' Only Table columns are returned. A table whose GroupID is NULL never satisfies the
        ' equality in the inner join.
        tSql.AppendLine(" SELECT	[Table].*	FROM	[Table]")
        tSql.AppendLine("     INNER JOIN	@tblGroups AS grouplist ON [Table].GroupID = grouplist.GroupID")
        ' Unlike the inverse procedures, this result has a fixed order, sorted by table name.
        tSql.AppendLine("     ORDER BY [Table].[Name]")
        tSql.AppendLine("END")
        result.SQL = tSql.ToString

        Return result

    End Function

End Class
End Namespace
