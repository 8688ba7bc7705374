Imports System.Data.SqlClient
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Data.SqlServer

''' <summary>
''' 011 CynoDor.Data.SqlServer: no SQL Server here, so settings -> connection string, the SQL and
''' DDL SqlDatabase/SqlTableCreator build and the error path of a bad connection are tested.
''' </summary>
Public Class Part011_DataSqlServerTests

  <Fact>
  Public Sub Settings_ConnectionStrings()
    Dim login As New SqlConnectionStringBuilder(New SqlSettings("127.0.0.1", "Kataster", "gis", "pw").SqlConnection.ConnectionString)
    Assert.False(login.IntegratedSecurity)
    Assert.Equal("gis", login.UserID)
    Assert.Equal("Kataster", login.InitialCatalog)
    Assert.True(login.MultipleActiveResultSets)
    Dim server As New SqlConnectionStringBuilder(New SqlSettings("127.0.0.1", "Kataster", "", "").SqlServerConnection.ConnectionString)
    Assert.True(server.IntegratedSecurity)
    Assert.Equal("", server.InitialCatalog)
  End Sub

  <Fact>
  Public Sub ConnectionInfo_RebuildsAfterChange_AndWrapsForEntityFramework()
    Dim info As New SqlConnectionInfo("srv", "db", "u", "p")
    Assert.Contains("User ID=u", info.ConnectionString)
    info.UserID = ""
    Assert.Contains("Integrated Security=True", info.ConnectionString)
    Assert.Contains("provider=System.Data.SqlClient", info.GetEntityConnectionString("res://*/M.csdl"))
  End Sub

  <Fact>
  Public Sub TableCreator_EscapesNamesAndAddsKey()
    Dim dt As New DataTable
    dt.Columns.Add("Id", GetType(Integer))
    dt.Columns.Add("Na]me", GetType(String)).MaxLength = 40
    dt.PrimaryKey = {dt.Columns("Id")}
    ' An extended property other than DataType is no type hint.
    dt.Columns("Id").ExtendedProperties("Beschreibung") = "Nummer"
    Dim sql = SqlTableCreator.GetCreateFromDataTableSql("T]1", "", dt)
    Assert.StartsWith("CREATE TABLE  [dbo].[T]]1]", sql)
    Assert.Contains("[Na]]me] [varchar](40)", sql)
    Assert.Contains("CONSTRAINT [PK_T]]1] PRIMARY KEY CLUSTERED ([Id])", sql)
    ' A text column's schema row has no precision or scale.
    Dim schema As New DataTable
    For Each c In {"DataType", "ColumnSize", "NumericPrecision", "NumericScale"}
      schema.Columns.Add(c)
    Next
    Assert.Equal("[varchar](20)", SqlTableCreator.SqlGetType(schema.Rows.Add(GetType(String).FullName, 20, DBNull.Value, DBNull.Value)))
  End Sub

  <Fact>
  Public Sub Column_EqualByName_OneInHashSet()
    Assert.Single(New HashSet(Of SqlColumn) From {New SqlColumn("Id"), New SqlColumn("Id")})
  End Sub

  <Fact>
  Public Sub SqlDatabase_NamesLiteralsExpressions()
    Dim db As New SqlDatabase(New SqlSettings("127.0.0.1", "db"))
    Assert.Equal("[gi]]s].[Str]]assen]", db.HandleTableName("gi]s", "Str]assen"))
    Assert.Equal("[Strassen]", db.HandleTableName("Strassen"))
    Assert.Equal("'O''Neil'", db.Hq("O'Neil"))
    Assert.Equal("'20240305'", db.HandleDate("2024-03-05"))
    Assert.Equal("A + B", db.GetExpression(IGisData.DbExpression.Concat, "A", "B"))
    Assert.Equal("ISNULL(A, 0)", db.GetExpression(IGisData.DbExpression.IsNull, "A", "0"))
    Assert.Equal("YEAR(D)", db.GetExpression(IGisData.DbExpression.Year, "D"))
  End Sub

  <Fact>
  Public Sub SqlDatabase_ColumnAndIndexDdl()
    Dim db As New SqlDatabase(New SqlSettings("127.0.0.1", "db"))
    Dim id As New DataTools.ColumnInfo With {.ColumnName = "ID", .DataTypeFullName = GetType(Integer).FullName, .AutoValue = True}
    Dim name As New DataTools.ColumnInfo With {.ColumnName = "Name", .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True, .DefaultValue = "x'y"}
    Assert.Equal("[ID] [int] IDENTITY(1, 1) NOT NULL", db.GetColumnCommand(id))
    Assert.Equal("[Name] [nvarchar](50) NULL DEFAULT 'x''y'", db.GetColumnCommand(name))
    Assert.Equal("[Name] [nvarchar](50) NULL", db.GetColumnCommand(name, False))
    Assert.Equal("ALTER TABLE [gis].[T] ADD CONSTRAINT [PK_T] PRIMARY KEY NONCLUSTERED ([ID])",
                 db.GetCreateIndexSql(New DataTools.IndexInfo("T", "PK_T", id) With {.TableSchema = "gis", .PrimaryKey = True}))
    Dim spatial = DataTools.IndexInfo.NewSpatialIndex("T", New DataTools.ColumnInfo With {.ColumnName = "SP_GEOMETRY"}, New Bounds With {.MinX = 0.5, .MinY = 1, .MaxX = 2, .MaxY = 3})
    Assert.Equal("CREATE SPATIAL INDEX [SI_T_SP_GEOMETRY] ON [T] ([SP_GEOMETRY]) USING GEOMETRY_GRID WITH (BOUNDING_BOX = (0.5, 1, 2, 3))", db.GetCreateIndexSql(spatial))
    Assert.Equal("CREATE UNIQUE NONCLUSTERED INDEX [UI_T] ON [T] ([ID])", db.GetCreateIndexSql(DataTools.IndexInfo.NewUniqueIndex("T", id)))
  End Sub

  <Fact>
  Public Sub SqlDatabase_BadConnection_Throws()
    Dim settings As New SqlSettings("127.0.0.1,1", "db", "sa", "pw") With {.ConnectionTimeout = 1}
    Dim db As New SqlDatabase(settings)
    Dim ex = Assert.ThrowsAny(Of Exception)(Function() db.GetDataTable("Strassen", "SELECT * FROM [Strassen]"))
    Assert.Contains("SELECT * FROM [Strassen]", ex.Message)
    Assert.ThrowsAny(Of Exception)(Function() db.DataBaseExists("db"))
    Assert.ThrowsAny(Of Exception)(Sub() db.BeginTransaction())
    Assert.False(db.HasTransaction)
  End Sub

End Class
