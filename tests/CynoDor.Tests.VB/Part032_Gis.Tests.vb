Imports System.IO
Imports CynoDor.Contracts.Gis
Imports CynoDor.Extensions
Imports CynoDor.Gis
Imports MiApp = CynoDor.Gis.MapInfo.Application
Imports StandInMapInfo = MapInfo.Application

''' <summary>
''' CynoDor.Gis (032 joined with 031) on the MapInfo stand-ins (COM: CynoDor.Interop.MI17, .NET API: MapInfo.Types)
''' and on the PostgreSQL server of PGHOST/PGPORT/PGUSER/PGPASSWORD/PGDATABASE (127.0.0.1:5432, cynodor, cynodor_test).
''' One class: the MapInfo connection is shared (Common), so these tests run one after the other.
''' </summary>
Public Class Part032_Gis

    ''' <summary>A running stand-in MapInfo, found anew through CreateObject (GetObject on Windows).</summary>
    Private Shared Function ComMapInfo() As MiApp
        GetType(CynoDor.Gis.MapInfo.Common).GetField("_Mi", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        StandInMapInfo.Start()
        Return New MiApp()
    End Function

    Private Shared Function Sent() As List(Of String)
        Return StandInMapInfo.Log.Where(Function(l) Not l.Contains("PROGRESSBARS")).ToList()
    End Function

    <Fact>
    Public Sub Application_OverCom_SendsWindowMapLayerAndTableMapBasic()
        Dim app = ComMapInfo()
        With StandInMapInfo.EvalValues
            .Add("NumWindows()", "2")
            .Add("Numtables()", "3")
            .Add("TableInfo(1, 1)", "Strassen")
            .Add("TableInfo(2, 1)", "Selection")
            .Add("TableInfo(3, 1)", "Query1")
            .Add("TableInfo(Strassen, 7)", "F")
            .Add("TableInfo(Query1, 7)", "T")
            .Add("WindowInfo(8, 13)", "1234")
            .Add("WindowInfo(5, 1)", "Kanalnetz")
        End With

        Assert.Equal(2, app.Windows.Count)
        Assert.Equal({"Strassen", "Query1"}, app.Tables.GetList(True))
        Assert.Equal({"Strassen"}, app.Tables.GetList(False))
        app.Window(7).Close()
        app.Map(5).RemoveLayers("Kanal ""alt""")
        app.Map("Karte").RemoveLayers("Kanal") ' a map asked for by name: the front map window
        app.RunMenuCommand(0)
        app.RunMenuCommand(304)

        Dim done = Sent().Where(Function(l) l.StartsWith("Do: ")).ToList()
        Assert.Equal({"Do: Close Window 1234", "Do: Remove Map Window 5 Layer ""Kanal """"alt""""""", "Do: Remove Map Layer ""Kanal""", "Do: Run menu command id 304"}, done)
    End Sub

    <Fact>
    Public Sub Application_MapById_AfterAMapAskedForByName_TakesThatWindow()
        Dim app = ComMapInfo()
        app.Map("Karte").RemoveLayers("Kanal")
        app.Map(5).RemoveLayers("Kanal")
        Assert.Equal("Do: Remove Map Window 5 Layer ""Kanal""", Sent().Last(Function(l) l.StartsWith("Do: ")))
    End Sub

    <Fact>
    Public Sub Application_ShowSelection_InAMapThatIsNotInFront_WorksOnThatMap()
        Dim app = ComMapInfo()
        With StandInMapInfo.EvalValues
            .Add("SelectionInfo(1)", "Schacht")
            .Add("SelectionInfo(2)", "Query1")
            .Add("SelectionInfo(3)", "2")
            .Add("TableInfo(Schacht, 5)", "T")
            .Add("TableInfo(Query1, 3)", "2")
            .Add("WindowInfo(1234, 3)", "1")
            .Add("MapperInfo(1234, 1)", "500")
        End With
        Assert.True(app.ShowSelection("1234"))
        Dim done = Sent().Where(Function(l) l.StartsWith("Do: ")).ToList()
        Assert.Contains("Do: remove map Window 1234 layer 1", done)
        Assert.Contains("Do: Set Map Window 1234 Redraw ON", done)
    End Sub

    <Fact>
    Public Sub Mapper_SelectableLayers_NamesTheLayersThatCanBeSelected()
        Dim app = ComMapInfo()
        With StandInMapInfo.EvalValues
            .Add("MapperInfo(5,9)", "2")
            .Add("LayerInfo(5,1,1) & "";"" & LayerInfo(5,2,1)", "Flur;Wege")
            .Add("LayerInfo(5, 1, 3)", "F")
            .Add("LayerInfo(5, 2, 3)", "T")
        End With
        Assert.Equal({"Wege"}, app.Map(5).SelectableLayers)
    End Sub

    <Fact>
    Public Sub Application_InitMenu_SetsTheMenuStringOfTheMapBasicApplication()
        Dim app = ComMapInfo()
        Dim mbApp As New Global.MapInfo.StandInMBApplication With {.FullName = "CynoDor.mbx"}
        mbApp.Globals.Add("MenuString", New Global.MapInfo.StandInMBGlobal)
        StandInMapInfo.Applications.Items.Add(mbApp)

        Dim menu As New IGisApplication.MenuItem With {.Name = "CynoDor", .SubItems = New List(Of IGisApplication.MenuItem) From {
            New IGisApplication.MenuItem With {.Name = "Suche", .Id = 7, .Typ = IGisApplication.MenuItemTyp.Makro},
            New IGisApplication.MenuItem With {.Typ = IGisApplication.MenuItemTyp.Linie},
            New IGisApplication.MenuItem With {.Name = "Extras", .SubItems = New List(Of IGisApplication.MenuItem) From {
                New IGisApplication.MenuItem With {.Name = "Kartei", .Typ = IGisApplication.MenuItemTyp.Dialog}}}}}

        Assert.True(app.InitMenu("CynoDor", New List(Of IGisApplication.MenuItem) From {menu}))
        Assert.Equal("create menu ""Extras"" as ""Kartei"" Calling RunDevMenu create menu ""CynoDor"" as ""Suche"" id 7 Calling RunDevMakro,""(-"",""Extras"" as ""Extras""",
                     mbApp.Globals("MenuString").Value)
    End Sub

    <Fact>
    Public Sub Common_ProjektionsClause_GaussKruegerZone3_HasMeridian9AndFalseEasting3500000()
        ComMapInfo()
        Assert.Equal("CoordSys Earth Projection 8, 1000, ""m"", 9, 0, 1, 3500000, 0",
                     New CynoDor.Gis.MapInfo.Common().ProjektionsClause(IGis.GisProjection.Gauss_Krüger_D_r_zone3))
    End Sub

    <Fact>
    Public Sub ApplicationAndData_OverIMapInfoPro_RunMapBasicThroughTheAddInHost()
        ' A host that serves no automation object: MapBasic goes through its .NET API.
        StandInMapInfo.Stop()
        Dim host As New Global.MapInfo.Types.StandInMapInfoPro()
        host.EvalValues.Add("NumWindows()", "1")
        host.EvalValues.Add("WindowInfo(4, 13)", "88")
        Dim app As New MiApp(host)
        Dim data As New CynoDor.Gis.MapInfo.Data(host)

        Assert.Equal(1, app.Windows.Count)
        app.Window(3).Close()
        Assert.Contains("Do: Close Window 88", host.Log)
        Assert.Contains("Eval: NumWindows()", host.Log)
        Assert.True(data.MiDo("Set Map Redraw Off"))
        Assert.Contains("Do: Set Map Redraw Off", host.Log)
    End Sub

    <Fact>
    Public Sub Data_OpensDbmsTablesThroughTheConnectionItBuildsFromTheSettings()
        ComMapInfo()
        Dim data As New CynoDor.Gis.MapInfo.Data()
        Dim tabPath = Path.Combine(Path.GetTempPath(), "Haltung.tab")

        Dim pg As New IGisData.ITable.TableParams With {
            .TableType = IGis.TableType.PostGis, .DbmsOpenType = IGisData.ITable.DbmsOpenType.Link, .NoAddToBaseTableList = True, .Path = tabPath,
            .DbmsConnSettings = New CynoDor.Data.PostgreSQL.PgSettings("db.local", 5433, "gis", "geheim", "kanal", "public"),
            .DbmsSchema = "public", .DbmsTable = "haltung", .DbmsQuery = "id, name", .ReadOnly = True}
        Assert.True(data.Table("Haltung").OpenTable(pg))
        Dim register = Sent().Single(Function(l) l.StartsWith("Do: Register Table"))
        Assert.StartsWith("Do: Register Table ""Haltung"" TYPE ODBC TABLE ""Select id, name From """"public"""".""""haltung"""""" CONNECTION ""Driver={PostgreSQL ANSI};Server=db.local;Port=5433;Database=kanal;Uid=gis;Pwd=geheim;SSLmode=disable;", register)
        Assert.EndsWith($"Toolkit ""ODBC"" Cache Off Autokey ON Versioned Off Workspace """" ParentWorkspace """" Into ""{tabPath}""", register)
        Assert.Equal($"Do: open table ""{tabPath}"" as ""Haltung"" ReadOnly", Sent().Last())

        Dim ora As New IGisData.ITable.TableParams With {
            .TableType = IGis.TableType.Oracle, .DbmsOpenType = IGisData.ITable.DbmsOpenType.View, .NoAddToBaseTableList = True, .Path = tabPath,
            .DbmsConnSettings = New CynoDor.Data.Oracle.OraSettings("orahost/GIS", "scott", "tiger"), .DbmsSchema = "kanal", .DbmsTable = "schacht"}
        Assert.True(data.Table("Schacht").OpenTable(ora))
        Assert.Equal($"Do: Server Link Table ""Select * From """"KANAL"""".""""SCHACHT"""""" Using ""SRVR=orahost/GIS;UID=scott;PWD=tiger"" Toolkit ""ORAINET"" Into Schacht File ""{tabPath}""", Sent().Last())

        ' A table MapInfo has open under that name is refused unless CloseIfOpen is set.
        StandInMapInfo.Tables.Add("Schacht", New Global.MapInfo.StandInTable())
        Assert.Throws(Of CynoDor.Shared.Error.InfoException)(Function() data.Table("Schacht").OpenTable(ora))
        ora.CloseIfOpen = True
        ora.DbmsOpenType = IGisData.ITable.DbmsOpenType.Server
        Assert.True(data.Table("Schacht").OpenTable(ora))
        Assert.Equal("Do: Close Table Schacht Interactive", Sent().Last())
    End Sub

    <Fact>
    Public Sub Data_TempTablesAndSelection()
        ComMapInfo()
        Dim data As New CynoDor.Gis.MapInfo.Data()
        With StandInMapInfo.EvalValues
            .Add("ColumnInfo(Schacht,Name,3)", "1")
            .Add("ColumnInfo(Schacht,Tiefe,3)", "8")
            .Add("SelectionInfo(1)", "Schacht")
            .Add("SelectionInfo(2)", "Query3")
            .Add("SelectionInfo(3)", "4")
        End With

        data.CreateTempTable("Schacht", "tmpAlle", "")
        data.CreateTempTable("Schacht", "tmpS1", "Name", "S ""1""", True)
        data.CreateTempTable("Schacht", "tmpTief", "Tiefe", "2.5", False)
        data.CreateTempTable("Schacht", "tmpZweite", 1)
        Assert.Equal({"Do: SELECT * FROM Schacht WHERE rowid INTO tmpAlle NOSELECT",
                      "Do: SELECT * FROM Schacht WHERE Schacht.Name=""S """"1"""""" INTO tmpS1 NOSELECT",
                      "Do: SELECT * FROM Schacht WHERE Schacht.Tiefe<>2.5 INTO tmpTief NOSELECT",
                      "Do: SELECT * FROM Schacht WHERE rowid=2 INTO tmpZweite NOSELECT"},
                     Sent().Where(Function(l) l.StartsWith("Do: ")))

        Assert.Equal("Schacht", data.Selection.BaseTableName)
        Assert.Equal("Query3", data.Selection.Name)
        Assert.Equal(4, data.Selection.RowCount)
    End Sub

    <Fact>
    Public Sub Data_CreateTempTableByCircle_SendsItsNumbersWithAPointInAPointCulture()
        ComMapInfo()
        Dim data As New CynoDor.Gis.MapInfo.Data()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            data.CreateTempTableByCircle("Schacht", "tmpKreis", 3500000.5, 5700000.25, 2.5)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.Contains("Do: dim TmpDotNetPoint as object  Set Distance Units ""m"" TmpDotNetPoint=CreateCircle(3500000.5,5700000.25,2.5)", Sent())
    End Sub

    Private Shared Function Env(name As String, value As String) As String
        Dim v = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(v), value, v)
    End Function

    Private Shared Function PgGis() As CynoDor.Gis.PostGis.Data
        Dim settings As New CynoDor.Data.PostgreSQL.PgSettings(Env("PGHOST", "127.0.0.1"), Integer.Parse(Env("PGPORT", "5432")),
            Env("PGUSER", "cynodor"), Env("PGPASSWORD", "cynodor"), Env("PGDATABASE", "cynodor_test"), "public")
        Dim gis As New CynoDor.Gis.PostGis.Data(settings, "s032")
        gis.Execute(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PostGis", "mapinfo_mapcatalog.sql")))
        Return gis
    End Function

    <Fact>
    Public Sub PostGis_TablesColumnsRowsAndSpatialQuery()
        Dim gis = PgGis()
        Dim suffix = Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim flurName = "t032f" & suffix, schachtName = "t032s" & suffix
        gis.Execute($"CREATE TABLE public.{flurName} (id integer PRIMARY KEY, name varchar(20), geom geometry(Polygon, 31467))")
        gis.Execute($"CREATE TABLE public.{schachtName} (id integer PRIMARY KEY, tiefe numeric(5,2), geom geometry(Point, 31467))")
        Try
            gis.Execute($"INSERT INTO public.{flurName} VALUES (1, 'Nord', ST_GeomFromText('POLYGON((0 0,10 0,10 10,0 10,0 0))', 31467))")
            gis.Execute($"INSERT INTO public.{schachtName} VALUES (1, 1.5, ST_GeomFromText('POINT(5 5)', 31467)), (2, 2.25, ST_GeomFromText('POINT(20 5)', 31467)), (3, 3, ST_GeomFromText('POINT(1 9)', 31467))")
            For Each t In {flurName, schachtName}
                gis.Execute($"INSERT INTO mapinfo.mapinfo_mapcatalog (spatialtype, tablename, ownername, spatialcolumn, coordinatesystem) VALUES (17.3, '{t}', 'public', 'geom', 'Earth Projection 8, 1000, ""m"", 9, 0, 1, 3500000, 0')")
                gis.TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = t, .Schema = "public", .DataGis = gis})
            Next

            Dim schacht = gis.Table(schachtName)
            Assert.True(schacht.Open)
            Assert.True(schacht.Mappable)
            Assert.Equal({"id", "tiefe"}, schacht.Columns.GetList()) ' the geometry column is hidden
            Assert.Equal("id", schacht.PrimaryKeyColumn)
            Assert.Equal(3, schacht.Rows.Count)
            Assert.Equal(2, schacht.GetDataTable(0, 2, New List(Of String) From {"tiefe"}).Rows.Count)
            Dim dt = schacht.GetDataTable(New List(Of String) From {"tiefe"})
            Assert.Equal(4, dt.NewRow()(gis.KeyColName)) ' a new row follows the rows read
            Assert.Equal("2.25", gis.ExecuteScalar($"SELECT tiefe FROM public.{schachtName} WHERE id = 2"))

            ' Schächte in der Flur: a view over ST_INTERSECTS, made mappable like its base table.
            Dim link As New CynoDor.Contracts.Data.Tables.ILink.LinkInfo With {
                .VonTab = flurName, .VonTabKey = "geom", .NachTab = schachtName, .NachTabKey = "geom",
                .Verbindung = CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung.Überlappen_oder_zu_Teil}
            Dim result = gis.CreateTempTable(flurName, "tmpSchacht", {link}, "id")
            Assert.Equal("tmpSchacht_s032", result.UserTableName)
            Assert.Equal({"1", "3"}, result.GetDataTable("id").Rows.Cast(Of DataRow)().Select(Function(r) r("id").ToString()))
            Assert.True(gis.Table("tmpSchacht").Mappable)
            gis.Table("tmpSchacht").Drop()
            Assert.False(gis.Table("tmpSchacht").Open)
            result = gis.CreateTempTable(flurName, "tmpSchacht", {link}, "a.tiefe > 2", "id")
            Assert.Equal({"3"}, result.GetDataTable("id").Rows.Cast(Of DataRow)().Select(Function(r) r("id").ToString()))
            gis.Table("tmpSchacht").Drop()
            gis.Execute($"DELETE FROM public.{schachtName}")
            Assert.Equal("1", schacht.Column("id").GetAutoValue()) ' the first id of an empty table
        Finally
            gis.Execute($"DROP VIEW IF EXISTS public.""tmpSchacht_s032""", False)
            gis.Execute($"DROP TABLE IF EXISTS public.{flurName}, public.{schachtName}")
            gis.Execute($"DELETE FROM mapinfo.mapinfo_mapcatalog WHERE tablename IN ('{flurName}', '{schachtName}', 'tmpSchacht_s032')")
        End Try
    End Sub

    <Fact>
    Public Sub SqlServerAndOracle_NameTheSessionsTempTablesAndQuoteAsTheirServerReads()
        Dim sql As New CynoDor.Gis.SQLServer.Data(New CynoDor.Data.SqlServer.SqlSettings("sqlhost", "kanal", "sa", "pw"), "s032")
        Dim ora As New CynoDor.Gis.Oracle.Data(New CynoDor.Data.Oracle.OraSettings("orahost/GIS", "scott", "tiger"), "s032")
        sql.TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = "Rinne", .Schema = "dbo", .DataGis = sql})

        Assert.Equal("[dbo].[Rinne]", sql.Table("Rinne", "dbo").NameSql)
        Assert.False(sql.Table("Rinne", "dbo").Temporary)
        Dim temp = sql.Table("tmpSel", "dbo")
        Assert.Equal("[dbo].[tmpSel_s032]", temp.NameSql)
        Assert.True(temp.Temporary)
        Assert.Equal("tmpSel", sql.Table("tmpSel_s032", "dbo").Name)
        Assert.Equal("'O''Neil'", sql.HandleQuotes("O'Neil"))

        Assert.Equal("GIS.TMPSEL_S032", ora.Table("tmpSel", "gis").NameSql)
        Assert.Equal("SELECT length(name) FROM t", ora.FixSqlCommand("SELECT len(name) FROM t"))

        ' A base table whose name ends with the digits of the session id is no temp table (Close would drop it).
        Dim sql21 As New CynoDor.Gis.SQLServer.Data(New CynoDor.Data.SqlServer.SqlSettings("sqlhost", "kanal", "sa", "pw"), "21")
        Dim ora21 As New CynoDor.Gis.Oracle.Data(New CynoDor.Data.Oracle.OraSettings("orahost/GIS", "scott", "tiger"), "21")
        sql21.TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = "Kanal2021", .Schema = "dbo", .DataGis = sql21})
        ora21.TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = "KANAL2021", .Schema = "GIS", .DataGis = ora21})
        Assert.False(sql21.Table("Kanal2021", "dbo").Temporary)
        Assert.False(ora21.Table("KANAL2021", "GIS").Temporary)
    End Sub

    <Fact>
    Public Sub Mix_RoutesEachCommandToTheBackendOfItsBaseTable()
        ComMapInfo()
        Dim pg = PgGis()
        Dim mix As New CynoDor.Gis.Mix.Data(New CynoDor.Gis.MapInfo.Data(), "s032")
        Dim name = "t032m" & Guid.NewGuid().ToString("N").Substring(0, 6)
        pg.Execute($"CREATE TABLE public.{name} (id integer PRIMARY KEY, name varchar(20))")
        Try
            pg.Execute($"INSERT INTO public.{name} VALUES (1, 'alt')")
            mix.TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = name, .Schema = "public", .DataGis = pg})
            mix.TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = "Schacht", .TableType = IGis.TableType.MapInfo})

            ' Database commands get single quotes and the session id; MapInfo's stay as written.
            Assert.True(mix.Execute($"UPDATE public.{name} SET name = ""neu%SESSIONID%"" WHERE id = 1", name))
            Assert.Equal("neu_s032", pg.ExecuteScalar($"SELECT name FROM public.{name} WHERE id = 1"))
            Assert.True(mix.Execute("Update Schacht Set Name = ""neu%SESSIONID%""", "Schacht"))
            Assert.Equal("Do: Update Schacht Set Name = ""neu%SESSIONID%""", Sent().Last())
            ' A value with double quotes or an apostrophe stays one literal on both backends.
            Assert.True(mix.Execute($"Update Schacht Set Name = {mix.HandleQuotes("Kanal ""alt""")}", "Schacht"))
            Assert.Equal("Do: Update Schacht Set Name = ""Kanal """"alt""""""", Sent().Last())
            Assert.Equal("1", mix.ExecuteScalar($"SELECT count(*) FROM public.{name} WHERE name <> {mix.HandleQuotes("Kanal ""alt"" l'eau")}", name))

            Assert.Equal(IGis.TableType.MapInfo, mix.Table("Schacht").TableType)
            Assert.Equal(name, mix.Table(name).UserTableName)
        Finally
            pg.Execute($"DROP TABLE IF EXISTS public.{name}")
        End Try
    End Sub

    Private Const Workspace As String =
"!Workspace
!Version  950
Open Table ""Flur.TAB"" As Flur Interactive
Open Table ""Hilfe.TAB"" As Hilfe Hide Interactive
Add Column ""Flur"" (Flaeche Float)From Flur Set To Area(obj, ""sq m"")
Map From Flur,Wege
  Position (0.05,0.05) Units ""in""
  Width 6 Units ""in"" Height 4 Units ""in""
Set Window FrontWindow() ScrollBars Off Autoscroll On Enhanced On
Set Map
  CoordSys Earth Projection 8, 104, ""m"", 9, 0, 0.9996, 500000, 0
  Zoom 10 Units ""km""
shade 1 with Nutzung values
  ""Acker"" Brush (2,16776960,16777215) ,
  ""Wald"" Brush (2,65280,16777215) Pen (1,2,0)
  default Brush (1,0,16777215)
Set Map
  Layer 1
    Display Value
    Selectable Off
    Label Line None Position Center Pen (1,2,0)
      With Name
      Parallel On Auto Off Overlap Off Duplicates On Offset 2
      Visibility On
  Layer 2
    Display Global
    Global Pen (1,2,0) Brush (2,16777215,16777215)
    Selectable Off
    Label Line None Position Above Right Font (""Arial"",0,9,0) Pen (1,2,0)
      With Name
      Parallel On Auto On Overlap Off Duplicates On Offset 2
      Visibility Zoom (0, 5) Units ""km""
Set Legend
  Layer 1
  Display On
  Shades On
  Symbols Off
  Lines Off
  Count On
  Title ""Nutzung"" Font (""Arial"",0,9,0)
  Subtitle auto Font (""Arial"",0,8,0)
  Ascending On
  Ranges Font (""Arial"",0,8,0)
    auto display off ,
    range ""Acker""  ""Ackerland"" display on ,
    range ""Wald""  ""Wald"" display off
"

    <Fact>
    Public Sub WorkspaceParser_ReadsMapLayersShadesAndLegendsOfAWorkspace()
        Dim app = ComMapInfo()
        With StandInMapInfo.EvalValues
            .Add("LayerInfo(5, 1, 1)", "Flur (Nutzung)")
            .Add("LayerInfo(5, 2, 1)", "Wege")
            .Add("LayerInfo(5, 1, 4)", "F")
        End With
        Dim worFile = Path.Combine(Path.GetTempPath(), $"t032_{Guid.NewGuid():N}.wor")
        File.WriteAllText(worFile, Workspace.Replace(vbCrLf, vbLf), Text.Encoding.GetEncoding(1252))
        Try
            Dim layers As New List(Of IGisApplication.IMapper.ILayer) From {app.Map(5).Layer(0), app.Map(5).Layer(1)}
            Dim parser As New CynoDor.Gis.MapInfo.MiWorkspaceParser(worFile, layers)

            Assert.True(parser.IsValid)
            Assert.Equal("Position (0.05,0.05) Units ""in"" Width 6 Units ""in"" Height 4 Units ""in""", parser.MapSize)
            Assert.StartsWith("CoordSys Earth Projection 8, 104, ""m"", 9, 0, 0.9996, 500000, 0 Zoom 10 Units ""km"" ", parser.MapSettings)
            Assert.Equal("Flaeche", parser.TempColumns.Single().Name)
            Assert.Equal("Flur", parser.TempColumns.Single().TableName)

            Dim layer1 = parser.MapLayer(0), layer2 = parser.MapLayer(1)
            Assert.Equal(CynoDor.Gis.MapInfo.MiWorkspaceParser.Layerdisplaytype.Value, layer1.Display)
            Assert.Equal("center", layer1.Position)
            Assert.Equal("on", layer1.Visibility)
            Assert.Equal(CynoDor.Gis.MapInfo.MiWorkspaceParser.Layerdisplaytype.Global, layer2.Display)
            Assert.Equal("pen (1,2,0) brush (2,16777215,16777215)", layer2.GlobalStyle)
            Assert.Equal("above right", layer2.Position)
            Assert.Equal("On", layer2.Auto)
            Assert.Equal("zoom (0, 5) units ""km""", layer2.Visibility)

            Dim shade = parser.Shades.Single()
            Assert.Equal("Nutzung", shade.ColumnExpression)
            Assert.Equal({"Acker", "Wald"}, shade.ShadeParts.Select(Function(p) p.ColumnValue))
            Assert.Equal("Brush (2,16776960,16777215) Pen (1,2,0)", shade.ShadeParts(0).Style)
            Assert.Equal("Flur ", shade.LayerName)
            Assert.Equal(1, shade.LayerId)

            Dim legend = parser.Legends.Single()
            Assert.Equal("Flur (Nutzung)", legend.LegendName)
            Assert.Equal("""Nutzung"" Font (""Arial"",0,9,0)", legend.Title)
            Assert.Equal("(""Arial"",0,8,0)", legend.RangesFont)
            Assert.Equal({"Acker:Ackerland:True", "Wald:Wald:False"}, legend.Ranges.Select(Function(r) $"{r.Shadecolumnvalue}:{r.DisplayValue}:{r.Display}"))
        Finally
            File.Delete(worFile)
        End Try
    End Sub

    <Fact>
    Public Sub WorkspaceExporter_SavesTheWorkspaceWithTheProjectWindowRenamedMeanwhile()
        Dim app = ComMapInfo()
        With StandInMapInfo.EvalValues
            .Add("FrontWindow()", "102")
            .Add("windowinfo(FrontWindow(), 3)", "1")
            .Add("NumWindows()", "2")
            .Add("WindowInfo(1, 13)", "101")
            .Add("WindowInfo(101, 3)", "1")
            .Add("WindowInfo(101, 16)", "F")
            .Add("WindowInfo(101, 1)", "Kanalnetz")
            .Add("WindowID(1)", "101")
            .Add("WindowID(2)", "102")
            .Add("WindowInfo(102,15)", "Map From Flur")
        End With

        Dim worFile = CynoDor.Gis.MapInfo.MiWorkspaceExporter.ExportWorkspace(app)
        Assert.Equal(Path.Combine(Project.Contracts.Globals.Info.TempPath, "tmpMapWindow.wor"), worFile)
        Assert.Equal({"Do: Set Window 101 Title ""workbook""", $"Do: Save Workspace As ""{worFile}""", "Do: Set Window 101 Title ""Kanalnetz"""},
                     Sent().Where(Function(l) l.StartsWith("Do: ")))

        ' One window: its definition from MapInfo is written as the workspace.
        CynoDor.Gis.MapInfo.MiWorkspaceExporter.ExportWorkspace(app, 102, False)
        Assert.Equal("Map From Flur", File.ReadAllText(worFile))
        File.Delete(worFile)
    End Sub

    <Fact>
    Public Sub WorkspaceExporter_AFailedExportGivesNothingNotTheFileOfAnOlderOne()
        Dim app = ComMapInfo()
        StandInMapInfo.EvalValues.Add("FrontWindow()", "102")
        StandInMapInfo.EvalValues.Add("windowinfo(FrontWindow(), 3)", "1")
        Dim worFile = Path.Combine(Project.Contracts.Globals.Info.TempPath, "tmpMapWindow.wor")
        Directory.CreateDirectory(Path.GetDirectoryName(worFile))
        File.WriteAllText(worFile, "Map From Alt")
        ' MapInfo cannot tell its windows, so the project window is not found and nothing is exported.
        Try
            Assert.Null(CynoDor.Gis.MapInfo.MiWorkspaceExporter.ExportWorkspace(app))
        Finally
            File.Delete(worFile)
        End Try
    End Sub

    <Fact>
    Public Sub MetaData_ReadsChangesAndWritesTheMetadataBlockOfATabFile()
        Dim nl = Environment.NewLine
        Dim definition = $"!table{nl}!version 300{nl}!charset WindowsLatin1{nl}{nl}Definition Table{nl}  Type NATIVE Charset ""WindowsLatin1""{nl}  Fields 1{nl}    Name Char (20) ;"
        Dim tabFile = Path.Combine(Path.GetTempPath(), $"t032_{Guid.NewGuid():N}.TAB")
        File.WriteAllText(tabFile, definition & $"{nl}begin_metadata{nl}""\IsReadOnly"" = ""FALSE""{nl}""\Autor"" = ""Bär""{nl}""\Abfrage"" = ""Name = """"A""""""{nl}""\Zustaendige Dienststelle"" = ""Tiefbau""{nl}end_metadata{nl}",
                          Text.Encoding.GetEncoding(1252))
        Try
            Dim md As New CynoDor.Gis.MI.MetaData(tabFile)
            Assert.Equal("Bär", md.GetValue("Autor"))
            Assert.Equal("Name = ""A""", md.GetValue("\Abfrage"))
            Assert.Equal("Tiefbau", md.GetValue("Zustaendige Dienststelle")) ' a key longer than 20 characters

            md.SetValue("Autor", "Müller")
            md.SetValue("Zustaendige Dienststelle", "Kanalbau")
            md.SetValue("Bemerkung", "mit ""Anführung""")
            md.SetValue("IsReadOnly", "TRUE")
            md.RemoveKey("Abfrage")
            Assert.True(md.Update())

            Dim reread As New CynoDor.Gis.MI.MetaData(tabFile)
            Assert.Equal({"IsReadOnly=FALSE", "Autor=Müller", "Zustaendige Dienststelle=Kanalbau", "Bemerkung=mit ""Anführung"""}, reread.GetItems().Select(Function(i) $"{i.Key}={i.Value}"))
            Assert.True(reread.GetItems()(0).IsReadOnly)
            Dim written = File.ReadAllText(tabFile, Text.Encoding.GetEncoding(1252))
            Assert.StartsWith(definition, written)
            Assert.Contains($"begin_metadata{nl}""\IsReadOnly"" = ""FALSE""{nl}""\Autor"" = ""Müller""{nl}""\Zustaendige Dienststelle"" = ""Kanalbau""{nl}""\Bemerkung"" = ""mit """"Anführung""""""{nl}end_metadata", written)
        Finally
            File.Delete(tabFile)
        End Try
    End Sub

    <Fact>
    Public Sub MetaData_UpdateWritesTheTabFileOfMapInfoBackAsItWas()
        ' MapInfo writes a "ReadOnly" line before the block; each Update writes it once, on its own line.
        Dim nl = Environment.NewLine
        Dim tab = $"!table{nl}!version 300{nl}{nl}Definition Table{nl}  Fields 1{nl}    Name Char (20) ;{nl}ReadOnly{nl}begin_metadata{nl}""\IsReadOnly"" = ""FALSE""{nl}end_metadata{nl}"
        Dim tabFile = Path.Combine(Path.GetTempPath(), $"t032_{Guid.NewGuid():N}.TAB")
        File.WriteAllText(tabFile, tab, Text.Encoding.GetEncoding(1252))
        Try
            Assert.True(New CynoDor.Gis.MI.MetaData(tabFile).Update())
            Assert.True(New CynoDor.Gis.MI.MetaData(tabFile).Update())
            Assert.Equal(tab, File.ReadAllText(tabFile, Text.Encoding.GetEncoding(1252)))
        Finally
            File.Delete(tabFile)
        End Try
    End Sub

    <Fact>
    Public Sub MetaData_UpdateWritesAnEmptyMetadataBlockBack()
        Dim nl = Environment.NewLine
        Dim tab = $"!table{nl}!version 300{nl}{nl}Definition Table{nl}  Fields 1{nl}    Name Char (20) ;{nl}ReadOnly{nl}begin_metadata{nl}end_metadata{nl}"
        Dim tabFile = Path.Combine(Path.GetTempPath(), $"t032_{Guid.NewGuid():N}.TAB")
        File.WriteAllText(tabFile, tab, Text.Encoding.GetEncoding(1252))
        Try
            Assert.True(New CynoDor.Gis.MI.MetaData(tabFile).Update())
            Assert.Equal(tab, File.ReadAllText(tabFile, Text.Encoding.GetEncoding(1252)))
        Finally
            File.Delete(tabFile)
        End Try
    End Sub

    <Fact>
    Public Sub TableManager_ResolvesTempTablesOfTempTablesToTheirBaseTable()
        ComMapInfo()
        Dim mix As New CynoDor.Gis.Mix.Data(New CynoDor.Gis.MapInfo.Data(), "s032")
        mix.TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = "Schacht", .TableType = IGis.TableType.MapInfo})

        mix.CreateTempTable("Schacht", "tmpTief", "Tiefe > 2")
        mix.CreateTempTable("tmpTief", "tmpErster", 0)
        Assert.Equal({"Do: SELECT * FROM Schacht WHERE Tiefe > 2 INTO tmpTief NOSELECT", "Do: SELECT * FROM tmpTief WHERE rowid=1 INTO tmpErster NOSELECT"},
                     Sent().Where(Function(l) l.StartsWith("Do: ")))
        Assert.Equal("Schacht", mix.TableManager.GetBaseTable("TMPERSTER", True).Name)
        Assert.Equal("Schacht", mix.TableManager.GetBaseTable("tmpTief").Name)
        Assert.Throws(Of CynoDor.Shared.Error.WarningException)(Function() mix.TableManager.GetBaseTable("tmpErster"))
    End Sub

    <Fact>
    Public Sub TableManager_GetBaseTable_GivesTheDatabaseTableOfItsBaseName()
        ' As Mix registers a database table that MapInfo opened under another name.
        Dim gis = PgGis()
        Dim name = "t032h" & Guid.NewGuid().ToString("N").Substring(0, 6)
        gis.TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = name.ToUpper(), .BaseName = name, .Schema = "public", .DataGis = gis})
        Assert.Equal(name, gis.TableManager.GetBaseTable(name.ToUpper()).UserTableName)
    End Sub

    <Fact>
    Public Sub SelectionManager_KeepsOneSelectionTablePerBaseTable()
        Dim sm As New SelectionManager()
        sm.Add("selA", "Schacht")
        sm.Add("selB", "Schacht")
        Assert.Equal("Schacht", sm.GetBaseTableName("SELB"))
        Assert.Equal("selA", sm.GetTempTableName("Schacht"))
        Assert.Equal("unbekannt", sm.GetBaseTableName("unbekannt"))

        sm.Add("selA", "Haltung")
        Assert.Equal("Haltung", sm.GetBaseTableName("selA"))
        Assert.False(sm.ContainsBaseTable("Schacht"))
        sm.Remove("selA")
        Assert.Equal({"selB"}, sm.GetTempTableNames())
        Assert.Empty(sm.GetBaseTableNames())

        sm.AddModifiedTable("Schacht")
        sm.AddModifiedTables(New List(Of String) From {"Schacht", "Haltung"})
        Assert.Equal({"Schacht", "Haltung"}, sm.GetModifiedTableNames())
    End Sub

    <Fact>
    Public Sub SelectionManager_RemovingTheSecondSelectionTableKeepsTheFirstForItsBaseTable()
        Dim sm As New SelectionManager()
        sm.Add("selA", "Schacht")
        sm.Add("selB", "Schacht")
        sm.Remove("selB")
        Assert.Equal("selA", sm.GetTempTableName("Schacht"))
    End Sub

    <Fact>
    Public Sub GisExtensions_MapBasicKeywordsAndHiddenColumns()
        Assert.Equal("On Off Off", $"{True.ToOnOff()} {False.ToOnOff()} {CType(Nothing, Boolean?).ToOnOff()}")
        Assert.Equal("Ja Nein", $"{True.ToJaNein()} {False.ToJaNein()}")
        Assert.Equal("On Suspended", $"{True.ToOnSuspended()} {False.ToOnSuspended()}")

        Dim dt As New DataTable()
        For Each c In {"id", "MI_STYLE", "Geom", "RowId", "name", "geoloc.sdo_srid"}
            dt.Columns.Add(c)
        Next
        Assert.Same(dt, dt.RemoveHiddenColumnsFromDataTable())
        Assert.Equal({"id", "name"}, dt.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
    End Sub

    <Fact>
    Public Sub Data_AddTable_CreatesATabFileFromADataTableAndWritesItsRows()
        ComMapInfo()
        Dim data As New CynoDor.Gis.MapInfo.Data()
        ' MapInfo has a table Punkte open: it is closed, made anew from the DataTable and opened again.
        StandInMapInfo.Tables.Add("Punkte", New Global.MapInfo.StandInTable())
        With StandInMapInfo.EvalValues
            .Add("TableInfo(Punkte, 6)", "F")
            .Add("TableInfo(Punkte, 4)", "2")
            .Add("ColumnInfo(Punkte,COL1,1)", "Nr")
            .Add("ColumnInfo(Punkte,COL2,1)", "Name")
        End With
        Dim dt As New DataTable("Punkte")
        dt.Columns.Add("Nr", GetType(Integer))
        dt.Columns.Add("Name", GetType(String)).MaxLength = 12
        dt.Rows.Add(7, "Schacht ""7""")
        Dim tabPath = Path.Combine(Path.GetTempPath(), "Punkte.tab")

        data.AddTable(dt, New IGisData.ITable.TableParams With {.Path = tabPath, .Hide = True})
        Assert.Equal({"Do: Close Table Punkte Interactive",
                      $"Do: Create Table Punkte (Nr Integer, Name Char(12)) File ""{tabPath}""",
                      "Do: INSERT INTO Punkte ( Nr, Name) VALUES ( 7, ""Schacht """"7"""""")" & vbCrLf,
                      "Do: COMMIT Table Punkte Interactive",
                      "Do: Close Table Punkte Interactive",
                      $"Do: Open Table ""{tabPath}"" As Punkte Hide "}, Sent().Where(Function(l) l.StartsWith("Do: ")))
        Assert.Equal(DataRowState.Unchanged, dt.Rows(0).RowState)
        ' Rows already accepted, as GetDataTable gives them, are written too.
        data.AddTable(dt, New IGisData.ITable.TableParams With {.Path = tabPath, .Hide = True})
        Assert.Equal(2, Sent().Where(Function(l) l.StartsWith("Do: INSERT INTO Punkte")).Count)
    End Sub

End Class
