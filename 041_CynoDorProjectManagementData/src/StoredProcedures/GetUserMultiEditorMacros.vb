' Builds a SQL Server stored procedure that returns only Type 6 macros available to one user
' within groups passed as XML. GetStoredProcedureInfo stores the procedure name, the parameter
' text and the body text in a StoredProcedureInfo. Inside the procedure, the XML becomes a table
' variable of group IDs, which every branch joins on through GroupMacro. Four SELECTs joined by
' UNION cover direct user assignment, user-group membership and macros without a user assignment.
' No table-relation filtering is applied.
Imports CynoDor.Data.DataTools


Namespace StoredProcedures
    Public Class GetUserMultiEditorMacros
        Public Const PROC_NAME As String = "GetUserMultiEditorMacros"

        Public Shared Function GetStoredProcedureInfo() As StoredProcedureInfo
            Dim sInfo As New StoredProcedureInfo()
            sInfo.Name = GetUserMultiEditorMacros.PROC_NAME
            Dim s As New System.Text.StringBuilder()
            ' This SQL comment line becomes part of the parameter declaration text. It is harmless
            ' because the -- comments out only its own line.
            s.AppendLine(vbTab & "-- Add the parameters for the stored procedure here")
            s.AppendLine(vbTab & "@userID uniqueidentifier,")
            s.AppendLine(vbTab & "@groupIDs XML")

            sInfo.Params = s.ToString()

            Dim sql As New System.Text.StringBuilder()
            sql.AppendLine("BEGIN")
            sql.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
            sql.AppendLine(" -- interfering with SELECT statements.")
            sql.AppendLine(" SET NOCOUNT ON;")
            sql.AppendLine("")
            sql.AppendLine(" -- Insert statements for procedure here")
            sql.AppendLine("")
            sql.AppendLine(" DECLARE @userName nvarchar(50);")
            sql.AppendLine(" SELECT @userName = [Name] FROM [User] WHERE [UserID] = @userID;")
            ' Prints the user's name as a message only. A missing user leaves @userName NULL and
            ' does not affect the returned rows.
            sql.AppendLine(" PRINT N'User:  ' + @userName;")
            sql.AppendLine("")
            sql.AppendLine(" DECLARE @tblGroups TABLE ([GroupID] uniqueidentifier);")
            sql.AppendLine("")
            ' Each Groups/Group node contributes its GroupID child as one row. For example, three
            ' Group elements give three rows, and a macro in any of them can pass the joins.
            sql.AppendLine(" INSERT INTO @tblGroups ([GroupID]) (SELECT a.b.query('GroupID').value('.','uniqueidentifier') AS GroupID")
            sql.AppendLine("                     FROM @groupIDs.nodes('Groups/Group') a(b));")
            sql.AppendLine("")
            ' Direct branch: macros with a MacroUser row for this user, in a passed group, with
            ' Type 6.
            sql.AppendLine(" SELECT [Macro].* FROM [Macro]")
            sql.AppendLine("     INNER JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
            sql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].[MacroID]")
            sql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
            sql.AppendLine("     WHERE [MacroUser].[UserID] = @userID")
            sql.AppendLine("     AND [Macro].[Type] = 6")
            ' UNION drops duplicate rows, so a macro found by more than one branch appears once.
            sql.AppendLine(" UNION")
            ' Membership branch: macros assigned through MacroUserGroup to a user group that
            ' UserUserGroup says contains this user.
            sql.AppendLine(" SELECT [Macro].* FROM [Macro]")
            sql.AppendLine("     INNER JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
            sql.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
            sql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
            sql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
            sql.AppendLine("     WHERE [UserUserGroup].[UserID] = @userID")
            sql.AppendLine("     AND [Macro].[Type] = 6")
            sql.AppendLine(" UNION")
            ' Unassigned branch: macros with no MacroUser row, or one for this user, with Type 6,
            ' minus those in the NOT IN subquery.
            sql.AppendLine(" SELECT [Macro].* FROM [Macro]")
            sql.AppendLine("     LEFT JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
            sql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
            sql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
            sql.AppendLine("     WHERE ([MacroUser].[MacroUserID] IS NULL OR [MacroUser].[UserID] = @userID)")
            sql.AppendLine("     AND [Macro].[Type] = 6 AND [Macro].[MacroID]  NOT IN ")
            ' The subquery has no Type filter and no user filter on UserUserGroup. It excludes any
            ' macro tied to a user group with members, even when the user is not one of those
            ' members.
            sql.AppendLine("     (SELECT DISTINCT [Macro].MacroID FROM [Macro]")
            sql.AppendLine("     LEFT JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
            sql.AppendLine("     LEFT JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
            sql.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
            sql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
            sql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
            sql.AppendLine("     WHERE (([MacroUser].[MacroUserID] IS NULL)  OR ([MacroUser].[UserID] = @userID)))")
            sql.AppendLine(" UNION")
            ' Second membership branch: macros whose user group includes the user, again limited
            ' to Type 6 and the passed groups.
            sql.AppendLine(" SELECT [Macro].* FROM [Macro]")
            sql.AppendLine("     LEFT JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
            sql.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
            sql.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
            sql.AppendLine("     INNER JOIN @tblGroups AS [tmpGroups] ON [GroupMacro].[GroupID] = [tmpGroups].[GroupID]")
            sql.AppendLine("     WHERE ([MacroUserGroup].[MacroUserGroupID] IS NULL OR [UserUserGroup].[UserID] = @userID)")
            sql.AppendLine("     AND [Macro].[Type] = 6")
            ' Sorting covers the whole UNION result but uses only Sort, so macros with equal Sort
            ' values come back in no guaranteed order.
            sql.AppendLine("     ORDER BY [Macro].[Sort]")
            sql.AppendLine("")
            sql.AppendLine("End")
            sInfo.SQL = sql.ToString()

            Return sInfo
        End Function
    End Class
End Namespace
