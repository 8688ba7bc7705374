' Builds a stored procedure that returns the macros of the given groups, keeping only those that
' can work within those groups. It first lists the table relations whose source and destination
' tables both belong to listed groups. It then unions macros of certain types that have no table
' relation with macros bound to one of those listed relations.
Imports System.Text

Namespace StoredProcedures
Public Class GetGroupsMacrosWithTableRelations

    Public Const ProcName As String = "GetGroupsMacrosWithTableRelations"

    Public Shared Function GetStoredProcedureInfo() As Data.DataTools.StoredProcedureInfo
        Dim info As New Data.DataTools.StoredProcedureInfo

        info.Name = ProcName

        Dim builder As New StringBuilder
        ' Same XML shape as for GetGroupsMacros: Groups/Group elements, each with a GroupID.
        builder.AppendLine(vbTab & "@groupIDs XML")

        info.Params = builder.ToString

        builder = New StringBuilder
        builder.AppendLine("BEGIN")
        builder.AppendLine("")
        builder.AppendLine(" SET NOCOUNT ON;")
        builder.AppendLine("")
        builder.AppendLine(" DECLARE @tblGroups TABLE ([GroupID] uniqueidentifier);")
        builder.AppendLine("")
        builder.AppendLine(" INSERT INTO @tblGroups ([GroupID]) (SELECT a.b.query('GroupID').value('.','uniqueidentifier') AS GroupID")
        builder.AppendLine("                     FROM @groupIDs.nodes('Groups/Group') a(b));")
        builder.AppendLine("")
        builder.AppendLine(" DECLARE @tblTableRelations TABLE ([TableRelationID] uniqueidentifier);")
        ' A relation qualifies only if both ends are in the list. Example: with only group A
        ' listed, a relation from a table of A to a table of group B is left out, and so are its
        ' macros.
        builder.AppendLine(" INSERT INTO @tblTableRelations ([TableRelationID]) (SELECT [TableRelation].[TableRelationID] FROM [TableRelation]")
        builder.AppendLine("                                         INNER JOIN" & vbTab & "[Table] AS Source ON TableRelation.SourceTableID = Source.TableID")
        builder.AppendLine("                                         INNER JOIN  @tblGroups AS grouplist ON Source.GroupID = grouplist.GroupID AND Source.GroupID = grouplist.GroupID")
        builder.AppendLine("                                         INNER JOIN  [Table] AS Destination ON TableRelation.DestinationTableID = Destination.TableID")
        builder.AppendLine("                                         INNER JOIN  @tblGroups AS grouplist2 ON Destination.GroupID = grouplist2.GroupID)")
        builder.AppendLine("")
        builder.AppendLine(" -- alle Macros zu den Gruppen die keine TableRelation haben und vom Typ MultiEditor oder MultiSQL sind")
        builder.AppendLine(" SELECT [Macro].* FROM [Macro]")
        builder.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].[MacroID]")
        builder.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
        ' Macros without a table relation are kept only when their Type is 4, 6 or 7; all others
        ' are dropped.
        builder.AppendLine("     WHERE [Macro].[TableRelationID] IS NULL AND [Macro].[Type] IN (4,6,7)")
        ' UNION removes a macro found through more than one listed group.
        builder.AppendLine(" UNION")
        builder.AppendLine(" -- alle Macros zu den Gruppen die eine TableRelation haben")
        builder.AppendLine(" SELECT [Macro].* FROM [Macro]")
        builder.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].[MacroID]")
        builder.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
        builder.AppendLine("     INNER JOIN @tblTableRelations as [tmpTableRelations] on [Macro].[TableRelationID] = [tmpTableRelations].[TableRelationID]")
        ' This ORDER BY sorts the whole union, by Sort then Name.
        builder.AppendLine("     ORDER BY [Macro].[Sort], [Macro].[Name]")
        builder.AppendLine("")
        builder.AppendLine("End")

        info.SQL = builder.ToString

        Return info
    End Function

End Class
End Namespace
