Imports System.ComponentModel
Imports System.Data.Odbc
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports CynoDor.Exporter.Controllers
Imports CynoDor.Exporter.Model
Imports CynoDor.Exporter.View
Imports Infragistics.Win.UltraWinTree
Imports OfficeOpenXml
Imports StandInMapInfo = MapInfo.Application

''' <summary>
''' The relation exporter (029, Visual Basic) on the MapInfo stand-in (CynoDor.Interop.MI17) through CynoDor.Gis.
''' </summary>
Public Class Part029_RelationExporterTests

    ''' <summary>A running stand-in MapInfo (found anew by GetInfo) with the tables Strassen, Kanal, Query1 (a query) and Relationen open.</summary>
    Private Shared Sub StartMapInfo()
        GetType(CynoDor.Gis.MapInfo.Common).GetField("_Mi", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        For Each cached In {"_dataGis", "_appGis"}
            GetType(CynoDor.Exporter.GetInfo).GetField(cached, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        Next
        StandInMapInfo.Start()
        Dim names = {"Strassen", "Kanal", "Query1", "Relationen"}
        With StandInMapInfo.EvalValues
            .Add("Numtables()", "4")
            .Add("SelectionInfo(3)", "0")
            .Add("WindowInfo(FrontWindow(),3)", "1")
            For i = 0 To names.Length - 1
                .Add($"TableInfo({i + 1}, 1)", names(i))
                .Add($"TableInfo({names(i)}, 7)", If(names(i) = "Query1", "T", "F"))
                .Add($"TableInfo({names(i)}, 6)", "F")
                StandInMapInfo.Tables.Add(names(i), New Global.MapInfo.StandInTable())
            Next
            ' Relationen names the group of each table: one row (Strassen, Verkehr).
            Dim relationen = StandInMapInfo.Tables("Relationen")
            relationen.FieldList.Add(New Global.MapInfo.StandInField With {.Name = "Tabelle", .Type = 1, .Width = 30})
            relationen.FieldList.Add(New Global.MapInfo.StandInField With {.Name = "Gruppenname", .Type = 1, .Width = 30})
            .Add("TableInfo(Relationen, 4)", "2")
            .Add("TableInfo(tmpRowCount ,8)", "1")
            .Add("tmpGT.col1 & ""@³"" & tmpGT.col2", "Strassen@³Verkehr")
        End With
    End Sub

    ''' <summary>A private member of the form (its controls are the designer's private fields).</summary>
    Private Shared Function Member(Of T)(obj As Object, name As String) As T
        Return CType(obj.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(obj), T)
    End Function

    <Fact>
    Public Sub Controller_GroupsTheOpenTables()
        StartMapInfo()
        Dim relations = New RelationExporterFormController().GetRelationsByGroup()
        Assert.Equal({"Kanal", "Query1", "Relationen", "Strassen"}, relations.Select(Function(r) r.Name))
        Assert.Equal({"", "Abfragen", "", "Verkehr"}, relations.Select(Function(r) r.Group))
    End Sub

    <Fact>
    Public Sub Form_ShowsGroupsAndLetsOnlyTablesBeChosen()
        StartMapInfo()
        Part005_WinTests.OnUiThread(Sub()
                       ' The form is not shown: its Load would export the tables named on the (test host's) command line.
                       Using form As New RelationExporterForm()
                           Dim tree = Member(Of UltraTree)(form, "_cntRelations")
                           Dim export = Member(Of Button)(form, "_cntExportXlsx")
                           GetType(RelationExporterForm).GetMethod("DisplayRelations", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, Nothing)

                           ' Groups first (keyed by the group name, their tables "Group/Name"), then the ungrouped tables.
                           Assert.Equal({"Abfragen", "Verkehr", "Kanal", "Relationen"}, tree.Nodes.Cast(Of UltraTreeNode)().Select(Function(n) n.Key))
                           Assert.Equal("Query1", tree.GetNodeByKey("Abfragen/Query1").Text)
                           Assert.False(export.Enabled)

                           ' A group cannot be chosen; a table can.
                           tree.GetNodeByKey("Verkehr").Selected = True
                           Assert.Empty(tree.SelectedNodes)
                           Assert.False(export.Enabled)
                           tree.GetNodeByKey("Verkehr/Strassen").Selected = True
                           Assert.Equal({"Verkehr/Strassen"}, tree.SelectedNodes.Select(Function(n) n.Key))
                           Assert.True(export.Enabled)
                       End Using
                   End Sub)
    End Sub

    <Fact>
    Public Sub Exporter_ReadsAMissingOdbcSourceThroughMapInfoAndWritesXlsx()
        StartMapInfo()
        With StandInMapInfo.EvalValues
            .Add("GetMetadata$(Kanal, ""\DATALINK\ToolKit"")", "ODBC")
            .Add("GetMetadata$(Kanal, ""\DATALINK\ConnectionString"")", "DSN=CynoDorKanal;DATABASE=kanaldb;UID=gis")
            .Add("GetMetadata$(Kanal, ""\DATALINK\Query"")", "SELECT ""ID"",""OBJECT"" FROM ""KANAL""")
        End With
        Dim prompt As String = Nothing
        Dim exporter As New RelationExporter2Excel()
        Part005_WinTests.OnUiThread(Sub()
                       Dim tm As New Windows.Forms.Timer With {.Interval = 100}
                       AddHandler tm.Tick, Sub()
                                               Dim login = Application.OpenForms.OfType(Of LoginForm)().FirstOrDefault(Function(f) f.Visible)
                                               If login Is Nothing Then Return
                                               tm.Stop()
                                               prompt = login.Controls("cntDb").Text
                                               login.Controls("cntPassword").Text = "geheim"
                                               CType(login.Controls("cntOk"), Button).PerformClick()
                                           End Sub
                       tm.Start()
                       ' No ODBC data source CynoDorKanal here: opening fails, and as no login was refused, no password
                       ' is asked for: the table is read through MapInfo instead (where the stand-in, which holds no
                       ' table info for Kanal, stops).
                       Record.Exception(Sub() exporter.GetDataSetToExport({New Relation("Kanal", "Kanal")}))
                       Assert.Contains("Do: SELECT * FROM Kanal INTO ExportTmp NOSELECT", StandInMapInfo.Log)
                   End Sub)
        Assert.Null(prompt)

        ' The chosen tables go into one workbook, a sheet each (here under Mono no program opens it).
        Dim before = Directory.GetFiles(Path.GetTempPath(), "Export*.xlsx")
        Dim ds As New DataSet()
        Dim strassen = ds.Tables.Add("Strassen")
        strassen.Columns.Add("Name")
        strassen.Rows.Add("Hauptstraße")
        Assert.ThrowsAny(Of Win32Exception)(Sub() exporter.WriteToXlsx(ds))
        Dim written = Directory.GetFiles(Path.GetTempPath(), "Export*.xlsx").Except(before).Single()
        Using package As New ExcelPackage(New FileInfo(written))
            Assert.Equal("Hauptstraße", package.Workbook.Worksheets("Strassen").Cells(2, 1).Text)
        End Using
        File.Delete(written)
    End Sub

End Class
