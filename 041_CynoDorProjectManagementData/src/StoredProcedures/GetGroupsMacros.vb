' Builds a stored procedure that takes a list of group IDs as XML and returns every macro assigned
' to any of those groups, each macro once, ordered by Sort then Name.
Imports System.Text

Namespace StoredProcedures
Public Class GetGroupsMacros

    Public Const ProcName As String = "GetGroupsMacros"

    Public Shared Function GetStoredProcedureInfo() As Data.DataTools.StoredProcedureInfo
        Dim info As New Data.DataTools.StoredProcedureInfo

        info.Name = ProcName

        Dim builder As New StringBuilder
        ' Expected shape: a Groups root with Group elements, each holding one GroupID child.
        builder.AppendLine(vbTab & "@groupIDs XML")

        info.Params = builder.ToString

        builder = New StringBuilder
        builder.AppendLine("BEGIN")
        builder.AppendLine("")
        builder.AppendLine(" SET NOCOUNT ON;")
        builder.AppendLine("")
        builder.AppendLine(" DECLARE @tblGroups TABLE ([GroupID] uniqueidentifier);")
        builder.AppendLine("")
        ' Shreds the XML into a table variable, one row per Group element; an empty list yields no
        ' rows and so no macros.
        builder.AppendLine(" INSERT INTO @tblGroups ([GroupID]) (SELECT a.b.query('GroupID').value('.','uniqueidentifier') AS GroupID")
        builder.AppendLine("                     FROM @groupIDs.nodes('Groups/Group') a(b));")
        builder.AppendLine("")
        builder.AppendLine(" -- alle Makros zu den Gruppen")
        ' DISTINCT collapses a macro that belongs to two of the listed groups into one row.
        builder.AppendLine(" SELECT DISTINCT [Macro].* FROM [Macro]")
        builder.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].[MacroID]")
        builder.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
        builder.AppendLine("     ORDER BY [Macro].[Sort], [Macro].[Name]")
        builder.AppendLine("")
        builder.AppendLine("End")

        info.SQL = builder.ToString

        Return info
    End Function

End Class
End Namespace
