Imports CynoDor.Contracts.Data
Imports CynoDor.Data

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

End Class
