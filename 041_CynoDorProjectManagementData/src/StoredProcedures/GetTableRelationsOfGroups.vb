' Builds the definition of a stored procedure that returns the table relations whose source and
' destination tables both belong to a caller-supplied set of groups. The group IDs arrive as XML
' and are shredded into a table variable. That table variable is then joined once for each end of
' the relation. MULTIJOIN relations are excluded, and the rest are ordered by their Sort value.
Imports System.Text
Imports CynoDor.Data.DataTools

Namespace StoredProcedures
Public Class GetTableRelationsOfGroups

    Public Const PROC_NAME As String = "GetTableRelationsOfGroups"

    Public Shared Function GetStoredProcedureInfo() As StoredProcedureInfo

        Dim result As New StoredProcedureInfo
        result.Name = PROC_NAME

        Dim tSql As New StringBuilder
        tSql.AppendLine("	-- Add the parameters for the stored procedure here")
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
        tSql.AppendLine(" DECLARE @tblGroups TABLE ([GroupID] uniqueidentifier);")
        tSql.AppendLine("")
        ' Expects XML shaped as Groups/Group/GroupID, one GroupID element per group, each holding
        ' a uniqueidentifier. If there are no Group nodes, the table variable stays empty and the
        ' inner joins return nothing.
        tSql.AppendLine(" INSERT INTO @tblGroups ([GroupID]) (SELECT a.b.query('GroupID').value('.','uniqueidentifier') AS GroupID")
        tSql.AppendLine("                     FROM @groupIDs.nodes('Groups/Group') a(b));")
        tSql.AppendLine("")
        tSql.AppendLine(" SELECT [TableRelation].* FROM [TableRelation]")
        tSql.AppendLine("     INNER JOIN	[Table] AS Source ON TableRelation.SourceTableID = Source.TableID")
        tSql.AppendLine("     INNER JOIN  @tblGroups AS grouplist ON Source.GroupID = grouplist.GroupID AND Source.GroupID = grouplist.GroupID")
        tSql.AppendLine("     INNER JOIN  [Table] AS Destination ON TableRelation.DestinationTableID = Destination.TableID")
        tSql.AppendLine("     INNER JOIN  @tblGroups AS grouplist2 ON Destination.GroupID = grouplist2.GroupID")
        ' The CASE expression puts rows with a NULL Sort after all sorted rows. Within each part,
        ' rows are ordered by Sort and then by the source table's name.
        tSql.AppendLine(" WHERE [TableRelation].[RelationType] <> 'MULTIJOIN'")
        tSql.AppendLine(" ORDER BY case when [TableRelation].[Sort] IS NULL then 1 else 0 END, [TableRelation].[Sort], Source.[Name]")
        tSql.AppendLine("")
        tSql.AppendLine("END")
        result.SQL = tSql.ToString

        Return result

    End Function

End Class
End Namespace
