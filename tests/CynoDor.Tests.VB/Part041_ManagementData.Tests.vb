Imports System.Data.Entity.Core.EntityClient
Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.Entity.Core.Objects
Imports System.IO
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.Config.Tables

''' <summary>
''' 041 CynoDor.Project.ManagementData: the EF model (metadata, SQL of every entity set and function import, composed
''' for SQL Server without a server), database paths, MapInfo .TAB files, column comparers, config links, schema infos.
''' </summary>
Public Class Part041_ManagementDataTests

  Private Shared Function NewStore() As CynoDor_ProjektManagementDataStore
    Dim info As New EntityConnectionInfo("127.0.0.1", "CynoDor")
    Return New CynoDor_ProjektManagementDataStore(info.EntityConnectionString)
  End Function

  ''' <summary>Each entity set of a family: its query with every navigation property included composes to SQL.</summary>
  <Theory>
  <InlineData("Group,GroupMacro,GroupMetaData,GroupUser,GroupUserGroup,GroupCollection,GroupCollectionGroup,GroupFolder,GroupFolderMetaData,StaticLabel")>
  <InlineData("User,UserAppData,UserGroup,UserUserGroup,UserMetaData,UserInterface,UserAddressDataConfig,CynoDorApplication")>
  <InlineData("Table,TableMetaData,TableRelation,TableRelationLink,TableStyle,ColumnInfo,ColumnMetaData,RecycleBinTable")>
  <InlineData("Macro,MacroUser,MacroUserGroup,License,LicenseLog")>
  <InlineData("InternetCityProjekt,InternetCityProjektMetaData,InternetCityProjektGroupMetaData,InternetCityProjektUser,InternetCityProjektUserGroup")>
  <InlineData("DatabasePath,FilePath,CloudPath,CynoDorMetaData,MetaDataConfig,GSysVersion,Debug,AccessLogging,Synchronisation")>
  <InlineData("View_Group_User,View_Group_UserGroup,View_License,View_TableRelation,View_UserAppData")>
  Public Sub EntitySets_ComposeSql(sets As String)
    Using store = NewStore()
      Dim container = store.MetadataWorkspace.GetEntityContainer(store.DefaultContainerName, DataSpace.CSpace)
      For Each setName In sets.Split(","c)
        Dim query = CallByName(store, setName, CallType.Get)
        For Each nav In container.GetEntitySetByName(setName, False).ElementType.NavigationProperties
          query = query.Include(nav.Name)
        Next
        Dim sql = CType(query, ObjectQuery).ToTraceString()
        Assert.Matches($"FROM\s+\[dbo\]\.\[{setName}\] AS", sql)
      Next
    End Using
  End Sub

  <Fact>
  Public Sub EntitySets_AllFifty_Covered()
    Using store = NewStore()
      Dim container = store.MetadataWorkspace.GetEntityContainer(store.DefaultContainerName, DataSpace.CSpace)
      Assert.Equal(50, container.EntitySets.Count)
      Assert.Equal(48, container.AssociationSets.Count)
    End Using
  End Sub

  ''' <summary>Every function import maps onto its stored procedure.</summary>
  <Fact>
  Public Sub FunctionImports_CallTheirStoredProcedures()
    Using store = NewStore()
      Dim container = store.MetadataWorkspace.GetEntityContainer(store.DefaultContainerName, DataSpace.CSpace)
      Assert.Equal(20, container.FunctionImports.Count)
      For Each fi In container.FunctionImports
        Using cmd As New EntityCommand($"{store.DefaultContainerName}.{fi.Name}", CType(store.Connection, EntityConnection))
          cmd.CommandType = CommandType.StoredProcedure
          For Each p In fi.Parameters
            Dim clrType = CType(p.TypeUsage.EdmType, PrimitiveType).ClrEquivalentType
            cmd.Parameters.AddWithValue(p.Name, If(clrType Is GetType(String), "", Activator.CreateInstance(clrType)))
          Next
          Assert.Equal($"[dbo].[{fi.Name}]", cmd.ToTraceString())
        End Using
      Next
    End Using
  End Sub

  ''' <summary>The database UpdateDatabase creates holds every table the model reads, with each of its columns.</summary>
  <Fact>
  Public Sub UpdateDatabase_CreatesEveryTableOfTheModel()
    Dim created = UpdateDatabase.GetTableInfos().ToDictionary(Function(t) t.TableName, StringComparer.OrdinalIgnoreCase)
    Using store = NewStore()
      Dim storeSets = CType(store.Connection, EntityConnection).GetMetadataWorkspace().GetItems(Of EntityContainer)(DataSpace.SSpace).Single().BaseEntitySets.OfType(Of EntitySet)()
      For Each tbl In storeSets.Where(Function(s) Not s.Table.StartsWith("View_"))
        Assert.True(created.ContainsKey(tbl.Table), tbl.Table)
        Assert.Empty(tbl.ElementType.Properties.Select(Function(p) p.Name).Except(created(tbl.Table).ColumnInfos.Select(Function(c) c.ColumnName)))
      Next
    End Using
  End Sub

  ''' <summary>Type "1", "2", "3" of a stored database path gives the settings of SQL Server, Oracle, PostgreSQL.</summary>
  <Theory>
  <InlineData("1", "CynoDor.Data.SqlServer.SqlSettings", "sa", False)>
  <InlineData("2", "CynoDor.Data.Oracle.OraSettings", "/", True)>
  <InlineData("3", "CynoDor.Data.PostgreSQL.PgSettings", "gis", False)>
  Public Sub DatabasePath_ToDbSettings_PerDbms(type As String, settingsType As String, user As String, integrated As Boolean)
    Dim dbPath = DatabasePath.CreateDatabasePath(Guid.NewGuid(), "Kataster", "127.0.0.1", "kataster")
    dbPath.Type = type
    dbPath.MetaData = "Schema=geo;Port=5433"
    dbPath.UserName = user
    If Not integrated Then dbPath.PasswordDecrypt = "geheim"
    Dim settings = dbPath.ToDbSettings()
    Assert.Equal(settingsType, settings.GetType().FullName)
    Assert.Equal(integrated, settings.IntegratedSecurity)
    Assert.Equal(If(integrated, "", "geheim"), settings.Password)
    Assert.NotEqual("geheim", dbPath.Password)
    If type = "3" Then
      Dim pg = CType(settings, CynoDor.Data.PostgreSQL.PgSettings)
      Assert.Equal(5433, pg.Port)
      Assert.Equal("geo", pg.Schema)
      Assert.Equal("kataster", pg.Database)
    End If
  End Sub

  ''' <summary>A setting kept in MetaData reaches the stored string, beside the settings already there.</summary>
  <Fact>
  Public Sub DatabasePath_SettingStoredInMetaData()
    Dim dbPath As New DatabasePath With {.MetaData = "Direct=True"}
    dbPath.Port = 5433
    Dim stored As New DatabasePath With {.MetaData = dbPath.MetaData}
    Assert.Equal(5433, stored.Port)
    Assert.True(stored.Direct)
    ' MetaData assigned again after a setting was read gives the new settings.
    stored.MetaData = "Schema=geo;Port=5434"
    Assert.Equal(5434, stored.Port)
    Assert.Equal("geo", stored.Schema)
  End Sub

  <Fact>
  Public Sub MITabFileInfo_ReadsColumnsTypeAndMappability()
    Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "p041_" & Guid.NewGuid().ToString("N"))).FullName
    Try
      Dim tab = Path.Combine(dir, "Flurstueck.TAB")
      File.WriteAllText(tab, String.Join(vbCrLf, "!table", "!version 300", "!charset WindowsLatin1", "",
        "Definition Table", "  Type NATIVE Charset ""WindowsLatin1""", "  Fields 3",
        "    Nummer Char (20) ;", "    Flaeche Decimal (12,2) ;", "    Anzahl Integer ;", ""))
      Dim cols = MITabFileInfo.GetColumns(tab).ToList()
      Assert.Equal({"Nummer", "Flaeche", "Anzahl"}, cols.Select(Function(c) c.Name))
      Assert.Equal({20, 12, 0}, cols.Select(Function(c) c.DataTypeLength))
      Assert.Equal(2, cols(1).DataTypeDecimalplaces)
      Assert.Equal({0, 1, 2}, cols.Select(Function(c) c.DefaultOrder))
      Assert.Equal(MITableType.NATIVE, MITabFileInfo.GetMiTableType(tab))
      Assert.False(MITabFileInfo.TableIsMappable(tab))
      File.WriteAllText(Path.Combine(dir, "Flurstueck.map"), "")
      Assert.True(MITabFileInfo.TableIsMappable(tab))
    Finally
      Directory.Delete(dir, True)
    End Try
  End Sub

  <Fact>
  Public Sub TableColumns_SortByOrderAndCompareByName()
    Dim cols As New TableColumnCollection({New TableColumn With {.Name = "B", .DefaultOrder = 2}, New TableColumn With {.Name = "A", .DefaultOrder = 1}})
    cols.SortBySeqNo()
    Assert.Equal({"A", "B"}, {cols(0).Name, cols(1).Name})
    Assert.True(cols(0).Equals("A"))
    Assert.True(cols(0).Equals(New TableColumn With {.Name = "A", .DefaultOrder = 9}))
    Assert.False(cols(0).Equals(cols(1)))
    Dim infos As New List(Of ColumnInfo) From {New ColumnInfo With {.Name = "y", .SequenceNumber = 5}, New ColumnInfo With {.Name = "x", .SequenceNumber = 3}}
    infos.Sort(New ColumnInfoComparer())
    Assert.Equal("x", infos(0).Name)
  End Sub

  ''' <summary>A bigint column of the database holds values past the 32-bit range; a stored column without length counts as changed.</summary>
  <Fact>
  Public Sub Column_BigintAndStoredColumnCompare()
    Dim col As New Column("FLST_ID") With {.DataType = "bigint"}
    Dim dt As New DataTable()
    dt.Columns.Add(col.ToDataColumn())
    dt.Rows.Add(5000000000L)
    Assert.Equal(5000000000L, CLng(dt.Rows(0)(0)))
    Dim copy As New Column(New Column("FLST_ID", "Flurstück") With {.DataType = "bigint"})
    Dim stored As New ColumnInfo With {.Name = "FLST_ID", .DataType = "bigint", .NetType = copy.Type.FullName, .DataTypeDecimals = 0, .Index = copy.DefaultOrder}
    Assert.False(stored.HasSameDbPropertiesAs(copy, CynoDor.Contracts.Gis.IGis.TableType.Sql, False))
  End Sub

  Private Shared Function NewLinks() As GcfLink
    Dim dt As New DataTable(GcfLink.TableName)
    For Each ci In GcfLink.GetTabInfo().ColumnInfos
      dt.Columns.Add(ci.ColumnName, Type.GetType(ci.DataTypeFullName))
    Next
    dt.Rows.Add(1, "Strasse", "ID", "Haus", "STR_ID", "Einzellink", "", "", False)
    dt.Rows.Add(2, "Haus", "ID", "Foto", "HAUS_ID", "Rating", "", "", False)
    dt.Rows.Add(3, "Foto", "ID", "Notiz", "FOTO_ID", "Gibtsnicht", "", "", False)
    Return New GcfLink(dt)
  End Function

  <Fact>
  Public Sub GcfLink_FindsLinksInBothDirections()
    Dim links = NewLinks()
    Assert.True(links.LinkExists("Haus", "Strasse"))
    Assert.False(links.LinkExists("Strasse", "Foto"))
    Assert.Equal(2, links.GetLinkId("Foto", "Haus"))
    Dim forward = links.GetLinkInfos("Strasse", "Haus")(0)
    Assert.Equal(ILink.LinkVerbindung.Einzellink, forward.Verbindung)
    Assert.Equal("STR_ID", forward.NachTabKey)
    ' The table name matches in any case, as the link filter does.
    Assert.Equal("Haus", Assert.Single(links.GetLinkedTables("strasse", "ID")))
    ' read backwards, the sides swap and a single link becomes a list
    Dim back = links.GetLinkInfos("Haus", "Strasse")(0)
    Assert.Equal(ILink.LinkVerbindung.List, back.Verbindung)
    Assert.Equal("Haus", back.VonTab)
    Assert.Equal("STR_ID", back.VonTabKey)
    Assert.Empty(links.GetForwardLinkInfosList("Haus", "Strasse"))
    Assert.Throws(Of InvalidExpressionException)(Function() links.GetLinkInfos("Foto", "Notiz"))
  End Sub

  ''' <summary>Each single link on the key gives its own target; a link row without KeineLoeschWeitergabe value reads False.</summary>
  <Fact>
  Public Sub GcfLink_JoinLinkedTablesOfOneKey()
    Dim dt As New DataTable(GcfLink.TableName)
    For Each ci In GcfLink.GetTabInfo().ColumnInfos
      dt.Columns.Add(ci.ColumnName, Type.GetType(ci.DataTypeFullName))
    Next
    dt.Rows.Add(1, "Strasse", "ID", "Haus", "STR_ID", "Einzellink", "", "", False)
    dt.Rows.Add(2, "Strasse", "ID", "Laterne", "STR_NR", "Einzellink", "", "", DBNull.Value)
    Dim links As New GcfLink(dt)
    Dim singles As New List(Of ILink.LinkInfo)
    links.GetJoinLinkedTables("Strasse", "ID", singles)
    Assert.Equal({"Haus", "Laterne"}, singles.Select(Function(l) l.NachTab))
    Assert.Equal({"STR_ID", "STR_NR"}, singles.Select(Function(l) l.NachTabKey))
    Assert.False(links.GetLinkInfos("Strasse", "Laterne")(0).KeineLoeschWeitergabe)
    Assert.False(New Config.GcfLinkInfo(dt.Rows(1)).KeineLoeschweitergabe)
  End Sub

  ''' <summary>Every schema definition in Tables gives the updater a table with its name, columns and key.</summary>
  <Fact>
  Public Sub Tables_GetTabInfo_DescribeEachTable()
    Dim tableTypes = GetType(DatabasePath).Assembly.GetTypes().Where(Function(t) t.Namespace = "CynoDor.Project.ManagementData.Tables" AndAlso t.GetMethod("GetTabInfo", Type.EmptyTypes) IsNot Nothing).ToList()
    Assert.True(tableTypes.Count >= 35)
    For Each t In tableTypes
      Dim info = CType(t.GetMethod("GetTabInfo", Type.EmptyTypes).Invoke(Nothing, Nothing), ITableInfo)
      Assert.Equal(CStr(t.GetField("TableName").GetValue(Nothing)), info.TableName)
      Assert.NotEmpty(info.ColumnInfos)
      Assert.Equal(info.ColumnInfos.Count, info.ColumnInfos.Select(Function(c) c.ColumnName).Distinct().Count())
      If info.PrimaryKey IsNot Nothing Then Assert.All(info.PrimaryKey.ColumnInfos, Sub(k) Assert.Contains(k, info.ColumnInfos))
    Next
    Dim groupUser = Tables.GroupUser.GetTabInfo()
    Assert.Equal({"Group", "User"}, groupUser.RelationShipInfos.Select(Function(r) r.PrimaryKeyTableName))
    Dim group = Tables.Group.GetTabInfo()
    Assert.Contains(group.ColumnInfos, Function(c) c.ColumnName = "ChangedDate" AndAlso c.AllowNull)
    Assert.Equal(2, group.TriggerInfos.Count)
  End Sub

  ''' <summary>The config dialog row wrapper reads its cells through the ObjectExtensions conversions, nulls as defaults.</summary>
  <Fact>
  Public Sub GcfDialogInfo_ReadsRowValues()
    Dim dt As New DataTable("Dialog")
    dt.Columns.Add("ID", GetType(Long))
    dt.Columns.Add("Titel", GetType(String))
    dt.Columns.Add("ZeilenAbstand", GetType(Byte))
    dt.Columns.Add("HauptDialog", GetType(Boolean))
    Dim row = dt.Rows.Add(7L, " Haus ", CByte(80), True)
    Dim dlg As New Config.GcfDialogInfo(row)
    Assert.Equal(7L, dlg.Id)
    Assert.Equal("Haus", dlg.Titel)
    Assert.Equal(CByte(50), dlg.ZeilenAbstandOriginal)
    Assert.True(dlg.HauptDialog)
    Dim empty As New Config.GcfDialogInfo(dt.Rows.Add(DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value))
    Assert.Equal(0L, empty.Id)
    Assert.Equal("", empty.Titel)
    Assert.False(empty.HauptDialog)
  End Sub

  ''' <summary>Entries with spaces around the ';' are read past to the wanted item.</summary>
  <Fact>
  Public Sub GcfInfo_ItemsPaddedWithSpaces()
    Dim dt As New DataTable("Control")
    dt.Columns.Add("Funktion", GetType(String))
    dt.Columns.Add("Report", GetType(String))
    Dim row = dt.Rows.Add("Dock=Fill ; Typ=1 ; Width=20", "Dpi=300 ; Values=1 ; Template=a.rpt")
    Assert.Equal("20", New Config.GcfControlInfo(row).GetFunktionItemValue(CynoDor.Contracts.Developer.IGcfControlInfo.ItemNameEnum.Width))
    Assert.Equal("a.rpt", New Config.GcfDialogInfo(row).GetReportItemValue(CynoDor.Contracts.Developer.IGcfDialogInfo.ReportItemType.Template))
  End Sub

  ''' <summary>The relationships the navigation properties name are declared: setting one end fills the other.</summary>
  <Fact>
  Public Sub Relationships_SetOneEndFillTheOther()
    Dim grp As New Group, tbl As New Table, rel As New TableRelation, parent As New GroupFolder, child As New GroupFolder
    tbl.Group = grp
    Assert.Contains(tbl, grp.Table)
    rel.DestinationTable = tbl
    Assert.Contains(rel, tbl.TableRelation1)
    Assert.Empty(tbl.TableRelation)
    child.Parent = parent
    Assert.Contains(child, parent.GroupFolders)
  End Sub

End Class
