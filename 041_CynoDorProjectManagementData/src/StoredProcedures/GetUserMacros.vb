' Builds the definition of a stored procedure that returns the macros visible to a user within a
' set of currently selected groups. A macro can be bound to users (MacroUser), to user groups
' (MacroUserGroup, resolved to members through UserUserGroup) and to groups (GroupMacro). The body
' shreds the group list into a table variable, then UNIONs seven queries that each cover one
' combination of user binding and group binding. UNION removes macros found by more than one
' query. The final ORDER BY sorts the combined result by Sort.
Imports System.Text
Imports CynoDor.Data.DataTools

Namespace StoredProcedures
Public Class GetUserMacros

    Public Const ProcName As String = "GetUserMacros"

    Public Shared Function GetStoredProcedureInfo() As StoredProcedureInfo

        Dim result As New StoredProcedureInfo
        result.Name = ProcName

        Dim tSql As New StringBuilder
        ' @groupIDs uses the same Groups/Group/GroupID XML shape as GetTableRelationsOfGroups.
        tSql.AppendLine("	@userID uniqueidentifier,")
        tSql.AppendLine("	@groupIDs XML")
        result.Params = tSql.ToString

        tSql = New StringBuilder
        tSql.AppendLine("BEGIN")
        tSql.AppendLine("")
        tSql.AppendLine(" SET NOCOUNT ON;")
        tSql.AppendLine("")
        tSql.AppendLine(" DECLARE @userName nvarchar(50);")
        tSql.AppendLine(" SELECT @userName = [Name] FROM [User] WHERE [UserID] = @userID;")
        tSql.AppendLine(" PRINT N'User:  ' + @userName;")
        tSql.AppendLine("")
        tSql.AppendLine(" DECLARE @tblGroups TABLE ([GroupID] uniqueidentifier);")
        tSql.AppendLine("")
        ' With NULL or empty XML the table variable stays empty. Then only the queries that
        ' require no GroupMacro row can return macros.
        tSql.AppendLine(" INSERT INTO @tblGroups ([GroupID]) (SELECT a.b.query('GroupID').value('.','uniqueidentifier') AS GroupID")
        tSql.AppendLine("                     FROM @groupIDs.nodes('Groups/Group') a(b));")
        tSql.AppendLine("")
        tSql.AppendLine(" -- kein Benutzer, keine Gruppe")
        ' The LEFT JOINs together with the IS NULL tests keep only macros that have no user,
        ' user-group or group binding at all. Such a macro is returned for every user. A macro
        ' with any MacroUser row produces a non-null UserID and is dropped here.
        tSql.AppendLine(" SELECT [Macro].* FROM [Macro]")
        tSql.AppendLine("     LEFT JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
        tSql.AppendLine("     LEFT JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].[MacroID]")
        tSql.AppendLine("     LEFT JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
        tSql.AppendLine("     WHERE ([MacroUser].[UserID] IS NULL AND [MacroUserGroup].[MacroUserGroupID] IS NULL) AND [GroupMacro].[GroupID] IS NULL")
        tSql.AppendLine(" UNION")
        tSql.AppendLine(" -- aktueller Benutzer, keine Gruppe")
        ' Keeps macros bound directly to @userID that have no GroupMacro row. The next query does
        ' the same for macros reached through a user group the user belongs to.
        tSql.AppendLine(" SELECT [Macro].* FROM [Macro]")
        tSql.AppendLine("     INNER JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
        tSql.AppendLine("     LEFT JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].[MacroID]")
        tSql.AppendLine("     WHERE [MacroUser].[UserID] = @userID AND [GroupMacro].[GroupID] IS NULL")
        tSql.AppendLine(" UNION")
        tSql.AppendLine(" -- aktueller Benutzer über Benutzergruppe, keine Gruppe")
        tSql.AppendLine(" SELECT [Macro].* FROM [Macro]")
        tSql.AppendLine("     INNER JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
        tSql.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
        tSql.AppendLine("     LEFT JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].[MacroID]")
        tSql.AppendLine("     WHERE [UserUserGroup].[UserID] = @userID AND [GroupMacro].[GroupID] IS NULL")
        tSql.AppendLine(" UNION")
        tSql.AppendLine(" -- aktueller Benutzer, aktuelle Gruppen")
        ' Keeps group-bound macros whose group is among the selected ones and which are also bound
        ' to the user, directly here and through user-group membership in the following query.
        tSql.AppendLine(" SELECT [Macro].* FROM [Macro]")
        tSql.AppendLine("     INNER JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
        tSql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].[MacroID]")
        tSql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
        tSql.AppendLine("     WHERE [MacroUser].[UserID] = @userID")
        tSql.AppendLine(" UNION")
        tSql.AppendLine(" -- aktueller Benutzer über Benutzergruppe, aktuelle Gruppen")
        tSql.AppendLine(" SELECT [Macro].* FROM [Macro]")
        tSql.AppendLine("     INNER JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
        tSql.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
        tSql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
        tSql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
        tSql.AppendLine("     WHERE [UserUserGroup].[UserID] = @userID")
        tSql.AppendLine(" UNION")
        tSql.AppendLine(" -- kein Benutzer oder aktueller Benutzer, aktuelle Gruppen")
        ' Keeps macros in a selected group that have no MacroUser row or one for @userID. The NOT
        ' IN subquery removes those of them that also have a MacroUserGroup row whose user group
        ' has members in UserUserGroup, under the same user condition. Those macros are left to
        ' the next query, which tests user-group membership instead.
        tSql.AppendLine(" SELECT [Macro].* FROM [Macro]")
        tSql.AppendLine("     LEFT JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
        tSql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
        tSql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
        tSql.AppendLine("     WHERE ([MacroUser].[MacroUserID] IS NULL OR [MacroUser].[UserID] = @userID)")
        tSql.AppendLine("     AND [Macro].[MacroID]  NOT IN ")
        tSql.AppendLine("     (SELECT DISTINCT [Macro].MacroID FROM [Macro]")
        tSql.AppendLine("     LEFT JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
        tSql.AppendLine("     LEFT JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
        tSql.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
        tSql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
        tSql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
        tSql.AppendLine("     WHERE (([MacroUser].[MacroUserID] IS NULL)  OR ([MacroUser].[UserID] = @userID)))")
        tSql.AppendLine(" UNION")
        tSql.AppendLine(" -- kein Benutzer oder aktueller Benutzer über Benutzergruppe, aktuelle Gruppen")
        ' Keeps macros in a selected group that are joined through MacroUserGroup to
        ' UserUserGroup. A row passes if its MacroUserGroupID is NULL or the member is @userID.
        tSql.AppendLine(" SELECT [Macro].* FROM [Macro]")
        tSql.AppendLine("     LEFT JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
        tSql.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
        tSql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
        tSql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
        tSql.AppendLine("     WHERE ([MacroUserGroup].[MacroUserGroupID] IS NULL OR [UserUserGroup].[UserID] = @userID)")
        ' In a UNION this ORDER BY applies to the whole combined result, not just the last query.
        tSql.AppendLine("     ORDER BY [Macro].[Sort]")
        tSql.AppendLine("")
        tSql.AppendLine("End")
        result.SQL = tSql.ToString

        Return result

    End Function

End Class
End Namespace
