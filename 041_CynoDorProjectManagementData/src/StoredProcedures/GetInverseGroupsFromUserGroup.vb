' Builds the definition of a stored procedure that lists every group not linked to a given user
' group. GetStoredProcedureInfo fills a StoredProcedureInfo with the procedure name, the parameter
' declaration text and the body text. The body takes all groups and subtracts those reachable from
' the user group through GroupUserGroup.
Imports System.Text
Imports CynoDor.Data.DataTools

Namespace StoredProcedures
Public Class GetInverseGroupsFromUserGroup

    Public Const PROC_NAME As String = "GetInverseGroupsFromUserGroup"

    Public Shared Function GetStoredProcedureInfo() As StoredProcedureInfo

        Dim result As New StoredProcedureInfo
        result.Name = PROC_NAME

        Dim tSql As New StringBuilder
        tSql.AppendLine("	-- Add the parameters for the stored procedure here")
        tSql.AppendLine("	@usergroupID uniqueidentifier")
        result.Params = tSql.ToString

        tSql = New StringBuilder
        tSql.AppendLine("BEGIN")
        tSql.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        tSql.AppendLine(" -- interfering with SELECT statements.")
        tSql.AppendLine(" SET NOCOUNT ON;")
        tSql.AppendLine("")
        tSql.AppendLine(" -- Insert statements for procedure here")
        tSql.AppendLine(" SELECT dbo.[Group].*")
        tSql.AppendLine(" FROM dbo.[Group]")
        ' EXCEPT compares whole rows of Group, so a group is dropped only if it appears in the
        ' subquery. EXCEPT also removes duplicates from the result. If @usergroupID matches no
        ' links, the subquery is empty and every group comes back, sorted by Name.
        tSql.AppendLine(" EXCEPT")
        tSql.AppendLine(" (SELECT DISTINCT dbo.[Group].*")
        tSql.AppendLine(" FROM dbo.[UserGroup] INNER JOIN")
        tSql.AppendLine("     dbo.[GroupUserGroup] ON dbo.[UserGroup].[UserGroupID] = dbo.[GroupUserGroup].[UserGroupID] INNER JOIN")
        tSql.AppendLine("     dbo.[Group] ON dbo.[GroupUserGroup].[GroupID] = dbo.[Group].[GroupID]")
        tSql.AppendLine(" WHERE dbo.[UserGroup].[UserGroupID] = @usergroupID)")
        tSql.AppendLine(" ORDER BY dbo.[Group].Name")
        tSql.AppendLine("END")
        result.SQL = tSql.ToString

        Return result

    End Function

End Class
End Namespace
