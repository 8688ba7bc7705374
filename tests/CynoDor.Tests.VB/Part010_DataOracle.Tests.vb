Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Data.Oracle

''' <summary>
''' 010 CynoDor.Data.Oracle: no Oracle server here (Devart stand-in), so the settings, the SQL and
''' DDL it builds and the error path of a connection that cannot open are tested.
''' </summary>
Public Class Part010_DataOracleTests

  <Fact>
  Public Sub Settings_ConnectionString_DirectAndOsLogin()
    Dim direct = New OraSettings("dbhost/orcl.example.org", "scott", "tiger", True, "GIS").OracleConnectionDirect.ConnectionString
    Assert.Contains("Server=dbhost;", direct)
    Assert.Contains("SID=orcl;", direct)
    Assert.Contains("User Id=scott;Password=tiger", direct)
    Assert.Contains("Direct=True", direct)
    Dim osLogin = New OraSettings("tns_alias", "/", "", False).OracleConnectionDirect.ConnectionString
    Assert.Contains("User Id=/", osLogin)
    Assert.Contains("Server=tns_alias", osLogin)
    Assert.DoesNotContain("Password", osLogin)
    Assert.Contains("Server=tns_alias", New OraSettings("tns_alias").OracleConnectionDirect.ConnectionString)
  End Sub

  <Theory>
  <InlineData("", "", "SCOTT.ROADS")>
  <InlineData("gis", "", "GIS.ROADS")>
  <InlineData("gis", "other", "OTHER.ROADS")>
  Public Sub HandleTableName_SchemaArgThenSettingsThenUser(settingsSchema As String, schema As String, expected As String)
    Dim db As New OraDatabase(New OraSettings("h/s", "scott", "tiger", False, settingsSchema))
    Assert.Equal(expected, db.HandleTableName(schema, "roads"))
  End Sub

  <Fact>
  Public Sub SqlHelpers_ConcatDateQuote()
    Dim db As IDatabase = New OraDatabase(New OraSettings("h/s", "scott", "tiger"))
    Assert.Equal("A || B", db.GetExpression(IGisData.DbExpression.Concat, "A", "B"))
    Assert.Equal("Max(X)", db.GetExpression(IGisData.DbExpression.Max, "X"))
    Assert.Equal("'2024-03-05'", db.HandleDate("2024-03-05"))
    Assert.Equal("'O''Neil'", db.Hq("O'Neil"))
  End Sub

  <Fact>
  Public Sub TableCreator_CreateSql_FromSchemaTable()
    Dim schema As New DataTable
    For Each c In {"ColumnName", "DataType", "ColumnSize", "NumericPrecision", "NumericScale", "IsKey", "AllowDBNull"}
      schema.Columns.Add(c)
    Next
    schema.Rows.Add("ID", GetType(Integer).FullName, 4, 10, 0, True, False)
    schema.Rows.Add("NAME", GetType(String).FullName, 50, 0, 0, False, True)
    schema.Rows.Add("BETRAG", GetType(Decimal).FullName, 0, 12, 2, False, True)
    Assert.Equal("CREATE TABLE GIS.T (" & vbLf & vbTab & "ID NUMBER(10) NOT NULL," & vbLf & vbTab & "NAME VARCHAR2(50)," & vbLf & vbTab & "BETRAG NUMBER(12, 2)" & vbLf &
                 ", CONSTRAINT T_PK PRIMARY KEY (ID) ENABLE" & vbLf & ")",
                 OraTableCreator.GetCreateSql("T", "GIS", schema, {}))
    ' A text column's schema row has no precision or scale.
    Assert.Equal("VARCHAR2(20)", OraTableCreator.SqlGetType(schema.Rows.Add("TEXT", GetType(String).FullName, 20, DBNull.Value, DBNull.Value, False, True)))
  End Sub

  <Fact>
  Public Sub TableCreator_FromDataTable_KeysAndTypes()
    Dim dt As New DataTable
    dt.Columns.Add("ID", GetType(Long))
    dt.Columns.Add("AKTIV", GetType(Boolean))
    dt.Columns.Add("UID", GetType(Guid))
    dt.PrimaryKey = {dt.Columns("ID")}
    ' An extended property other than DataType is no type hint.
    dt.Columns("AKTIV").ExtendedProperties("Beschreibung") = "Aktiv"
    Dim sql = OraTableCreator.GetCreateFromDataTableSql("T", "GIS", dt)
    Assert.Equal("CREATE TABLE GIS.T (" & Environment.NewLine & "ID NUMBER(19)," & vbLf & "AKTIV Number (1)," & vbLf & "UID RAW(16)" & Environment.NewLine & ", CONSTRAINT T_PK PRIMARY KEY (ID) ENABLE)", sql)
  End Sub

  <Fact>
  Public Sub Column_EqualByName_OneInHashSet()
    Assert.Single(New HashSet(Of OraColumn) From {New OraColumn("ID"), New OraColumn("ID")})
  End Sub

  <Fact>
  Public Sub NoServer_CallsFailWithConnectionMessage()
    Dim db As New OraDatabase(New OraSettings("dbhost/orcl", "scott", "tiger", True, "GIS"))
    Dim ex = Assert.ThrowsAny(Of Exception)(Function() db.GetDataTable("roads", ""))
    Assert.Contains("select * from GIS.ROADS", ex.Message)
    Assert.Contains("Oracle", ex.InnerException.Message)
    Assert.ThrowsAny(Of Exception)(Function() db.TableExists("ROADS"))
    Assert.ThrowsAny(Of Exception)(Sub() db.BeginTransaction())
    Assert.False(db.HasTransaction)
  End Sub

End Class
