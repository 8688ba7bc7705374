' Builds a stored procedure that returns the macros of one group visible to one user. Four SELECTs
' are joined with UNION, and each picks macros of the group by a different rule: direct user
' assignment, assignment to one of the user's user groups, no conflicting user assignment, and a
' user-group filter. UNION removes rows found by several rules.
Imports System.Text

Namespace StoredProcedures
Public Class GetGroupMacro

#Region "Konstanten"

    Public Const ProcName As String = "GetGroupMacro"

#End Region

#Region "Methoden"

    Public Shared Function GetStoredProcedureInfo() As Data.DataTools.StoredProcedureInfo
        Dim info As New Data.DataTools.StoredProcedureInfo

        info.Name = ProcName

        Dim builder As New StringBuilder
        builder.AppendLine(vbTab & "@groupID uniqueidentifier,")
        ' Neither parameter has a default, so callers must pass both IDs.
        builder.AppendLine(vbTab & "@userID uniqueidentifier")

        info.Params = builder.ToString

        builder = New StringBuilder
        builder.AppendLine("BEGIN")
        builder.AppendLine("")
        builder.AppendLine(" SET NOCOUNT ON;")
        builder.AppendLine("")
        builder.AppendLine(" DECLARE @userName nvarchar(50);")
        builder.AppendLine(" SELECT @userName = [Name] FROM [User] WHERE [UserID] = @userID;")
        ' The two PRINT statements only emit messages with the user and group names; they add no
        ' result sets.
        builder.AppendLine(" PRINT N'User:  ' + @userName;")
        builder.AppendLine("")
        builder.AppendLine(" DECLARE @groupName nvarchar(50);")
        builder.AppendLine(" SELECT @groupName = [Name] FROM [Group] WHERE [GroupID] = @groupID;")
        builder.AppendLine(" PRINT N'Gruppe: ' + @groupName;")
        builder.AppendLine("")
        ' First branch: the macro has a MacroUser row for this user and belongs to the group.
        builder.AppendLine(" SELECT [Macro].* FROM [Macro]")
        builder.AppendLine("     INNER JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
        builder.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
        builder.AppendLine("     WHERE [GroupMacro].[GroupID] = @groupID AND [MacroUser].[UserID] = @userID")
        builder.AppendLine(" UNION")
        ' Second branch: the macro is assigned through MacroUserGroup to a user group that has
        ' this user as a member.
        builder.AppendLine(" SELECT [Macro].* FROM [Macro]")
        builder.AppendLine("     INNER JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
        builder.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
        builder.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
        builder.AppendLine("     WHERE [GroupMacro].[GroupID] = @groupID AND [UserUserGroup].[UserID] = @userID")
        builder.AppendLine(" UNION")
        builder.AppendLine(" SELECT [Macro].* FROM [Macro]")
        ' Third branch: group macros with no MacroUser row at all, or with one for this user. It
        ' then removes every macro found by the subquery below. That subquery collects macros
        ' linked through MacroUserGroup to a user group with members, and having no MacroUser row
        ' or one for this user.
        builder.AppendLine("     LEFT JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
        builder.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
        builder.AppendLine("     WHERE [GroupMacro].[GroupID] = @groupID AND ([MacroUser].[MacroUserID] IS NULL OR [MacroUser].[UserID] = @userID)")
        builder.AppendLine("     AND [Macro].[MacroID]  NOT IN ")
        builder.AppendLine("     (SELECT DISTINCT [Macro].MacroID FROM [Macro]")
        builder.AppendLine("     LEFT JOIN [MacroUser] ON [Macro].[MacroID] = [MacroUser].[MacroID]")
        builder.AppendLine("     LEFT JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
        builder.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
        builder.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
        builder.AppendLine("     WHERE (([MacroUser].[MacroUserID] IS NULL)  OR ([MacroUser].[UserID] = @userID)))")
        builder.AppendLine(" UNION")
        ' Fourth branch: group macros joined through MacroUserGroup and UserUserGroup, kept when
        ' the MacroUserGroup key is NULL or the user-group member is this user.
        builder.AppendLine(" SELECT [Macro].* FROM [Macro]")
        builder.AppendLine("     LEFT JOIN [MacroUserGroup] ON [Macro].[MacroID] = [MacroUserGroup].[MacroID]")
        builder.AppendLine("     INNER JOIN [UserUserGroup] ON [MacroUserGroup].[UserGroupID] = [UserUserGroup].[UserGroupID]")
        builder.AppendLine("     INNER JOIN [GroupMacro] ON [Macro].[MacroID] = [GroupMacro].MacroID")
        builder.AppendLine("     WHERE [GroupMacro].[GroupID] = @groupID AND ([MacroUserGroup].[MacroUserGroupID] IS NULL OR [UserUserGroup].[UserID] = @userID)")
        builder.AppendLine("")
        ' There is no ORDER BY, so the row order is not guaranteed.
        builder.AppendLine("END")

        info.SQL = builder.ToString

        Return info
    End Function

#End Region

End Class
End Namespace
