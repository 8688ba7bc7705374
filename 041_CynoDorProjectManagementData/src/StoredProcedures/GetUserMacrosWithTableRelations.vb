' Builds the name, parameter text and body text of a SQL Server stored procedure that returns the
' macros one user may use within a set of groups passed as XML. GetStoredProcedureInfo only
' assembles strings into a StoredProcedureInfo and does not run anything. Inside the procedure,
' the XML is first shredded into a table variable of group IDs. A second table variable then
' collects the table relations whose tables lie in those groups. Five SELECTs joined by UNION pick
' macros by direct user assignment, by user-group membership or by having no assignment.
Imports CynoDor.Data.DataTools


Namespace StoredProcedures
    Public Class GetUserMacrosWithTableRelations
        Public Const ProcName As String = "GetUserMacrosWithTableRelations"
        Public Shared Function GetStoredProcedureInfo() As StoredProcedureInfo
            Dim spi As New StoredProcedureInfo()
            spi.Name = GetUserMacrosWithTableRelations.ProcName

            Dim params As New System.Text.StringBuilder()
            ' Parameters are kept as raw declaration text, one per line with a leading tab, and
            ' are joined verbatim. The comma after @userID is therefore required, and the last
            ' line must have none.
            params.AppendLine(vbTab & "@userID uniqueidentifier,")
            params.AppendLine(vbTab & "@groupIDs XML")
            spi.Params = params.ToString()

            Dim sql As New System.Text.StringBuilder()
            sql.AppendLine("BEGIN")
            sql.AppendLine("")
            ' Suppresses the row-count messages from the two INSERTs, so the caller sees only the
            ' final result set.
            sql.AppendLine(" SET NOCOUNT ON;")
            sql.AppendLine("")
            sql.AppendLine(" DECLARE @userName nvarchar(50);")
            ' The name lookup feeds only the PRINT message and never the result. If no User row
            ' matches, @userName stays NULL.
            sql.AppendLine(" SELECT @userName = [Name] FROM [User] WHERE [UserID] = @userID;")
            sql.AppendLine(" PRINT N'User:  ' + @userName;")
            sql.AppendLine("")
            sql.AppendLine(" DECLARE @tblGroups TABLE ([GroupID] uniqueidentifier);")
            sql.AppendLine("")
            ' Expects XML shaped as Groups/Group/GroupID, and each Group node yields one row. For
            ' example, two Group elements each holding a GroupID give @tblGroups two rows.
            sql.AppendLine(" INSERT INTO @tblGroups ([GroupID]) (SELECT a.b.query('GroupID').value('.','uniqueidentifier') AS GroupID")
            sql.AppendLine("                     FROM @groupIDs.nodes('Groups/Group') a(b));")
            sql.AppendLine("")
            sql.AppendLine(" DECLARE @tblTableRelations TABLE ([TableRelationID] uniqueidentifier);")
            ' A relation is kept only when both its source table and its destination table belong
            ' to a passed group. For example, a source in group A and a destination in group B
            ' survive only if both A and B were passed.
            sql.AppendLine(" INSERT INTO @tblTableRelations ([TableRelationID]) (SELECT [TableRelation].[TableRelationID] FROM [TableRelation]")
            sql.AppendLine("                                         INNER JOIN" & vbTab & "[Table] AS Source ON TableRelation.SourceTableID = Source.TableID")
            sql.AppendLine("                                         INNER JOIN  @tblGroups AS grouplist ON Source.GroupID = grouplist.GroupID AND Source.GroupID = grouplist.GroupID")
            sql.AppendLine("                                         INNER JOIN  [Table] AS Destination ON TableRelation.DestinationTableID = Destination.TableID")
            sql.AppendLine("                                         INNER JOIN  @tblGroups AS grouplist2 ON Destination.GroupID = grouplist2.GroupID)")
            sql.AppendLine("")
            ' First branch: macros assigned directly to the user through MacroUser and linked to a
            ' passed group. They must have no table relation and a Type of 4, 6 or 7.
            sql.AppendLine(" SELECT [Macro].* FROM [Macro]")
            sql.AppendLine("     INNER JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
            sql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].[MacroID]")
            sql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
            sql.AppendLine("     WHERE [MacroUser].[UserID] = @userID AND [Macro].[TableRelationID] IS NULL AND [Macro].[Type] IN (4,6,7)")
            ' UNION removes duplicate rows, so a macro matched by several branches is returned
            ' once.
            sql.AppendLine(" UNION")
            ' Second branch: directly assigned macros whose TableRelationID is in
            ' @tblTableRelations. This branch has no Type filter, and a NULL TableRelationID can
            ' never match the join.
            sql.AppendLine(" SELECT [Macro].* FROM [Macro]")
            sql.AppendLine("     INNER JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
            sql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].[MacroID]")
            sql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
            sql.AppendLine("     INNER JOIN @tblTableRelations as [tmpTableRelations] on [Macro].[TableRelationID] = [tmpTableRelations].[TableRelationID]")
            sql.AppendLine("     WHERE [MacroUser].[UserID] = @userID")
            sql.AppendLine(" UNION")
            ' Third branch: macros reached through MacroUserGroup and UserUserGroup where the user
            ' is a member of the macro's user group.
            sql.AppendLine(" SELECT [Macro].* FROM [Macro]")
            sql.AppendLine("     INNER JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
            sql.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
            sql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
            sql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
            sql.AppendLine("     INNER JOIN @tblTableRelations as [tmpTableRelations] on [Macro].[TableRelationID] = [tmpTableRelations].[TableRelationID]")
            sql.AppendLine("     WHERE [UserUserGroup].[UserID] = @userID")
            sql.AppendLine(" UNION")
            ' Fourth branch: macros with no MacroUser row, or with one for this user. It drops any
            ' macro returned by the NOT IN subquery.
            sql.AppendLine(" SELECT [Macro].* FROM [Macro]")
            sql.AppendLine("     LEFT JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
            sql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
            sql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
            sql.AppendLine("     INNER JOIN @tblTableRelations as [tmpTableRelations] on [Macro].[TableRelationID] = [tmpTableRelations].[TableRelationID]")
            sql.AppendLine("     WHERE ([MacroUser].[MacroUserID] IS NULL OR [MacroUser].[UserID] = @userID) AND [Macro].[MacroID]  NOT IN ")
            ' The subquery has no user filter on UserUserGroup. It lists every macro linked
            ' through MacroUserGroup to a user group that has any member, in the passed groups and
            ' relations.
            sql.AppendLine("     (SELECT DISTINCT [Macro].MacroID FROM [Macro]")
            sql.AppendLine("     LEFT JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
            sql.AppendLine("     LEFT JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
            sql.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
            sql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
            sql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
            sql.AppendLine("     INNER JOIN @tblTableRelations as [tmpTableRelations] on [Macro].[TableRelationID] = [tmpTableRelations].[TableRelationID]")
            sql.AppendLine("     WHERE (([MacroUser].[MacroUserID] IS NULL)  OR ([MacroUser].[UserID] = @userID)))")
            sql.AppendLine(" UNION")
            ' Fifth branch: macros whose user group contains the user, still limited to the passed
            ' groups and collected table relations.
            sql.AppendLine(" SELECT [Macro].* FROM [Macro]")
            sql.AppendLine("     LEFT JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
            sql.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
            sql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
            sql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
            sql.AppendLine("     INNER JOIN @tblTableRelations as [tmpTableRelations] on [Macro].[TableRelationID] = [tmpTableRelations].[TableRelationID]")
            sql.AppendLine("     WHERE ([MacroUserGroup].[MacroUserGroupID] IS NULL OR [UserUserGroup].[UserID] = @userID)")
            ' The ORDER BY applies to the whole UNION result, sorting by Sort and then by Name
            ' within equal Sort values.
            sql.AppendLine("     ORDER BY [Macro].[Sort], [Macro].[Name]")
            sql.AppendLine("")
            sql.AppendLine("End")

            ' The body runs from BEGIN to End, with the parameter text stored separately in
            ' Params.
            spi.SQL = sql.ToString()
            Return spi
        End Function

    End Class
End Namespace
