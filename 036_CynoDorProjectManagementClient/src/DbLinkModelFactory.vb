' Picks a database link model for the assigned DatabasePath. Each read of DbPathModel wraps the
' path in a new DbLinkSourceFromDbPath and builds the SQL Server, Oracle or Postgres model that
' matches its DatabaseType.
Option Explicit On
Option Strict On

Imports CynoDor.Project.Management.Client.PathManagement.ViewModel
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Project.ManagementData

Public Class DbLinkModelFactory

    Public Property DatabasePath As DatabasePath

    Public ReadOnly Property DbPathModel As DbLinkModelBase
        Get
            ' DatabasePath must be set before this is read. Any other type yields Nothing, which
            ' callers must handle. Only the SQL Server model gets the extra True argument.
            Select Case Me.DatabasePath.DatabaseType

                Case Global.CynoDor.Contracts.Gis.IGis.TableType.MsSql
                    Return New DbLinkModelSqlServer(New DbLinkSourceFromDbPath(Me.DatabasePath), True)
                Case Global.CynoDor.Contracts.Gis.IGis.TableType.Oracle
                    Return New DbLinkModelOracle(New DbLinkSourceFromDbPath(Me.DatabasePath))
                Case Global.CynoDor.Contracts.Gis.IGis.TableType.Postgre
                    Return New DbLinkModelPostgres(New DbLinkSourceFromDbPath(Me.DatabasePath))
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

End Class
