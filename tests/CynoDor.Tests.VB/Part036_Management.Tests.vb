Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Data.PostgreSQL
Imports CynoDor.Data.SqlServer
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Project.Management.Shared.Serializer
Imports CynoDor.Project.ManagementData

''' <summary>
''' 036 CynoDor.Management: database links (connection test on PostgreSQL: PGHOST, PGPORT, PGUSER,
''' PGPASSWORD, PGDATABASE; defaults 127.0.0.1:5432, cynodor/cynodor, cynodor_test) and the schema
''' updater 041 UpdateDatabase. Mono has no WPF: the view models (ViewModelBase) of login, licences,
''' options, proxy, update and error report do not load here, and their data lives in the SQL Server
''' management database (EF); they are followed through the code.
''' </summary>
Public Class Part036_ManagementTests

  Private Shared Function Env(name As String, value As String) As String
    Dim v = Environment.GetEnvironmentVariable(name)
    Return If(String.IsNullOrEmpty(v), value, v)
  End Function

  Private Shared Function PgPath(Optional password As String = Nothing, Optional database As String = Nothing) As DatabasePath
    Dim path As New DatabasePath With {.Name = "pg", .ServerName = Env("PGHOST", "127.0.0.1"), .DatabaseName = If(database, Env("PGDATABASE", "cynodor_test")), .UserName = Env("PGUSER", "cynodor")}
    path.DatabaseType = IGis.TableType.Postgres
    path.Port = CInt(Env("PGPORT", "5432"))
    path.PasswordDecrypt = If(password, Env("PGPASSWORD", "cynodor"))
    Return path
  End Function

  <Fact>
  Public Sub PostgresLink_ConnectionTest_GoodAndBadSettings()
    Dim message As String = Nothing
    Assert.True(New DbLinkModelPostgres(New DbLinkSourceFromDbPath(PgPath())).CheckConnection(message))
    Assert.Contains(Env("PGDATABASE", "cynodor_test"), message)

    ' a wrong password: the server's refusal, ending with a period; an empty name is refused before
    Dim ex = Assert.ThrowsAny(Of Exception)(Function() New DbLinkModelPostgres(New DbLinkSourceFromDbPath(PgPath(password:="falsch"))).CheckConnection(message))
    Assert.EndsWith(".", ex.Message)
    Assert.Throws(Of CynoDor.Shared.Error.WarningException)(Function() New DbLinkModelPostgres(New DbLinkSourceFromDbPath(PgPath(database:=""))).CheckConnection(message))
  End Sub

  <Fact>
  Public Sub SqlServerAndOracleLinks_BuildTheirSettings()
    Dim path As New DatabasePath With {.Name = "sql", .ServerName = "127.0.0.1", .DatabaseName = "Verwaltung", .UserName = "sa"}
    path.DatabaseType = IGis.TableType.Sql
    path.PasswordDecrypt = "geheim"
    Dim model = New DbLinkModelSqlServer(New DbLinkSourceFromDbPath(path), True)
    Dim settings = DirectCast(model.DbLinkSource.ToDbSettings(), SqlSettings)
    Assert.Equal("Verwaltung", settings.Database)
    Assert.Equal("geheim", settings.Password)
    Assert.NotEqual("geheim", path.Password)
    ' creating or dropping the database goes through the server's master database
    Dim server = model.ToServerManagementConfiguration()
    Assert.Equal("master", server.Database)
    Assert.Equal("sa", server.ToSqlServerSettings().UserName)
    ' a management entry keeps its configuration id and reports SQL Server as its kind
    Dim mc As New ManagementConfiguration With {.Name = "Test", .Server = "127.0.0.1", .Database = "V", .IntegratedSecurity = True}
    Dim item = DatabaseSettingsViewItem.FromManagementConfiguration(mc)
    Assert.Equal(mc.ConfigId, item.ToDbManagementConfiguration().ConfigId)
    Assert.True(item.ToDbManagementConfiguration().ToSqlServerSettings().IntegratedSecurity)
    Assert.Equal(IGis.TableType.MsSql, item.DbLinkSource.DbType)

    path.DatabaseType = IGis.TableType.Oracle
    path.Schema = "GIS"
    Dim ora = DirectCast(New DbLinkModelOracle(New DbLinkSourceFromDbPath(path)).DbLinkSource.ToDbSettings(), Oracle.OraSettings)
    Assert.Equal("127.0.0.1", ora.Server)
    Assert.Equal("sa", ora.UserName)
    Assert.Equal("GIS", ora.Schema)
  End Sub

  <Fact>
  Public Sub UpdateDatabase_SchemaDefinitions_CreateInOrderWithSqlServerDdl()
    Dim tables = UpdateDatabase.GetTableInfos()
    Dim names = tables.Select(Function(t) t.TableName).ToList()
    Assert.Equal(names.Count, names.Distinct(StringComparer.OrdinalIgnoreCase).Count())
    Assert.Contains("GSysVersion", names)
    Assert.Contains("LicenseLog", names)

    ' CheckTable adds each table's relations right after it: the referenced table must stand before
    Dim sql As New SqlDatabase(New SqlSettings("127.0.0.1", "db"))
    For i = 0 To tables.Count - 1
      For Each rel As DataTools.RelationShipInfo In tables(i).RelationShipInfos
        Dim target = names.FindIndex(Function(n) n.Equals(rel.PrimaryKeyTableName, StringComparison.OrdinalIgnoreCase))
        Assert.True(target >= 0 AndAlso target <= i, $"{names(i)} -> {rel.PrimaryKeyTableName}")
      Next
      For Each col In tables(i).ColumnInfos
        Assert.False(String.IsNullOrEmpty(sql.GetColumnCommand(col)), $"{names(i)}.{col.ColumnName}")
      Next
    Next
    Assert.Equal("[GSysVersionID] [uniqueidentifier] NOT NULL DEFAULT newID()", sql.GetColumnCommand(tables(0).ColumnInfos(0)))
    Assert.Equal(5, UpdateDatabase.GetViewInfos().Count)
    Assert.All(UpdateDatabase.GetStoredProcedureInfos(), Sub(p) Assert.False(String.IsNullOrEmpty(p.Name)))
  End Sub

  ''' <summary>
  ''' The version bookkeeping over a GSysVersion table (on PostgreSQL, in a schema of its own).
  ''' </summary>
  <Fact>
  Public Sub UpdateDatabase_ReadsVersionFromGSysVersion()
    Dim schema = "f8mgmt_" & Guid.NewGuid().ToString("N").Substring(0, 10)
    Using db As New PgDatabase(New PgSettings(Env("PGHOST", "127.0.0.1"), CInt(Env("PGPORT", "5432")), Env("PGUSER", "cynodor"), Env("PGPASSWORD", "cynodor"), Env("PGDATABASE", "cynodor_test"), schema))
      db.ExecuteNonQuery($"CREATE SCHEMA {schema}")
      Try
        Dim empty As New UpdateDatabase(db, "Release")
        Assert.Equal(New Version(0, 0, 0), empty.DatabaseVersion)
        Assert.False(empty.IsUpToDate)

        db.ExecuteNonQuery($"CREATE TABLE {schema}.""GSysVersion"" (""GSysVersionID"" uuid PRIMARY KEY, ""Version"" varchar(10) NOT NULL, ""Type"" varchar(50))")
        db.ExecuteNonQuery($"INSERT INTO {schema}.""GSysVersion"" VALUES ('{Guid.NewGuid()}', '0.9', 'Release')")
        Dim older As New UpdateDatabase(db, "Release")
        Assert.Equal(New Version(0, 9), older.DatabaseVersion)
        Assert.False(older.IsUpToDate)
        Assert.True(older.AreVersionsDifferent())

        db.ExecuteNonQuery($"UPDATE {schema}.""GSysVersion"" SET ""Version"" = '{UpdateDatabase.SchemaVersion}'")
        Assert.True(New UpdateDatabase(db, "Release").IsUpToDate)
        Assert.False(New UpdateDatabase(db, "Release").AreVersionsDifferent())
      Finally
        db.ExecuteNonQuery($"DROP SCHEMA {schema} CASCADE")
      End Try
    End Using
  End Sub

End Class
