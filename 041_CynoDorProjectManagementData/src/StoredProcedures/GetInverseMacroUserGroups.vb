Imports System.Text
Imports CynoDor.Data.DataTools

Namespace StoredProcedures
''' <summary>
''' Builds the definition of a stored procedure that lists the user groups not linked to a given
''' macro. Only the text is produced here.
''' </summary>
Public Class GetInverseMacroUserGroups

    ''' <summary>
    ''' This is the same name that GetStoredProcedureInfo assigns to Name, kept public for callers.
    ''' </summary>
    Public Const PROC_NAME As String = "GetInverseMacroUserGroups"

    ''' <summary>
    ''' Creates a StoredProcedureInfo and sets Name, the parameter text (Params) and the body text
    ''' (SQL). A separate builder is used for each text part.
    ''' </summary>
    Public Shared Function GetStoredProcedureInfo() As StoredProcedureInfo

        Dim result As New StoredProcedureInfo
        result.Name = PROC_NAME

        Dim tSql As New StringBuilder
        tSql.AppendLine("	-- Add the parameters for the stored procedure here")
        ' The macro GUID is named @macroID here. The WHERE clause uses this exact name, unlike the
        ' @macID in the sibling users procedure.
        tSql.AppendLine("	@macroID uniqueidentifier")
        result.Params = tSql.ToString

        tSql = New StringBuilder
        tSql.AppendLine("BEGIN")
        tSql.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        tSql.AppendLine(" -- interfering with SELECT statements.")
        tSql.AppendLine(" SET NOCOUNT ON;")
        tSql.AppendLine("")
        tSql.AppendLine(" -- Insert statements for procedure here")
        ' Both sides select UserGroup.*, so the rows of the two sides have matching columns for
        ' the EXCEPT comparison.
        tSql.AppendLine(" SELECT dbo.[UserGroup].*")
        tSql.AppendLine(" FROM dbo.[UserGroup]")
        ' EXCEPT drops every linked user group and returns distinct rows. An unknown @macroID
        ' returns all user groups. Row order is not fixed.
        tSql.AppendLine(" EXCEPT")
        tSql.AppendLine(" SELECT DISTINCT dbo.[UserGroup].*")
        tSql.AppendLine(" FROM dbo.[Macro] INNER JOIN")
        tSql.AppendLine("     dbo.[MacroUserGroup] ON dbo.[Macro].[MacroID] = dbo.[MacroUserGroup].[MacroID] INNER JOIN")
        tSql.AppendLine("     dbo.[UserGroup] ON dbo.[MacroUserGroup].[UserGroupID]   = dbo.[UserGroup].[UserGroupID]")
        ' For example, if user groups G1, G2 and G3 exist and MacroUserGroup links only G3 to the
        ' macro, the procedure returns G1 and G2.
        tSql.AppendLine(" WHERE dbo.[Macro].[MacroID] = @macroID")
        tSql.AppendLine("END")
        result.SQL = tSql.ToString

        Return result

    End Function

End Class
End Namespace
