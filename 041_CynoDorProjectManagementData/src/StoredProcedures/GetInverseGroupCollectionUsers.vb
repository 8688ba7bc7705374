' Builds a stored procedure that returns every user not linked to the given group collection,
' computed as all users EXCEPT those joined to GroupCollection rows with that ID.
Imports System.Text

Namespace StoredProcedures
Public Class GetInverseGroupCollectionUsers

    Public Const PROC_NAME As String = "GetInverseGroupCollectionUsers"

    Public Shared Function GetStoredProcedureInfo() As Data.DataTools.StoredProcedureInfo
        Dim info As New Data.DataTools.StoredProcedureInfo

        info.Name = PROC_NAME

        Dim builder As New StringBuilder
        builder.AppendLine(vbTab & "-- Add the parameters for the stored procedure here")
        ' Required; there is no default value.
        builder.AppendLine(vbTab & "@gcID uniqueidentifier")

        info.Params = builder.ToString

        builder = New StringBuilder
        builder.AppendLine("BEGIN")
        builder.AppendLine(" -- SET NOCOUNT ON added to prevent extra result sets from")
        builder.AppendLine(" -- interfering with SELECT statements.")
        builder.AppendLine(" SET NOCOUNT ON;")
        builder.AppendLine("")
        builder.AppendLine(" -- Insert statements for procedure here")
        builder.AppendLine(" SELECT dbo.[User].*")
        builder.AppendLine(" FROM dbo.[User]")
        ' EXCEPT compares whole rows and returns distinct ones; an ID with no GroupCollection rows
        ' returns all users.
        builder.AppendLine(" EXCEPT")
        builder.AppendLine(" SELECT DISTINCT dbo.[User].*")
        builder.AppendLine(" FROM dbo.[GroupCollection] INNER JOIN")
        builder.AppendLine("     dbo.[User] ON dbo.[GroupCollection].[UserID] = dbo.[User].[UserID]")
        builder.AppendLine(" WHERE dbo.[GroupCollection].[GroupCollectionID] = @gcID")
        ' No ORDER BY, so the row order is not guaranteed.
        builder.AppendLine("END")

        info.SQL = builder.ToString

        Return info
    End Function

End Class
End Namespace
