Imports CynoDor.Contracts.Data
Imports CynoDor.Data
Imports CynoDor.Data.PostgreSQL

''' <summary>
''' 013 CynoDor.Data: DataTools value helpers and schema-info classes, GSysVersion, ODBC settings.
''' </summary>
Public Class Part013_DataTests

  Private Shared Function NewTable() As DataTable
    Dim dt As New DataTable("T")
    dt.Columns.Add("Id", GetType(Integer)).AutoIncrement = True
    dt.Columns.Add("Name", GetType(String)).MaxLength = 5
    dt.Columns.Add("Anzahl", GetType(Integer))
    dt.Columns.Add("Klein", GetType(Short))
    dt.Columns.Add("Wert", GetType(Double))
    dt.Columns.Add("Aktiv", GetType(Boolean))
    dt.Rows.Add(Nothing, " a ", 3, DBNull.Value, DBNull.Value, DBNull.Value)
    dt.Rows.Add(Nothing, "b", 7, 1, 2.5, True)
    dt.AcceptChanges()
    Return dt
  End Function

  <Fact>
  Public Sub RecValueHelpers_ReadValuesAndDefaultsForNull()
    Dim dt = NewTable()
    Dim r0 = dt.Rows(0), r1 = dt.Rows(1)
    Assert.Equal("a", DataTools.GetTrimmedRecValueS(r0, "Name"))
    Assert.Equal(" a ", DataTools.GetRecValueS(dt.DefaultView(0), "Name"))
    Assert.Equal(0.0, DataTools.GetRecValueDbl(r0, "Wert"))
    Assert.Equal(2.5, DataTools.GetRecValueDbl(r1, "Wert"))
    Assert.False(DataTools.GetRecValueB(r0, "Aktiv"))
    Assert.True(DataTools.GetRecValueB(r1, "Aktiv"))
    Assert.Equal(0, DataTools.GetRecValueI(r0, "Klein"))
    Assert.Equal(7L, DataTools.GetRecValueL(r1, "Anzahl"))
  End Sub

  <Fact>
  Public Sub UpdateColumn_WritesOnlyRealChanges()
    Dim dt = NewTable()
    DataTools.UpdateColumn(dt.Rows(1), "Anzahl", 7)
    DataTools.UpdateColumn(dt.Rows(1), "Name", "b")
    Assert.False(DataTools.DataTableHasChanges(dt))
    DataTools.UpdateColumn(dt.Rows(0), "Wert", 1.5)
    Assert.True(DataTools.DataTableHasChanges(dt))
    Dim ds As New DataSet
    ds.Tables.Add(dt)
    Assert.True(DataTools.DataSetHasChanges(ds))
  End Sub

  <Fact>
  Public Sub MaxValue_FollowsFilterAndEmptyTable()
    Dim dt = NewTable()
    Assert.Equal(8, DataTools.GetNextMaxValue(dt, "Anzahl", ""))
    Assert.Equal(4, DataTools.GetNextMaxValue(dt, "Anzahl", "Name = ' a '"))
    Assert.Equal(1, DataTools.GetNextMaxValue(dt, "Anzahl", "Name = 'x'"))
  End Sub

  <Fact>
  Public Sub ConvertValue_CutsAndClampsWithMessage()
    Dim dt = NewTable()
    Dim msg As String = Nothing
    Assert.Equal("abcde", DataTools.ConvertValue("abcdefgh", "Name", dt, msg))
    Assert.Contains("5 Zeichen", msg)
    msg = Nothing
    Assert.Equal(Int32.MaxValue, DataTools.ConvertValue("3000000000", "Anzahl", dt, msg))
    Assert.NotNull(msg)
    Assert.Equal(CShort(12), DataTools.ConvertValue("12abc", "Klein", dt, msg))
    ' A fractional number is rounded, not refused.
    Assert.Equal(2, DataTools.ConvertValue((2.25).ToString(), "Anzahl", dt, msg))
    Assert.Equal(CShort(8), DataTools.ConvertValue("7.6", "Klein", dt, msg))
    Assert.Equal(False, DataTools.ConvertValue("", "Aktiv", dt, msg))
  End Sub

  <Fact>
  Public Sub SetNumericDefaultValues_SkipsAutoIncrement()
    Dim dt = NewTable()
    DataTools.SetNumericDefaultValues(dt)
    Assert.Equal(DBNull.Value, dt.Columns("Id").DefaultValue)
    Assert.Equal(0, dt.Columns("Anzahl").DefaultValue)
    Assert.Equal(False, dt.Columns("Aktiv").DefaultValue)
  End Sub

  <Theory>
  <InlineData("Name", "name", 10, 10, False, True, True)>
  <InlineData("Name", "Name", 10, 20, False, False, False)>
  <InlineData("Name", "Name", Int32.MaxValue, 0, False, False, True)>
  <InlineData("Name", "Name", 0, Int32.MaxValue, False, False, False)>
  <InlineData("Name", "Name", 10, 10, True, False, False)>
  <InlineData("Name", "Name", 10, 10, True, True, True)>
  Public Sub ColumnInfo_Equals_NameCaseSizeAndNullability(a As String, b As String, sizeA As Integer, sizeB As Integer, nullB As Boolean, ignoreNullable As Boolean, expected As Boolean)
    Dim x As IColumnInfo = New DataTools.ColumnInfo With {.ColumnName = a, .DataTypeFullName = GetType(String).FullName, .ColumnSize = sizeA}
    Dim y As IColumnInfo = New DataTools.ColumnInfo With {.ColumnName = b, .DataTypeFullName = GetType(String).FullName, .ColumnSize = sizeB, .AllowNull = nullB}
    Assert.Equal(expected, x.Equals(y, ignoreNullable))
  End Sub

  <Fact>
  Public Sub TableInfo_ThroughContract_FindsColumnsIgnoringCase()
    Dim ti As ITableInfo = Tables.GSysVersion.GetTableInfo()
    Assert.True(ti.ContainsColumn("VERSION"))
    Assert.Equal("Type", ti.GetColumnInfo("type").ColumnName)
    Assert.Equal({"Version", "Type"}, ti.GetColumnNames())
    Assert.Null(ti.GetColumnInfo("Missing"))
    ' the GSysVersion key is on Type: one row per kind of data
    Assert.Equal("PK_GSysVersion", ti.PrimaryKey.IndexName)
    Assert.Equal("Type", ti.PrimaryKey.ColumnInfos.Single().ColumnName)
    ti.ConstraintInfos.Add(New DataTools.ConstraintInfo("CK_T") With {.Type = DataTools.ConstraintInfo.ConstraintType.Check})
    Assert.True(DirectCast(ti, DataTools.TableInfo).ContainsConstraint("ck_t"))
    Assert.Equal(IConstraintInfo.ConstraintType.Check, ti.ConstraintInfos(0).Type)
  End Sub

  <Fact>
  Public Sub SchemaInfo_DefaultNames()
    Dim col As New DataTools.ColumnInfo With {.ColumnName = "Geom"}
    Assert.Equal("PK_Roads", DataTools.IndexInfo.NewPrimaryKeyIndex("Roads", col).IndexName)
    Assert.Equal("SI_Roads_Geom", DataTools.IndexInfo.NewSpatialIndex("Roads", col, New Bounds()).IndexName)
    Dim view = DataTools.IndexInfo.NewPrimaryKeyForViewIndex("V", col)
    Assert.False(view.PrimaryKey)
    Assert.True(view.Unique AndAlso view.Clustered)
    Assert.Equal("FK_Orders_Customers", New DataTools.RelationShipInfo With {.ForeignKeyTableName = "Orders", .PrimaryKeyTableName = "Customers"}.RelationShipName)
    Assert.Equal("ORDERS_INSERT_UPDATE_TRIGGER", New DataTools.TriggerInfo With {.TableName = "orders", .TriggerType = TriggerType.Insert Or TriggerType.Update}.TriggerName)
  End Sub

  <Fact>
  Public Sub AdoTools_HQ_DoublesQuotes()
    Assert.Equal("'O''Neil'", ADO.Tools.HQ("O'Neil"))
  End Sub

  <Theory>
  <InlineData("", True)>
  <InlineData("sa", False)>
  Public Sub DbConnSettings_UserNameSelectsSqlLogin(user As String, integrated As Boolean)
    Dim s As IDbSettings = New Odbc.DbConnSettings("srv", "db", user, "pw", "dsn1")
    Assert.Equal(integrated, s.IntegratedSecurity)
    Assert.Equal("dsn1", s.GetParameter("dsn"))
  End Sub

  ''' <summary>
  ''' BaseUpgradeDB on PostgreSQL (PGHOST, PGPORT, PGUSER, PGPASSWORD, PGDATABASE; defaults
  ''' 127.0.0.1:5432, cynodor/cynodor, cynodor_test), in a schema of its own that is dropped after.
  ''' </summary>
  <Fact>
  Public Sub BaseUpgradeDB_UpgradesVersionInGSysVersion_OnPostgreSQL()
    Dim schema = "f2vb_" & Guid.NewGuid().ToString("N").Substring(0, 10)
    Dim env = Function(name As String, value As String) If(Environment.GetEnvironmentVariable(name), value)
    Using db As New PgDatabase(New PgSettings(env("PGHOST", "127.0.0.1"), CInt(env("PGPORT", "5432")), env("PGUSER", "cynodor"), env("PGPASSWORD", "cynodor"), env("PGDATABASE", "cynodor_test"), schema))
      db.ExecuteNonQuery($"CREATE SCHEMA {schema}")
      Try
        Dim item = schema & "_item"
        Assert.True(New TestUpgrade(db, 1.5, item, False).IsUpToDate)
        Assert.Equal(1.5, Tables.GSysVersion.GetVersion(db, TestUpgrade.Type))
        Assert.True(db.TableExists(item))

        ' a newer code version adds the column and stores the version
        Assert.True(New TestUpgrade(db, 1.6, item, True).IsUpToDate)
        Assert.Equal(1.6, Tables.GSysVersion.GetVersion(db, TestUpgrade.Type))
        Assert.True(db.ColumnExists(item, "Nummer"))

        ' noUpgrade refuses an older database; a failing upgrade is rolled back
        Dim ex = Assert.Throws(Of DataException)(Function() New TestUpgrade(db, 1.7, item, True, noUpgrade:=True))
        Assert.Contains("IST: 1.6, SOLL: 1.7", ex.Message)
        Assert.Throws(Of InvalidOperationException)(Function() New TestUpgrade(db, 1.7, item, True, failAfterChecks:=True))
        Assert.Equal(1.6, Tables.GSysVersion.GetVersion(db, TestUpgrade.Type))
        Assert.False(db.HasTransaction)
        ' another kind of data gets a row of its own
        Tables.GSysVersion.SetVersion(3.0, "Part013b", db)
        Assert.Equal(1.6, Tables.GSysVersion.GetVersion(db, TestUpgrade.Type))

        ' an older, empty version table without the Type column takes the version
        Dim tbl = db.HandleTableName(schema, Tables.GSysVersion.TBL_NAME)
        db.ExecuteNonQuery($"DROP TABLE {tbl}; CREATE TABLE {tbl} (""Version"" float8 PRIMARY KEY)")
        Tables.GSysVersion.SetVersion(2.0, TestUpgrade.Type, db)
        Assert.Equal(2.0, Tables.GSysVersion.GetVersion(db, TestUpgrade.Type))
      Finally
        db.ExecuteNonQuery($"DROP SCHEMA {schema} CASCADE")
      End Try
    End Using
  End Sub

  Private Class TestUpgrade
    Inherits BaseUpgradeDB
    Public Const Type As String = "Part013"
    Private Shared _codeVersion As Double, _item As String, _withNumber As Boolean, _fail As Boolean

    Public Sub New(db As IDatabase, codeVersion As Double, item As String, withNumber As Boolean, Optional noUpgrade As Boolean = False, Optional failAfterChecks As Boolean = False)
      MyBase.New(Init(db, codeVersion, item, withNumber, failAfterChecks), True, noUpgrade, True)
    End Sub

    ' the base constructor runs the upgrade, so the values are set before it
    Private Shared Function Init(db As IDatabase, codeVersion As Double, item As String, withNumber As Boolean, fail As Boolean) As IDatabase
      _codeVersion = codeVersion : _item = item : _withNumber = withNumber : _fail = fail
      Return db
    End Function

    Public Overrides ReadOnly Property CodeVersion As Double
      Get
        Return _codeVersion
      End Get
    End Property

    Public Overrides ReadOnly Property CodeType As String
      Get
        Return Type
      End Get
    End Property

    Public Overrides Sub CheckConfigTables()
      Dim ti As New DataTools.TableInfo With {.TableName = _item}
      Dim id As New DataTools.ColumnInfo With {.ColumnName = "Id", .DataTypeFullName = GetType(Integer).FullName}
      ti.ColumnInfos.Add(id)
      ti.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = "Name", .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
      If _withNumber Then ti.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = "Nummer", .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
      ti.PrimaryKey = DataTools.IndexInfo.NewPrimaryKeyIndex(_item, id)
      CheckTable(ti, True)
      If _fail Then Throw New InvalidOperationException("Abbruch nach den Tabellen")
    End Sub

    Public Overrides Sub CheckConfigViews()
    End Sub

    Public Overrides Sub CheckStoredProcedures()
    End Sub

    Public Overrides Sub CheckConfigFormat()
    End Sub
  End Class

End Class
