Imports System.IO
Imports System.Windows.Forms
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data.PostgreSQL

''' <summary>
''' The sewer tools (019 CynoDor.Developer.Kanal) as 028's EntryPoints call them (MapBasic through 042), on MapInfo and
''' 042 started as the host and 022 start them (both MapInfo stand-ins) and the PostgreSQL server of
''' PGHOST/PGPORT/PGUSER/PGPASSWORD/PGDATABASE: a schema of their own with a small network (Kanten, Knoten,
''' KantenBefahrungZustand, FilmObjekte), dropped afterwards; the trace functions (019 cynodor_kanten_strangverfolgung.sql)
''' are loaded first.
'''   A1 -AL1-> S2;  S1 -H1-> S2 -H2-> S3 -H3-> S4
''' </summary>
Public Class Part019_DeveloperKanal
    Inherits CardContextTests
    Implements IDisposable

    Private ReadOnly _schema As String = "t019_" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly _db As PgDatabase

    Private Shared Function Env(name As String, value As String) As String
        Dim v = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(v), value, v)
    End Function

    Public Sub New()
        Dim settings As New PgSettings(Env("PGHOST", "127.0.0.1"), Integer.Parse(Env("PGPORT", "5432")),
            Env("PGUSER", "cynodor"), Env("PGPASSWORD", "cynodor"), Env("PGDATABASE", "cynodor_test"), _schema)
        _db = New PgDatabase(settings)
        For Each sqlFile In {Path.Combine("PostGis", "mapinfo_mapcatalog.sql"), "cynodor_kanten_strangverfolgung.sql"}
            _db.ExecuteNonQuery(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sqlFile)))
        Next
        _db.ExecuteNonQuery($"CREATE SCHEMA {_schema};
            CREATE TABLE {_schema}.""Knoten"" (""KnotenID"" bigint PRIMARY KEY, ""Objektbezeichnung"" varchar(20));
            CREATE TABLE {_schema}.""Kanten"" (""KantenID"" integer PRIMARY KEY, ""Objektbezeichnung"" varchar(20), ""KnotenZulauf"" varchar(20), ""KnotenAblauf"" varchar(20));
            CREATE TABLE {_schema}.""KantenBefahrungZustand"" (""ID"" serial PRIMARY KEY, ""KantenID"" integer, ""Zustand"" varchar(20));
            CREATE TABLE {_schema}.""FilmObjekte"" (""FilmObjekteID"" serial PRIMARY KEY, ""Objektbezeichnung"" varchar(20), ""Typ"" integer);
            INSERT INTO {_schema}.""Knoten"" VALUES (1, 'S1'), (2, 'S2'), (3, 'S3'), (4, 'S4'), (5, 'A1');
            INSERT INTO {_schema}.""Kanten"" VALUES (10, 'H1', 'S1', 'S2'), (11, 'H2', 'S2', 'S3'), (12, 'H3', 'S3', 'S4'), (13, 'AL1', 'A1', 'S2');
            INSERT INTO {_schema}.""KantenBefahrungZustand"" (""KantenID"", ""Zustand"") VALUES (11, 'Riss');
            INSERT INTO {_schema}.""FilmObjekte"" (""Objektbezeichnung"", ""Typ"") VALUES ('S1', 1), ('S1', 1), ('S1', 4), ('S2', 1);")
        ' The card program in MapInfo Pro; its sewer layers are open from the sewer database.
        StartMapInfoAnd042()
        For Each layer In {"Schacht", "Haltung", "KantenBefahrungZustand"}
            CynoDor.ApplicationInfoWin.GetInfoWin.MixDataGis.TableManager.AddBaseTable(New CynoDor.Gis.TableManager.TableInfo With {
                .Name = layer, .TableType = IGis.TableType.PostGis, .Schema = _schema, .DbSettings = settings})
        Next
    End Sub

    Private Sub DropSchema() Implements IDisposable.Dispose
        _db.ExecuteNonQuery($"DROP SCHEMA {_schema} CASCADE")
        Unregister("Schacht", "Haltung", "KantenBefahrungZustand", "FilmObjekte")
        MyBase.Dispose()
    End Sub

    ''' <summary>The GIS layer keeps one list of base tables per process: these are MapInfo's again (as when none is registered).</summary>
    Private Shared Sub Unregister(ParamArray names As String())
        Dim tables = DirectCast(GetType(CynoDor.Gis.TableManager).GetField("_baseTables", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            GetValue(CynoDor.ApplicationInfoWin.GetInfoWin.MixDataGis.TableManager), IDictionary)
        For Each name In names
            tables.Remove(name)
        Next
    End Sub

    Private ReadOnly Property SessionId As String
        Get
            Return CynoDor.ApplicationInfoWin.GetInfoWin.MixDataGis.SessionId
        End Get
    End Property

    Private Function Sent() As List(Of String)
        Return Global.MapInfo.Application.Log.Where(Function(l) l.StartsWith("Do: ")).ToList()
    End Function

    ''' <summary>
    ''' Runs an entry point as MapBasic does; the message boxes it shows (its result, or the error it reports) are closed
    ''' and their caption and text handed back.
    ''' </summary>
    Private Shared Function Boxes(entryPoint As Action) As List(Of String)
        Dim shown As New List(Of String)
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                                    shown.Add(f.Text & ": " & String.Join(" ", f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                        Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) fi.GetValue(f))))
                                    f.Close()
                                Next
                            End Sub
        tm.Start()
        Try
            entryPoint()
        Finally
            tm.Stop()
        End Try
        Return shown
    End Function

    <Fact>
    Public Sub KanalLaengsschnitt_CopiesTheTracedCourseIntoTempTabsThroughMapInfo()
        Dim startknoten = "H1", endknoten = "H3"
        Dim result As Integer
        Assert.Empty(Boxes(Sub() result = New CynoDor.Developer2.EntryPoints().KanalLaengsschnitt(startknoten, endknoten)))
        Assert.Equal(1, result)
        Assert.Equal(("H1", "H3"), (startknoten, endknoten))
        Dim temp = CynoDor.Project.Management.Shared.ApplicationInfo.GetInfo.TempPath
        ' Each server table is opened in MapInfo from the sewer database and saved as <dest>N.TAB, then <dest>NN.TAB.
        For Each dest In {"VerfolgungZuAblauf", "VerfolgungBefahrung", "VerfolgungKnoten", "VerfolgungKanten"}
            Dim server = $"{dest}_{SessionId}"
            Dim register = Sent().FindIndex(Function(l) l.StartsWith($"Do: Register Table ""{server}"" TYPE ODBC TABLE ""Select * From """"{_schema}"""".""""{server}"""""""))
            Dim commitN = Sent().IndexOf($"Do:  COMMIT Table {server} as ""{Path.Combine(temp, dest & "N.TAB")}"" TYPE Native")
            Dim commitNN = Sent().IndexOf($"Do:  COMMIT Table {dest} as ""{Path.Combine(temp, dest & "NN.TAB")}"" TYPE Native")
            Assert.True(register >= 0 AndAlso commitN > register AndAlso commitNN > commitN, dest)
        Next
        ' The edge ID table only feeds the trace: it is dropped.
        Assert.False(_db.TableExists($"VerfolgungKantenIDs_{SessionId}", _schema))
    End Sub

    <Fact>
    Public Sub Laengsschnitt_FindsNoCourseAgainstTheFlow_TracesFromTheEndEdgeAndSwapsTheEdges()
        Dim startknoten = "H3", endknoten = "H1"
        Assert.Empty(Boxes(Sub() Call New CynoDor.Developer2.EntryPoints().KanalLaengsschnitt(startknoten, endknoten)))
        Assert.Equal(("H1", "H3"), (startknoten, endknoten))
        Assert.Contains(Sent(), Function(l) l.StartsWith($"Do: Register Table ""VerfolgungKanten_{SessionId}"""))
    End Sub

    <Fact>
    Public Sub KanalStrangverfolgung_CopiesTheStrandIntoProfilK()
        Dim result As Integer
        Assert.Empty(Boxes(Sub() result = New CynoDor.Developer2.EntryPoints().KanalStrangverfolgung(2, True)))
        Assert.Equal(1, result)
        Dim temp = CynoDor.Project.Management.Shared.ApplicationInfo.GetInfo.TempPath
        Assert.Contains($"Do:  COMMIT Table VerfolgungKanten_{SessionId} as ""{Path.Combine(temp, "Profil_KN.TAB")}"" TYPE Native", Sent())
        Assert.Contains($"Do:  COMMIT Table Profil_K as ""{Path.Combine(temp, "Profil_KNN.TAB")}"" TYPE Native", Sent())
    End Sub

    ''' <summary>What the trace functions leave for MapInfo to copy: the course's edges and nodes in order.</summary>
    <Fact>
    Public Sub TraceFunctions_ReturnTheirTablesWithTheEdgesInFlowOrder()
        Dim trace = Function(fn As String, args As Object()) _db.GetList(fn, CommandType.StoredProcedure,
            args.Concat({_schema, "s019"}).Select(Function(v) New CynoDor.Contracts.Data.IDatabase.DataParameter With {.Value = v}).ToList())
        Dim edges = Function(table As String) _db.GetList($"SELECT ""Objektbezeichnung"" FROM {_schema}.""{table}_s019"" ORDER BY ""Reihenfolge"", 1")
        Assert.Equal(5, trace("cynodor_kanten_strangverfolgung", {"H1", "H3"}).Count)
        Assert.Equal({"H1", "H2", "H3"}, edges("VerfolgungKanten"))
        Assert.Equal({"S1", "S2", "S3", "S4"}, edges("VerfolgungKnoten"))
        Assert.Equal({"AL1"}, _db.GetList($"SELECT ""Objektbezeichnung"" FROM {_schema}.""VerfolgungZuAblauf_s019"""))
        Assert.Empty(trace("cynodor_kanten_strangverfolgung", {"H3", "H1"}))
        ' The whole strand from S2 (KnotenID 2): downstream H2, H3; upstream H1 and the inlet AL1.
        trace("cynodor_kanten_strangverfolgung_gesamt", {2L, True})
        Assert.Equal({"H2", "H3"}, edges("VerfolgungKanten"))
        trace("cynodor_kanten_strangverfolgung_gesamt", {2L, False})
        Assert.Equal({"AL1", "H1"}, edges("VerfolgungKanten"))
    End Sub

    <Fact>
    Public Sub KanalDbInfo_ShowsTheSewerDatabase()
        Dim box = Boxes(Sub() Call New CynoDor.Developer2.EntryPoints().KanalDbInfo()).Single()
        Assert.StartsWith("Kanal: ", box)
        Assert.Contains($"Datenbanksystem: PostGis{Environment.NewLine}Server: {Env("PGHOST", "127.0.0.1")}{Environment.NewLine}Datenbank: {Env("PGDATABASE", "cynodor_test")}{Environment.NewLine}Version: PostgreSQL ", box)
    End Sub

    <Fact>
    Public Sub KanalDbInfo_SchachtNotFromADatabase_OnlyHints()
        Unregister("Schacht")
        Assert.Contains("Konnte keine Datenbankverbindung für Tabelle Schacht ermitteln!", Boxes(Sub() Call New CynoDor.Developer2.EntryPoints().KanalDbInfo()).Single())
    End Sub

    ''' <summary>
    ''' The card of Part025 with the Kanal plug-in and its film button; the selected record is a pipe of the given
    ''' Objektart/Typ, the films are counted in FilmObjekte on PostgreSQL (two of Anlagentyp 1, one of 4 for "S1").
    ''' </summary>
    <Theory>
    <InlineData(1, 0, "Filme (2)", True)>
    <InlineData(2, 2, "Filme (1)", True)>
    <InlineData(2, 0, "Filme (0)", False)>
    Public Sub KanalXPlugin_FilmButtonCountsTheRecordsFilmsThroughTheCard(objektart As Integer, typ As Integer, caption As String, enabled As Boolean)
        Dim path = Part025_Developer.MakeGcx()
        Try
            Dim ds As New DataSet
            ds.ReadXmlSchema(GetType(CynoDor.Project.Management.Shared.Globals).Assembly.GetManifestResourceStream("CynoDor.Project.Management.Shared.gcx.xsd"))
            ds.ReadXml(path)
            ds.Tables("Application").Rows(0)("PlugIn") = "Kanal"
            ds.Tables("Control").Rows.Add(ds.Tables("Control").Rows(0).ItemArray)
            With ds.Tables("Control").Rows(4)
                .Item("Id") = 5 : .Item("Typ") = "SpecialButton" : .Item("Text1") = "Filme ({0})" : .Item("DBSpalte") = DBNull.Value : .Item("Funktion") = "GroovyMacro=FilmStarter"
            End With
            ds.WriteXml(path, XmlWriteMode.IgnoreSchema)
            Unregister("Schacht")
            Dim gis = Part025_Developer.MapInfoWithSelectedSchacht()
            ' The selected record is a pipe: Objektbezeichnung, Objektart and Typ beside the fixture's columns.
            With Global.MapInfo.Application.Tables("Schacht")
                .FieldList.AddRange({"Objektbezeichnung", "Objektart", "Typ"}.Select(Function(n, i) New Global.MapInfo.StandInField With {.Name = n, .Type = If(i = 0, 1S, 3S), .Width = 20}))
                .RowList(0).Add("Objektbezeichnung", "S1") : .RowList(0).Add("Objektart", CStr(objektart)) : .RowList(0).Add("Typ", CStr(typ))
            End With
            With Global.MapInfo.Application.EvalValues
                .Item("TableInfo(tmpKarteiAkt_0_1, 4)") = "7"
                .Add(String.Join(" & ""@³"" & ", Enumerable.Range(1, 7).Select(Function(i) $"tmpGT.col{i}")), $"1@³S1@³T@³Beton@³S1@³{objektart}@³{typ}")
            End With
            DirectCast(gis.GisData, CynoDor.Gis.BaseDataGis).TableManager.AddBaseTable(New CynoDor.Gis.TableManager.TableInfo With {.Name = "FilmObjekte", .TableType = IGis.TableType.PostGis, .Schema = _schema, .DbSettings = _db.DbSet})
            Dim bl As New CynoDor.Developer.KarteiBL(True)
            Assert.Equal(1, bl.Init(New CynoDor.Developer.Gcf(path), gis, 0))
            Dim button = bl.Gcf.GetControlInfosByTyp(bl.DlgInfo.ID, "SpecialButton").Single()
            Assert.Equal(caption, bl.GetSpecialButtonCaption(button))
            Assert.Equal(enabled, bl.GetSpecialButtonEnabled(button))
        Finally
            File.Delete(path)
        End Try
    End Sub

End Class
