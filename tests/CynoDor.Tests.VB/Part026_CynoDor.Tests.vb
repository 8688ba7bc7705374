Imports System.IO
Imports System.Windows.Forms
Imports CynoDor.Developer

''' <summary>
''' The synchronisation of the record card (026 SynchronisationsBL, 027 SynchronisationManagerDLG) on the MapInfo stand-in
''' and a .gcx made here. Its job table lives on SQL Server, which does not run here: Initialize ends at that check.
''' </summary>
Public Class Part026_CynoDor
    Inherits CardContextTests

    ''' <summary>
    ''' 025's .gcx with the synchronisation's metadata: Schacht is the start table, Material a lookup table, Protokoll
    ''' import-only, Leitung not synchronised; a DropTable control lists from Strasse, another from Material.
    ''' </summary>
    Private Shared Function MakeSyncGcx() As String
        Dim path = Part025_Developer.MakeGcx()
        Dim ds As New DataSet
        ds.ReadXmlSchema(GetType(CynoDor.Project.Management.Shared.Globals).Assembly.GetManifestResourceStream("CynoDor.Project.Management.Shared.gcx.xsd"))
        ds.ReadXml(path)
        For Each m In {("Schacht", "Synchronisation", "True"), ("Material", "SyncType", "Lookup"), ("Protokoll", "SyncType", "ImportOnly"), ("Leitung", "SyncType", "NoSync")}
            ds.Tables("MetaRelationen").Rows.Add(ds.Tables("MetaRelationen").Rows.Count + 1, m.Item1, m.Item2, m.Item3)
        Next
        For Each c In {(5, "Strasse"), (6, "Material")}
            Dim r = ds.Tables("Control").NewRow()
            r("Id") = c.Item1 : r("DialogId") = 1 : r("ParentControlId") = 0 : r("Typ") = "DropTable" : r("DBSpalte") = "ID" : r("Funktion") = $"LISTTABLE={c.Item2}"
            ds.Tables("Control").Rows.Add(r)
        Next
        ds.WriteXml(path, XmlWriteMode.IgnoreSchema)
        Return path
    End Function

    ''' <summary>The MapInfo stand-in with Schacht selected, its TAB file at a temp path (with these metadata).</summary>
    Private Shared Function MapInfoWithSchachtTab(ByRef tab As String, Optional syncId As String = Nothing) As CynoDor.Gis.MainGis
        tab = IO.Path.Combine(IO.Path.GetTempPath(), $"Schacht_{Guid.NewGuid():N}.TAB")
        File.WriteAllText(tab, "!table" & vbCrLf & "!version 300" & vbCrLf)
        If syncId IsNot Nothing Then
            Dim meta As New CynoDor.Gis.MI.MetaData(tab)
            meta.SetValue(SynchronisationsBaseBL.ConstMetaKey, syncId)
            meta.Update()
        End If
        Dim gis = Part025_Developer.MapInfoWithSelectedSchacht()
        Global.MapInfo.Application.EvalValues("TableInfo(Schacht, 19)") = tab
        Return gis
    End Function

    <Fact>
    Public Sub Initialize_RefusesWithItsMessageWhenTheJobTableCannotBeReached()
        Dim path = MakeSyncGcx()
        Dim tab As String = Nothing
        Try
            Dim gis = MapInfoWithSchachtTab(tab)
            Dim bl As New SynchronisationsBL
            Dim shown As String = Nothing
            AddHandler bl.ShowMessage, Sub(m) shown = m
            Assert.False(bl.Initialize("Schacht", New Gcf(path), gis.GisData))
            ' The start table's group and its user status were read before the job table (SQL Server) was asked for.
            Assert.Contains(Global.MapInfo.Application.Log, Function(l) l.Contains("Select Gruppen_ID from Relationen where Tabelle = ""Schacht"""))
            Dim nl = System.Environment.NewLine
            Assert.Equal($"{CynoDor.Resources.Resources.WRN_0076}{nl}{nl}{String.Format(CynoDor.Resources.Resources.WRN_0077, "Synchronisation", nl)}", shown)
        Finally
            File.Delete(path) : File.Delete(tab)
        End Try
    End Sub

    <Fact>
    Public Sub Initialize_TakesLookupImportOnlyAndNoSyncTablesFromTheGcf()
        Dim path = MakeSyncGcx()
        Dim tab As String = Nothing
        Try
            Dim gis = MapInfoWithSchachtTab(tab)
            Dim bl As New SynchronisationsBL
            bl.Initialize("Schacht", New Gcf(path), gis.GisData)
            Dim list = Function(name As String) DirectCast(GetType(SynchronisationsBL).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(bl), List(Of String))
            ' Lookup: the meta relation first, then each DropTable's list table, each name once.
            Assert.Equal({"Material", "Strasse"}, list("_lookupTableList"))
            Assert.Equal({"Protokoll"}, list("_importOnlyTableList"))
            Assert.Equal({"Leitung"}, list("_noSyncTables"))
        Finally
            File.Delete(path) : File.Delete(tab)
        End Try
    End Sub

    <Fact>
    Public Sub InitSynchronisation_AsMapBasicCallsIt_RefusesATableThatIsAnExportedPackage()
        Dim path = MakeSyncGcx()
        Dim tab As String = Nothing
        Try
            MapInfoWithSchachtTab(tab, "7")
            Dim ep As New CynoDor.Developer2.EntryPoints()
            Assert.False(ep.InitSynchronisation("Kanal", path))
            ' The package's SyncID (7) in the start table's metadata ends it before anything else is asked.
            Assert.Equal({"Eval: TableInfo(Schacht, 19)"}, Global.MapInfo.Application.Log.Where(Function(l) l.StartsWith("Eval")))
        Finally
            File.Delete(path) : File.Delete(tab)
        End Try
    End Sub

    <Fact>
    Public Sub SyncManagerDialog_OpensUnderXvfb_ItsDataEndsAtTheJobTable()
        Dim tab As String = Nothing
        MapInfoWithSchachtTab(tab)
        File.Delete(tab)
        Using dlg As New CynoDor.Developer.Win.Dialogs.SynchronisationManagerDLG()
            dlg.Show()
            Application.DoEvents()
            Assert.Equal({"Exportieren", "Importieren", "Schließen"}, {"btnExport", "btnImport", "btnSchliessen"}.Select(Function(n) dlg.Controls(n).Text))
            ' Not closed: closing removes the pending export row of the job table, which this form has not loaded.
        End Using
        ' With the groups, the grid binds the job table (SQL Server); unreached, it has no SyncID column to sort by.
        Dim gruppen As New DataTable
        For Each c In {"Gruppenname", "Pfad_id", "Programm", "CFG_Datei"} : gruppen.Columns.Add(c) : Next
        Dim ex = Assert.ThrowsAny(Of ArgumentException)(Function() New CynoDor.Developer.Win.Dialogs.SynchronisationManagerDLG("", gruppen, "tester", New Dictionary(Of String, Long)))
        Assert.Contains("SyncID", ex.Message)
    End Sub

    <Theory>
    <InlineData("missing", 1)>
    <InlineData("notempty", 1)>
    <InlineData("nosyncid", 0)>
    Public Sub StartExport_RefusesAMissingOrFilledFolderAndARowWithoutSyncId(folder As String, syncId As Integer)
        Dim path = MakeSyncGcx()
        Dim tab As String = Nothing
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), $"sync_{Guid.NewGuid():N}")
        If folder <> "missing" Then Directory.CreateDirectory(dir)
        If folder = "notempty" Then File.WriteAllText(IO.Path.Combine(dir, "Schacht.DAT"), "")
        Try
            Dim gis = MapInfoWithSchachtTab(tab)
            Dim bl As New SynchronisationsBL
            ' Initialize ends at the job table here, after it has set up the start table's links the first checks use.
            bl.Initialize("Schacht", New Gcf(path), gis.GisData)
            Dim dt As New DataTable
            For Each c In {"SyncID", "ExportDate", "ExportTime", "Folder", "Description", "Group", "UserName", "ImportDate"} : dt.Columns.Add(c) : Next
            Dim row = dt.Rows.Add(syncId, Nothing, Nothing, dir)
            Dim syncRow As New CynoDor.Data.Tables.User.Syncronisationsverwaltung.SyncManagerRow(row, dt)
            Dim msg As String = Nothing
            Dim status As New List(Of String)
            Select Case folder
                Case "missing"
                    Assert.False(bl.StartExport(syncRow, msg, AddressOf status.Add))
                    Assert.StartsWith(String.Format(CynoDor.Resources.Resources.WRN_0015, dir), msg)
                Case "notempty"
                    Assert.False(bl.StartExport(syncRow, msg, AddressOf status.Add))
                    Assert.StartsWith("Das Exportverzeichnis ist nicht leer", msg)
                Case Else
                    Dim ex = Assert.Throws(Of CynoDor.Shared.Error.WarningException)(Function() bl.StartExport(syncRow, msg, AddressOf status.Add))
                    Assert.Contains(CynoDor.Resources.Resources.WRN_0082, ex.Message)
            End Select
        Finally
            File.Delete(path) : File.Delete(tab)
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

End Class
