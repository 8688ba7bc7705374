Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports CynoDor.Contracts.Gis
Imports CynoDor.Developer2

''' <summary>
''' 028's entry points as MapBasic reaches them (through 042's MapBasicEntryPoints where 042 joins them), on the MapInfo
''' stand-ins and a .gcx made here. The project-management database (SQL Server) does not run here: the jobs that read
''' it end there. The card's modal dialogs are closed by a timer.
''' </summary>
Public Class Part028_Developer2_EntryPoints
    Inherits CardContextTests

    ''' <summary>
    ''' MapInfo and 042 started as the host and 022 start them, MapInfo with the selected Schacht record (025's fixture).
    ''' </summary>
    Private Shared Sub ProgramOnMapInfo()
        Part025_Developer.MapInfoWithSelectedSchacht()
    End Sub

    ''' <summary>Runs the call while a timer closes each form it opens (onCard, when given, handles the card instead); gives what the forms showed.</summary>
    Private Shared Function Run(Of T)(call_ As Func(Of T), shown As List(Of String), Optional onCard As Action(Of Form) = Nothing) As T
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each f In Application.OpenForms.Cast(Of Form)().Except(before).ToList()
                                           Dim texts As New List(Of String)
                                           Dim walk As Action(Of Control) = Sub(c)
                                                                                texts.Add(c.Text)
                                                                                For Each cc As Control In c.Controls : walk(cc) : Next
                                                                            End Sub
                                           walk(f)
                                           ' Mono's message box draws its text: it is read from the form.
                                           texts.Add(TryCast(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f), String))
                                           ' 044's error dialog opens its protocol (F1): the entry written for it names where the job stopped.
                                           Dim protocol = TryCast(f.GetType().GetProperty("ProtocolFile")?.GetValue(f), String)
                                           If protocol IsNot Nothing Then texts.Add(File.ReadLines(protocol, Text.Encoding.GetEncoding(1252)).Last())
                                           shown.Add(f.GetType().Name & ": " & String.Join("|", texts))
                                           If onCard IsNot Nothing AndAlso f.GetType().Name = "KarteiDlg" Then onCard(f) Else f.Close()
                                       Next
                                   End Sub
            timer.Start()
            Return call_()
        End Using
    End Function

    <Fact>
    Public Sub ShowDeveloperKarteiFromMI_AsMapBasicCallsIt_EndsAtTheManagementDatabase()
        ProgramOnMapInfo()
        Dim path = Part025_Developer.MakeGcx()
        Try
            Dim shown As New List(Of String)
            ' The group is looked up in the management database before the card opens; without it 042 gives -1.
            Assert.Equal(-1, Run(Function() CynoDor.Project2.MapBasicEntryPoints.ShowDeveloperKartei("Kanal", path, Guid.NewGuid().ToString(), True, True), shown))
            Assert.Contains(shown, Function(s) s.Contains("CynoDor_ProjektManagementDataStore.ctor") AndAlso s.Contains("ShowDeveloperKarteiFromMI"))
            Assert.DoesNotContain(shown, Function(s) s.StartsWith("KarteiDlg"))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ShowDeveloperKartei_TheLicenceCheckStopsTheCardWithoutALicence()
        ProgramOnMapInfo()
        Dim path = Part025_Developer.MakeGcx()
        Try
            Dim shown As New List(Of String)
            ' Kanal's licence is looked up in the management database, which does not run here: no card, 0.
            Assert.Equal(0, Run(Function() New EntryPoints().ShowDeveloperKartei("Kanal", path, True, IGis.TableType.Gis, "Schacht", New List(Of String)), shown))
            Assert.Contains(shown, Function(s) s.Contains("LicenseBL.CheckLicense"))
            Assert.DoesNotContain(shown, Function(s) s.StartsWith("KarteiDlg"))
        Finally
            File.Delete(path)
        End Try
    End Sub

    ''' <summary>The Gruppen row that relationen links to the selected table (the temp table tmpGruppen), or none.</summary>
    Private Shared Sub Gruppe(cfgFile As String, Optional programm As String = Nothing)
        Dim t As New Global.MapInfo.StandInTable()
        For Each f In {("Gruppenname", 1S), ("CFG_Datei", 1S), ("Programm", 1S), ("UserStatus", 3S)}
            t.FieldList.Add(New Global.MapInfo.StandInField With {.Name = f.Item1, .Type = f.Item2, .Width = 254})
        Next
        If cfgFile IsNot Nothing Then t.RowList.Add(New Dictionary(Of String, String) From {{"Gruppenname", "Liegenschaften"}, {"CFG_Datei", cfgFile}, {"Programm", programm}, {"UserStatus", "1"}})
        Global.MapInfo.Application.Tables("tmpGruppen") = t
        Global.MapInfo.Application.EvalValues("TableInfo(tmpGruppen, 6)") = "F"
        Global.MapInfo.Application.EvalValues("TableInfo(tmpGruppen, 4)") = "4"
        ' MapInfo's rows are read through the temp table tmpGT (the stand-in has one canned answer for it).
        Global.MapInfo.Application.EvalValues("TableInfo(tmpRowCount ,8)") = t.RowList.Count.ToString()
        If cfgFile IsNot Nothing Then Global.MapInfo.Application.EvalValues("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3 & ""@³"" & tmpGT.col4") = String.Join("@³", t.RowList(0).Values)
    End Sub

    <Fact>
    Public Sub ShowAutoKartei_FindsTheGroupOfTheSelectedTable_ThenStopsAtTheLicenceCheck()
        ProgramOnMapInfo()
        Dim path = Part025_Developer.MakeGcx()
        Try
            Gruppe(path, "C:\Programme\CynoDor\Kanal.exe")
            Dim shown As New List(Of String)
            Run(Function()
                    Call New EntryPoints().ShowAutoKartei()
                    Return 0
                End Function, shown)
            Assert.Contains("Do: SELECT Gruppenname,CFG_Datei,Programm,UserStatus FROM Gruppen  WHERE Gruppen_id = (SELECT Gruppen_id FROM relationen WHERE relationen.Tabelle = ""Schacht"") INTO tmpGruppen NOSELECT", Global.MapInfo.Application.Log)
            Assert.Equal("Kanal", CynoDor.ApplicationInfoWin.GetInfoWin.AppName)
            ' The group's card goes through the licence check, which asks the management database (not here): no card.
            Assert.Contains(shown, Function(s) s.Contains("LicenseBL.CheckLicense"))
            Assert.DoesNotContain(shown, Function(s) s.StartsWith("KarteiDlg"))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ShowAutoKartei_WithoutConfiguration_OpensTheMultiEditorPicker()
        ProgramOnMapInfo()
        Gruppe(Nothing)
        Global.MapInfo.Application.Tables("tmpME") = New Global.MapInfo.StandInTable()
        Global.MapInfo.Application.EvalValues("TableInfo(tmpME, 6)") = "F"
        Dim shown As New List(Of String)
        Dim ex = Run(Function() Record.Exception(Sub() Call New EntryPoints().ShowAutoKartei()), shown)
        ' The picker looks for the multi-editor rows of the table; there are none here.
        Assert.Contains("Do: SELECT * FROM gmMultieditor WHERE Bezug = ""Schacht"" INTO tmpME NOSELECT", Global.MapInfo.Application.Log)
        Assert.IsType(Of CynoDor.Shared.Error.InfoException)(ex)
        Assert.Contains("Schacht", ex.Message)
    End Sub

    <Fact>
    Public Sub CommitTableOrGroup_AsMapBasicCallsIt_EndsAtTheManagementDatabase()
        ProgramOnMapInfo()
        Dim shown As New List(Of String)
        ' The table (and its group's AutoCommit) are read from the management database: without it nothing is committed.
        Assert.False(Run(Function() CynoDor.Project2.MapBasicEntryPoints.CommitTableOrGroup(Guid.NewGuid().ToString()), shown))
        Assert.Contains(shown, Function(s) s.Contains("connectionString") AndAlso s.Contains("CommitTableOrGroup"))
        Assert.DoesNotContain(Global.MapInfo.Application.Log, Function(l) l.Contains("COMMIT"))
    End Sub

    <Fact>
    Public Sub ExecutePlugInFunction_FindsTheConfigurationUnderTheApplicationPathAndSetsUpTheCardForThePlugIn()
        ProgramOnMapInfo()
        Dim path = Part025_Developer.MakeGcx()
        File.WriteAllText(path, File.ReadAllText(path).Replace("<Name>Kanal</Name>", "<Name>Kanal</Name><PlugIn>Kanal</PlugIn>"))
        ' The card is set up on level 1: its temp tables are those of level 1.
        For Each level0 In Global.MapInfo.Application.EvalValues.Where(Function(e) e.Key.Contains("_0_1")).ToList()
            Global.MapInfo.Application.EvalValues(level0.Key.Replace("_0_1", "_1_1")) = level0.Value
        Next
        Global.MapInfo.Application.Tables("tmpKartei_1_1") = Global.MapInfo.Application.Tables("Schacht")
        Global.MapInfo.Application.Tables("tmpKarteiAkt_1_1") = Global.MapInfo.Application.Tables("Schacht")
        Try
            Dim shown As New List(Of String)
            Run(Function()
                    Call New EntryPoints().ExecutePlugInFunction("Kanal", IO.Path.GetDirectoryName(path), IO.Path.GetFileName(path), "Strangverfolgung")
                    Return 0
                End Function, shown)
            ' The card the plug-in works on is set up on the selected record, without a dialog.
            Assert.Empty(shown)
            Assert.Contains("Do: FETCH First FROM Selection SELECT * FROM Selection INTO tmpKartei_1_1 NOSELECT", Global.MapInfo.Application.Log)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub DeleteLinkedData_DeletesTheLinkedRowsThenTheSelectedOnesAndCommitsBoth()
        ProgramOnMapInfo()
        Dim path = Part025_Developer.MakeGcx()
        File.WriteAllText(path, File.ReadAllText(path).Replace("</Application>", "</Application><Link><Id>1</Id><Tab1>Schacht</Tab1><Tab2>Anschluss</Tab2><Link1>ID</Link1><Link2>SchachtID</Link2><Verbindung>Tabellen_Verbindung</Verbindung><KeineLoeschWeitergabe>False</KeineLoeschWeitergabe></Link>"))
        With Global.MapInfo.Application.EvalValues
            .Add("TableInfo(Anschluss, 6)", "F") : .Add("TableInfo(tmpDelete1, 8)", "2") : .Add("TableInfo(Query1, 8)", "1")
        End With
        Try
            Dim shown As New List(Of String)
            Dim deleted = Run(Function() New EntryPoints().DeleteLinkedData("Kanal", IO.Path.GetDirectoryName(path), path, "Schacht", "Query1", True), shown)
            Assert.True(deleted, String.Join(Environment.NewLine, shown))
            Dim sent = Global.MapInfo.Application.Log.Where(Function(l) l.StartsWith("Do: ") AndAlso Not l.Contains("PROGRESSBARS")).ToList()
            Assert.Equal({"Do: SELECT * FROM Anschluss WHERE Anschluss.SchachtID IN (SELECT ID FROM Query1 GROUP BY ID)   INTO tmpDelete1 NOSELECT",
                          "Do: DELETE FROM tmpDelete1", "Do: DELETE FROM Query1", "Do: COMMIT Table Anschluss Interactive", "Do: COMMIT Table Schacht Interactive"},
                         sent.Skip(sent.FindIndex(Function(l) l.Contains("INTO tmpDelete1"))))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub GetSqlQueryColumns_GivesTheColumnsTheManagementKeepsForTheTable()
        ProgramOnMapInfo()
        Assert.Equal("*", EntryPoints.GetSqlQueryColumns("Schacht", True))
        Dim grp = CynoDor.Project.ManagementData.Group.CreateGroup(Guid.NewGuid(), "Kanal", 1)
        Dim tbl = CynoDor.Project.ManagementData.Table.CreateTable(Guid.NewGuid(), "Schacht", 1)
        For Each c In {"ID", "Bezeichnung"}.Select(Function(n, i) (n, i))
            tbl.ColumnInfo.Add(CynoDor.Project.ManagementData.ColumnInfo.CreateColumnInfo(Guid.NewGuid(), c.n, c.n, "System.String", "char", c.i))
        Next
        grp.Table.Add(tbl)
        CynoDor.Project.Management.Shared.ApplicationInfo.GetInfo.Groups.Add(grp)
        Assert.Equal("ID,Bezeichnung", EntryPoints.GetSqlQueryColumns("Schacht", True))
    End Sub

    <Fact>
    Public Sub OpenOrRefreshTableInMi_OpensTheTableInMapInfoUnderItsNewName()
        ProgramOnMapInfo()
        Dim tab = IO.Path.Combine(IO.Path.GetTempPath(), "SchachtMi.TAB")
        Assert.True(EntryPoints.OpenOrRefreshTableInMi("Schacht", "SchachtMi", "Select * From Schacht", tab))
        ' Schacht is a MapInfo table: the file at destTablePath is opened under the new name.
        Assert.Equal($"Do: open table ""{tab}"" as ""SchachtMi"" interactive", Global.MapInfo.Application.Log.Last())
    End Sub

    <Fact>
    Public Sub DoSql_RunsTheMacroSqlOnTheDatabaseOfTheTable()
        ProgramOnMapInfo()
        Dim env = Function(n As String, v As String) If(String.IsNullOrEmpty(Environment.GetEnvironmentVariable(n)), v, Environment.GetEnvironmentVariable(n))
        Dim pg As New CynoDor.Gis.PostGis.Data(New CynoDor.Data.PostgreSQL.PgSettings(env("PGHOST", "127.0.0.1"), Integer.Parse(env("PGPORT", "5432")),
            env("PGUSER", "cynodor"), env("PGPASSWORD", "cynodor"), env("PGDATABASE", "cynodor_test"), "public"), "s028")
        Dim name = "t028d" & Guid.NewGuid().ToString("N").Substring(0, 6)
        pg.Execute($"CREATE TABLE public.{name} (id integer PRIMARY KEY, name varchar(20))")
        Try
            pg.Execute($"INSERT INTO public.{name} VALUES (1, 'alt'), (2, 'alt')")
            CynoDor.ApplicationInfoWin.GetInfoWin.MixDataGis.TableManager.AddBaseTable(New CynoDor.Gis.TableManager.TableInfo With {.Name = name, .Schema = "public", .DataGis = pg})
            Dim shown As New List(Of String)
            Dim done = Run(Function() EntryPoints.DoSql($"Update {{{name}}} Set [name] = 'neu' Where [id] = 2", "", False, False, False), shown)
            Assert.True(done, String.Join(Environment.NewLine, shown))
            Assert.Equal("neu", pg.ExecuteScalar($"SELECT name FROM public.{name} WHERE id = 2"))
            Assert.Equal("alt", pg.ExecuteScalar($"SELECT name FROM public.{name} WHERE id = 1"))
        Finally
            pg.Execute($"DROP TABLE IF EXISTS public.{name}")
        End Try
    End Sub

End Class
