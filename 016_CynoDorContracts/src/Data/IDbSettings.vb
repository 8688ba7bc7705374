' Read-only connection settings exposed by IDatabase.DbSet: server, database, credentials or
' integrated security, extra name/value pairs held as nested DbParameter objects, and an integer
' AutoId.
Imports System.Collections.Generic

Namespace Data
  <CLSCompliant(True)>
  Public Interface IDbSettings
    ReadOnly Property Server As String
    ReadOnly Property Database As String
    ReadOnly Property UserName As String
    ReadOnly Property Password As String
    ReadOnly Property IntegratedSecurity As Boolean
    ReadOnly Property AdditionalParameters As List(Of DbParameter)
    ReadOnly Property AutoId As Integer
    Class DbParameter
      Public Property Name As String
      Public Property Value As String
      Public Sub New(name As String, value As String)
        _Name = name
        _Value = value
      End Sub
    End Class
  End Interface
End Namespace
