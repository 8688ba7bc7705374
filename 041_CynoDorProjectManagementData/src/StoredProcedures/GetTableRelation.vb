' Builds the definition of a stored procedure that finds TableRelation rows connecting two tables
' given by name, in either direction. GetStoredProcedureInfo returns the name, the parameter list
' and a body with three branches chosen by @relationType. Every branch joins Table twice, once as
' source and once as destination, and matches the name pair both ways round. Branches that honour
' column filters also keep the column names tied to their own table.
Imports System.Text
Imports CynoDor.Data.DataTools

Namespace StoredProcedures
Public Class GetTableRelation

    Public Const PROC_NAME As String = "GetTableRelation"

    Public Shared Function GetStoredProcedureInfo() As StoredProcedureInfo

        Dim result As New StoredProcedureInfo
        result.Name = PROC_NAME

        Dim tSql As New StringBuilder
        tSql.AppendLine("	-- Add the parameters for the stored procedure here")
        ' Only @tab1 is required. All other parameters default to NULL. @multiJoin, @typ2 and
        ' @linkID are declared but never read by the body.
        tSql.AppendLine("	@tab1 nvarchar(50),")
        tSql.AppendLine("	@tab2 nvarchar(50) = NULL,")
        tSql.AppendLine("	@col1 nvarchar(50) = NULL,")
        tSql.AppendLine("	@col2 nvarchar(50) = NULL,")
        tSql.AppendLine("	@relationType nvarchar(50) = NULL,")
        tSql.AppendLine("	@multiJoin nvarchar(50) = NULL,")
        tSql.AppendLine("	@typ2 nvarchar(50) = NULL,")
        tSql.AppendLine("	@linkID int = NULL")
        result.Params = tSql.ToString

        tSql = New StringBuilder
        tSql.AppendLine("BEGIN")
        tSql.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        tSql.AppendLine(" -- interfering with SELECT statements.")
        tSql.AppendLine(" SET NOCOUNT ON;")
        tSql.AppendLine("")
        tSql.AppendLine(" -- Insert statements for procedure here")
        ' Each PRINT writes a message, not a result set, so the single SELECT below stays the
        ' procedure's only result. The optional lines print only when their value is set.
        tSql.AppendLine(" PRINT N'Table1: ' + @tab1;")
        tSql.AppendLine(" IF @tab2 IS NOT NULL PRINT N'Table2: ' + @tab2;")
        tSql.AppendLine(" IF @col1 IS NOT NULL PRINT N'Column1: ' + @col1;")
        tSql.AppendLine(" IF @col2 IS NOT NULL PRINT N'Column2: ' + @col2;")
        tSql.AppendLine(" IF @relationType IS NOT NULL PRINT N'RelationType: ' + @relationType;")
        ' No relation type means the type column is ignored. The inner test then decides whether
        ' the column names narrow the match.
        tSql.AppendLine(" IF @relationType Is NULL")
        tSql.AppendLine("     BEGIN")
        ' With both column filters absent, any relation between the two tables qualifies. Under
        ' the default ANSI_NULLS setting a NULL @tab2 never equals a name, so this query returns
        ' no rows when @tab2 is omitted.
        tSql.AppendLine("         IF @col1 Is NULL AND @col2 Is NULL")
        tSql.AppendLine("             BEGIN")
        tSql.AppendLine("                 --PRINT N'1'")
        tSql.AppendLine("                 SELECT [dbo].[TableRelation].* FROM [dbo].[TableRelation]")
        tSql.AppendLine("                     INNER JOIN [dbo].[Table] AS [SourceTable] ON [dbo].[TableRelation].[SourceTableID] = [SourceTable].[TableID]")
        tSql.AppendLine("                     INNER JOIN [dbo].[Table] AS [DestinationTable] ON [dbo].[TableRelation].[DestinationTableID] = [DestinationTable].[TableID]")
        tSql.AppendLine("                     WHERE ((([SourceTable].[Name] = @tab1) AND ([DestinationTable].[Name] = @tab2)) OR (([SourceTable].[Name] = @tab2) AND ([DestinationTable].[Name] = @tab1)))")
        tSql.AppendLine("             End")
        tSql.AppendLine("         ELSE")
        tSql.AppendLine("             BEGIN")
        tSql.AppendLine("                 SELECT [dbo].[TableRelation].* FROM [dbo].[TableRelation]")
        tSql.AppendLine("                     INNER JOIN [dbo].[Table] AS [SourceTable] ON [dbo].[TableRelation].[SourceTableID] = [SourceTable].[TableID]")
        tSql.AppendLine("                     INNER JOIN [dbo].[Table] AS [DestinationTable] ON [dbo].[TableRelation].[DestinationTableID] = [DestinationTable].[TableID]")
        tSql.AppendLine("                     WHERE")
        ' Each column filter stays with its own table. For example, with @tab1 = 'Order', @col1 =
        ' 'CustomerID' and @tab2 = 'Customer', a relation qualifies if Order is the source with
        ' SourceColumn CustomerID, or if Order is the destination with DestinationColumn
        ' CustomerID. A NULL filter matches any column on that side.
        tSql.AppendLine("                     ((([SourceTable].[Name] = @tab1 AND (@col1 IS NULL OR [SourceColumn] = @col1))")
        tSql.AppendLine("                     AND ([DestinationTable].[Name] = @tab2 AND (@col2 IS NULL OR [DestinationColumn] = @col2)))")
        tSql.AppendLine("                     OR (([SourceTable].[Name] = @tab2 AND (@col2 IS NULL OR [SourceColumn] = @col2))")
        tSql.AppendLine("                     AND ([DestinationTable].[Name] = @tab1 AND (@col1 IS NULL OR [DestinationColumn] = @col1))))")
        tSql.AppendLine("")
        tSql.AppendLine("             End")
        tSql.AppendLine("     End")
        ' The test is case-insensitive through UPPER. This branch ignores @col1 and @col2
        ' entirely, so a JOIN or MULTIJOIN relation matches on table names and type alone. The
        ' WHERE clause compares RelationType to the parameter as passed.
        tSql.AppendLine(" ELSE IF UPPER(@relationType) = N'JOIN' OR UPPER(@relationType) = N'MULTIJOIN'")
        tSql.AppendLine("     BEGIN")
        tSql.AppendLine("         --PRINT N'2';")
        tSql.AppendLine("         SELECT [dbo].[TableRelation].* FROM [dbo].[TableRelation]")
        tSql.AppendLine("             INNER JOIN [dbo].[Table] AS [SourceTable] ON [dbo].[TableRelation].[SourceTableID] = [SourceTable].[TableID]")
        tSql.AppendLine("             INNER JOIN [dbo].[Table] AS [DestinationTable] ON [dbo].[TableRelation].[DestinationTableID] = [DestinationTable].[TableID]")
        tSql.AppendLine("             WHERE [TableRelation].[RelationType] = @relationType AND ((([SourceTable].[Name] = @tab1) AND ([DestinationTable].[Name] = @tab2)) OR (([SourceTable].[Name] = @tab2) AND ([DestinationTable].[Name] = @tab1)))")
        tSql.AppendLine("")
        tSql.AppendLine("     End")
        ' Any other non-null relation type reaches this branch. It combines the type filter with
        ' the same both-direction, per-side column filtering used when no type is given.
        tSql.AppendLine(" ELSE")
        tSql.AppendLine("     BEGIN")
        tSql.AppendLine("         --PRINT N'3';")
        tSql.AppendLine("         SELECT [dbo].[TableRelation].* FROM [dbo].[TableRelation]")
        tSql.AppendLine("             INNER JOIN [dbo].[Table] AS [SourceTable] ON [dbo].[TableRelation].[SourceTableID] = [SourceTable].[TableID]")
        tSql.AppendLine("             INNER JOIN [dbo].[Table] AS [DestinationTable] ON [dbo].[TableRelation].[DestinationTableID] = [DestinationTable].[TableID]")
        tSql.AppendLine("             WHERE [TableRelation].[RelationType] = @relationType AND")
        tSql.AppendLine("             ((([SourceTable].[Name] = @tab1 AND (@col1 IS NULL OR [SourceColumn] = @col1))")
        tSql.AppendLine("             AND ([DestinationTable].[Name] = @tab2 AND (@col2 IS NULL OR [DestinationColumn] = @col2)))")
        tSql.AppendLine("             OR (([SourceTable].[Name] = @tab2 AND (@col2 IS NULL OR [SourceColumn] = @col2))")
        tSql.AppendLine("             AND ([DestinationTable].[Name] = @tab1 AND (@col1 IS NULL OR [DestinationColumn] = @col1))))")
        tSql.AppendLine("")
        tSql.AppendLine("     End")
        tSql.AppendLine("")
        tSql.AppendLine("End")
        result.SQL = tSql.ToString

        Return result

    End Function

End Class
End Namespace
