Imports System.Windows.Forms
Imports System.IO
Imports CynoDor.Contracts.Developer
Imports CynoDor.Developer
Imports CynoDor.Developer.Macro

''' <summary>
''' The card's context is 040's one ApplicationInfo: these tests keep its per-user INI in a temp folder (XDG_CONFIG_HOME,
''' Mono's ApplicationData) and drop the instance afterwards, so other test classes start their own.
''' </summary>
Public MustInherit Class CardContextTests
    Implements IDisposable

    Private Shared ReadOnly ConfigHome As String = IO.Path.Combine(IO.Path.GetTempPath(), "cd025_cfg_" & Guid.NewGuid.ToString("N"))

    Protected Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", ConfigHome)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GetType(CynoDor.Project.Management.Shared.ApplicationInfo).GetField("_applicationInfo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' MapInfo running as the host example starts it (the .NET host and its automation object, both stand-ins), and 042
    ''' started as 022's CynoDorAddIn.Initialize starts it. Under Mono 042's Caliburn bootstrapper (WPF) cannot load; it
    ''' comes after 042 has set up its Globals over the session.
    ''' </summary>
    Friend Shared Sub StartMapInfoAnd042()
        Dim host As New Global.MapInfo.Types.StandInMapInfoPro()
        Global.MapInfo.Application.Start()
        Try
            Dim unused As New CynoDor.Project2.EntryPoints(host, host.RunMapBasicApplication("CynoDor.mbx"), Nothing)
        Catch ex As TypeLoadException When Type.GetType("Mono.Runtime") IsNot Nothing
        End Try
    End Sub

End Class

''' <summary>
''' The record card (025 CynoDor.Developer with what only 026/027 hold, 027 CynoDor.Developer.Win, 028 CynoDor.Developer2,
''' 019 CynoDor.Developer.Kanal) on a .gcx configuration made here and the MapInfo stand-in.
''' </summary>
Public Class Part025_Developer
    Inherits CardContextTests

    ''' <summary>
    ''' The DataSet of a .gcx written by MakeGcx, read with 040's gcx.xsd, to change before it is written back.
    ''' </summary>
    Friend Shared Function ReadGcx(path As String) As DataSet
        Dim ds As New DataSet
        ds.ReadXmlSchema(GetType(CynoDor.Project.Management.Shared.Globals).Assembly.GetManifestResourceStream("CynoDor.Project.Management.Shared.gcx.xsd"))
        ds.ReadXml(path)
        Return ds
    End Function

    ''' <summary>
    ''' A .gcx (the DataSet of 040's gcx.xsd) with one main dialog on table Schacht and its field controls; with
    ''' linkedRecordsBox a DialogBox lists the linked Haltung records (dialog 2, Schacht.ID = Haltung.SchachtID).
    ''' </summary>
    Friend Shared Function MakeGcx(Optional autoStyleColumn As String = Nothing, Optional historyTable As String = Nothing, Optional linkedRecordsBox As Boolean = False, Optional bezeichnungFormat As String = Nothing) As String
        Dim ds As New DataSet
        ds.ReadXmlSchema(GetType(CynoDor.Project.Management.Shared.Globals).Assembly.GetManifestResourceStream("CynoDor.Project.Management.Shared.gcx.xsd"))
        ds.Tables("Application").Rows.Add(ds.Tables("Application").NewRow().ItemArray)
        With ds.Tables("Application").Rows(0)
            .Item("Id") = 1 : .Item("Name") = "Kanal" : .Item("Version") = "1.0"
        End With
        Dim dlg = ds.Tables("Dialog").NewRow()
        If historyTable IsNot Nothing Then ds.Tables("Application").Rows(0)("HistorieTabelle") = historyTable
        If autoStyleColumn IsNot Nothing Then ds.Tables("Application").Rows(0)("Objektgestaltung") = True : dlg("AutoStyleSpalte") = autoStyleColumn
        dlg("Id") = 1 : dlg("Tabelle") = "Schacht" : dlg("Titel") = "Schacht" : dlg("HauptDialog") = True : dlg("Schluesselspalte") = "ID" : dlg("ZeilenAbstand") = 24 : dlg("SpaltenAbstand") = 10
        ds.Tables("Dialog").Rows.Add(dlg)
        Dim ctl = Sub(id As Integer, typ As String, col As String, funktion As String)
                      Dim r = ds.Tables("Control").NewRow()
                      r("Id") = id : r("DialogId") = 1 : r("ParentControlId") = 0 : r("Typ") = typ : r("Text1") = col : r("DBSpalte") = col
                      r("Funktion") = funktion : r("Zeile") = id : r("Spalte") = 1 : r("Breite") = 30 : r("Breite1") = 10 : r("Hoehe") = 1
                      ds.Tables("Control").Rows.Add(r)
                  End Sub
        ctl(1, "EditBox", "ID", "")
        ctl(2, "EditBox", "Bezeichnung", "DEFAULTWERT=neu;READONLY=0")
        If bezeichnungFormat IsNot Nothing Then ds.Tables("Control").Rows(1)("Format") = bezeichnungFormat
        ctl(3, "CheckBox", "Saniert", "")
        ctl(4, "DropList", "Material", "LISTID=1;WIDTH=100")
        If linkedRecordsBox Then
            ds.Tables("Dialog").Rows.Add(ds.Tables("Dialog").NewRow().ItemArray)
            With ds.Tables("Dialog").Rows(1)
                .Item("Id") = 2 : .Item("Tabelle") = "Haltung" : .Item("HauptDialog") = False : .Item("Schluesselspalte") = "HID" : .Item("Ueberschrift") = "HID;Laenge"
            End With
            ds.Tables("Link").Rows.Add(1, "Schacht", "Haltung", "ID", "SchachtID", "Tabellen_Verbindung", "False")
            ctl(5, "DialogBox", Nothing, "DIALOGNR=2")
        End If
        For Each v In {"Beton", "Steinzeug", "PVC"}
            Dim lv = ds.Tables("ListValue").NewRow()
            lv("Id") = ds.Tables("ListValue").Rows.Count + 1 : lv("ListId") = 1 : lv("Value") = v : lv("Sort") = ds.Tables("ListValue").Rows.Count + 1
            ds.Tables("ListValue").Rows.Add(lv)
        Next
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), $"Part025_{Guid.NewGuid():N}.gcx")
        ds.WriteXml(path, XmlWriteMode.IgnoreSchema)
        Return path
    End Function

    <Fact>
    Public Sub Gcf_ReadsTheDialogAndItsFieldControlsFromAGcx()
        Dim path = MakeGcx()
        Try
            Dim gcf As New Gcf(path)
            Dim main = gcf.GetDialogInfos(True).Single()
            Assert.Equal("Schacht", main.Tabelle)
            Assert.Equal("Kanal", gcf.AppName)
            Dim controls = gcf.GetControlInfos(main.ID, 0)
            Assert.Equal({"EditBox", "EditBox", "CheckBox", "DropList"}, controls.Select(Function(c) c.Typ))
            ' The card's Funktion entries are read by the item's name (016 ItemNameEnum, the names of 025).
            Dim drop = gcf.GetControlInfosByTyp(main.ID, "DropList").Single()
            Assert.Equal("1", drop.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListId))
            Assert.Equal("neu", controls(1).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.DefaultWert))
            Assert.Equal(path, DirectCast(gcf, IGcfInfo).GetGcfPath())
        Finally
            File.Delete(path)
        End Try
    End Sub

    ''' <summary>
    ''' MapInfo and 042 started (StartMapInfoAnd042), MapInfo answering the card: table Schacht with one selected record,
    ''' the temp tables the card selects into, and the answers to its SelectionInfo/TableInfo/ColumnInfo questions.
    ''' Gives the card's GIS as 028's entry points join it (their context, ApplicationInfoWin).
    ''' </summary>
    Friend Shared Function MapInfoWithSelectedSchacht() As CynoDor.Gis.MainGis
        StartMapInfoAnd042()
        Dim t As New Global.MapInfo.StandInTable()
        For Each f In {("ID", 3S), ("Bezeichnung", 1S), ("Saniert", 6S), ("Material", 1S)}
            t.FieldList.Add(New Global.MapInfo.StandInField With {.Name = f.Item1, .Type = f.Item2, .Width = 20})
        Next
        t.RowList.Add(New Dictionary(Of String, String) From {{"ID", "1"}, {"Bezeichnung", "S1"}, {"Saniert", "T"}, {"Material", "Beton"}})
        For Each name In {"Schacht", "Query1", "tmpKartei_0_1", "tmpKarteiAkt_0_1"}
            Global.MapInfo.Application.Tables(name) = t
        Next
        With Global.MapInfo.Application.EvalValues
            .Add("SelectionInfo(1)", "Schacht") : .Add("SelectionInfo(2)", "Query1") : .Add("SelectionInfo(3)", "1")
            .Add("TableInfo(Schacht, 6)", "F") : .Add("TableInfo(Query1, 3)", "1") : .Add("TableInfo(tmpRowCount ,8)", "1")
            .Add("TableInfo(tmpKarteiAkt_0_1, 4)", "4") : .Add("TableInfo(tmpKarteiAkt_0_1, 6)", "F") : .Add("TableInfo(tmpKarteiAkt_0_1, 8)", "1")
            .Add("ColumnInfo(Query1,ID,3)", "4") : .Add("ColumnInfo(Schacht,ID,3)", "4") : .Add("ColumnInfo(Schacht,Bezeichnung,3)", "1")
            .Add("ColumnInfo(tmpKarteiAkt_0_1,ID,3)", "4") : .Add("ColumnInfo(tmpKarteiAkt_0_1,Bezeichnung,3)", "1")
            For Each c In {"ID", "Bezeichnung", "Saniert", "Material"}.Select(Function(n, i) (n, i + 1))
                .Add($"ColumnInfo(tmpKarteiAkt_0_1,COL{c.Item2},1)", c.Item1)
            Next
            ' one record with this key: the primary key check passes
            .Add("tmpScalar.col1", "1")
            .Add("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3 & ""@³"" & tmpGT.col4", "1@³S1@³T@³Beton")
        End With
        Return DirectCast(CynoDor.ApplicationInfoWin.GetInfoWin.MainGis, CynoDor.Gis.MainGis)
    End Function

    <Fact>
    Public Sub Card_OpensTheSelectedRecordWithItsFieldControls()
        Dim path = MakeGcx()
        Try
            Dim gis = MapInfoWithSelectedSchacht()
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), gis, 0))
            Assert.Equal("Schacht", bl.DlgInfo.Tabelle)
            Using dlg As New CynoDor.Developer.Win.Dialogs.KarteiDlg(bl)
                dlg.InitDlg()
                dlg.Show()
                Application.DoEvents()
                Dim all As New List(Of Control)
                Dim walk As Action(Of Control) = Sub(c)
                                                     all.Add(c)
                                                     For Each cc As Control In c.Controls : walk(cc) : Next
                                                 End Sub
                walk(dlg)
                ' The field controls the .gcx names, bound to the selected record.
                Assert.Equal({"EditBox", "EditBox", "CheckBox", "DropList"}, all.Select(Function(c) c.GetType()).Where(Function(ty) ty.Namespace = "CynoDor.Developer.Win.Controls" AndAlso {"EditBox", "CheckBox", "DropList"}.Contains(ty.Name)).Select(Function(ty) ty.Name))
                Assert.Contains(all, Function(c) TypeOf c Is TextBox AndAlso c.Text = "1")
                Assert.Contains(all, Function(c) c.Text = "S1")
                Assert.True(all.OfType(Of Global.Infragistics.Win.UltraWinEditors.UltraCheckEditor)().Single().Checked)
                Assert.Equal("Beton", all.OfType(Of Global.Infragistics.Win.UltraWinEditors.UltraComboEditor)().Single().Text)
                dlg.Close()
            End Using
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Card_AFormatWithADecimalCommaOpensTheCard()
        Dim path = MakeGcx(bezeichnungFormat:="{10,2} m")
        Try
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), MapInfoWithSelectedSchacht(), 0))
            Using dlg As New CynoDor.Developer.Win.Dialogs.KarteiDlg(bl)
                dlg.InitDlg()
                dlg.Show()
                Application.DoEvents()
                Assert.Contains(Part025_DeveloperCard.AllControls(dlg), Function(c) c.Text = "S1")
                dlg.Close()
            End Using
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Card_ACaptionOnTopWiderThanItsFieldWidensTheControl()
        Dim path = MakeGcx()
        Try
            ' Bezeichnung: caption on top, caption column 20, field 5 (SpaltenAbstand 10)
            Dim ds = ReadGcx(path)
            With ds.Tables("Control").Select("DBSpalte = 'Bezeichnung'").Single()
                .Item("Oben1") = True : .Item("Breite") = 5 : .Item("Breite1") = 20
            End With
            ds.WriteXml(path, XmlWriteMode.IgnoreSchema)
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), MapInfoWithSelectedSchacht(), 0))
            Using dlg As New CynoDor.Developer.Win.Dialogs.KarteiDlg(bl)
                dlg.InitDlg()
                dlg.Show()
                Application.DoEvents()
                Dim box = Part025_DeveloperCard.AllControls(dlg).OfType(Of CynoDor.Developer.Win.Controls.EditBox)().Single(Function(b) b.CtlInfo.DbSpalte = "Bezeichnung")
                ' the caption's column, not only the field, sets the width: the caption is not cut off
                Assert.True(box.Width >= 20 * box.SpaltenAbstand, $"{box.Width} < {20 * box.SpaltenAbstand}")
                dlg.Close()
            End Using
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Card_ADropListWhoseListIsEmptyOpensEmpty()
        Dim path = MakeGcx()
        Try
            ' The DropList's list 9 has no entries, and the record holds no Material.
            File.WriteAllText(path, File.ReadAllText(path).Replace("LISTID=1;", "LISTID=9;"))
            Dim gis = MapInfoWithSelectedSchacht()
            Global.MapInfo.Application.EvalValues("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3 & ""@³"" & tmpGT.col4") = "1@³S1@³T@³"
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), gis, 0))
            Using dlg As New CynoDor.Developer.Win.Dialogs.KarteiDlg(bl)
                dlg.InitDlg()
                Dim combo = Part025_DeveloperCard.AllControls(dlg).OfType(Of Global.Infragistics.Win.UltraWinEditors.UltraComboEditor)().Single()
                Assert.Equal((0, -1), (combo.Items.Count, combo.SelectedIndex))
            End Using
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Card_AFieldMadeEditableLaterSavesWhatTheUserTypes()
        Dim path = MakeGcx()
        Try
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), MapInfoWithSelectedSchacht(), 0))
            Using dlg As New CynoDor.Developer.Win.Dialogs.KarteiDlg(bl)
                dlg.InitDlg()
                dlg.Show()
                Application.DoEvents()
                ' Bezeichnung is read-only by the .gcx (READONLY=0) until the card makes it editable.
                Dim editors = Part025_DeveloperCard.AllControls(dlg).OfType(Of TextBoxBase)().ToList()
                Dim field = editors.Single(Function(c) c.Text = "S1")
                bl.SetControlReadOnlyByDbSpalte("Bezeichnung", False)
                field.Focus()
                Application.DoEvents()
                field.Text = "S2"
                editors.First(Function(c) c IsNot field).Focus()
                Application.DoEvents()
                Assert.Equal("S2", bl.GetControlValueByDBSpalte("Bezeichnung"))
            End Using
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Card_WithALinkedRecordsBox_OpensAndListsTheLinkedRecord()
        Dim path = MakeGcx(linkedRecordsBox:=True)
        Try
            Dim gis = MapInfoWithSelectedSchacht()
            Dim haltung As New Global.MapInfo.StandInTable()
            For Each c In {"HID", "SchachtID", "Laenge"}
                haltung.FieldList.Add(New Global.MapInfo.StandInField With {.Name = c, .Type = 1S, .Width = 20})
            Next
            haltung.RowList.Add(New Dictionary(Of String, String) From {{"HID", "H1"}, {"SchachtID", "1"}, {"Laenge", "12.5"}})
            For Each name In {"Haltung", "tmpKarteiCtl_0_1_5"}
                Global.MapInfo.Application.Tables(name) = haltung
                Global.MapInfo.Application.EvalValues($"TableInfo({name}, 4)") = "3"
                Global.MapInfo.Application.EvalValues($"TableInfo({name}, 6)") = "F"
            Next
            Global.MapInfo.Application.EvalValues("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3") = "H1@³1@³12.5"
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), gis, 0))
            Using dlg As New CynoDor.Developer.Win.Dialogs.KarteiDlg(bl)
                ' The box pins its grid's dummy column to 1 pixel and draws its cell buttons.
                dlg.InitDlg()
                dlg.Show()
                Application.DoEvents()
                Assert.Contains("Do: SELECT * FROM Haltung WHERE Haltung.SchachtID IN (SELECT ID FROM tmpKarteiAkt_0_1 GROUP BY ID)   INTO tmpKarteiCtl_0_1_5 NOSELECT", Global.MapInfo.Application.Log)
                Dim grid = Part025_DeveloperCard.AllControls(dlg).OfType(Of CynoDor.Win.Controls.BaseGrid)().Single(Function(g) g.DataSource IsNot Nothing)
                Assert.Equal("H1", grid.DataSource.Rows.Cast(Of DataRow)().Single()("HID"))
                ' Delete with no row selected (the grid gives index -1) does nothing.
                Global.MapInfo.Application.Log.Clear()
                bl.DeleteDialogBoxValue(bl.Gcf.GetControlInfosByTyp(1, "DialogBox").Single(), -1, Nothing)
                Assert.DoesNotContain(Global.MapInfo.Application.Log, Function(l) l.StartsWith("Do: DELETE"))
                dlg.Close()
            End Using
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Card_TitleSuffixFollowsItsOwnCardWhileASecondCardIsOpen()
        Dim path = MakeGcx()
        Dim path2 = IO.Path.ChangeExtension(path, ".2.gcx")
        File.WriteAllText(path2, File.ReadAllText(path).Replace("<Titel>Schacht</Titel>", "<Titel>Zweite</Titel>"))
        Try
            Dim gis = MapInfoWithSelectedSchacht()
            Dim bl As New KarteiBL(True), bl2 As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), gis, 0))
            Using dlg As New CynoDor.Developer.Win.Dialogs.KarteiDlg(bl)
                dlg.InitDlg()
                Assert.Equal(1, bl2.Init(New Gcf(path2), gis, 0))
                Using dlg2 As New CynoDor.Developer.Win.Dialogs.KarteiDlg(bl2)
                    dlg2.InitDlg()
                    ' a plug-in appends to the first card's title
                    bl.SetDialogTitleByDialogId(1, "(S1)", False)
                    Assert.Equal($" {CynoDor.Resources.Resources.DLG_0225} Schacht (S1)", dlg.Text)
                End Using
            End Using
        Finally
            File.Delete(path) : File.Delete(path2)
        End Try
    End Sub

    <Fact>
    Public Sub Card_APictureThatCannotBeReadOnReloadLeavesNoOldPictureShown()
        Dim path = MakeGcx()
        Dim pic = IO.Path.ChangeExtension(path, ".png")
        Try
            Using bmp As New Drawing.Bitmap(8, 8)
                bmp.Save(pic, Drawing.Imaging.ImageFormat.Png)
            End Using
            ' a PictureBox showing the picture file beside the .gcx (ITM_33: a path relative to the .gcx)
            Dim ds = ReadGcx(path)
            Dim r = ds.Tables("Control").NewRow()
            r.ItemArray = ds.Tables("Control").Rows(0).ItemArray
            r("Id") = 6 : r("Typ") = "PictureBox" : r("DBSpalte") = DBNull.Value : r("Zeile") = 6 : r("Hoehe") = 3 : r("Funktion") = "ITM_33=" & IO.Path.GetFileName(pic)
            ds.Tables("Control").Rows.Add(r)
            ds.WriteXml(path, XmlWriteMode.IgnoreSchema)
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), MapInfoWithSelectedSchacht(), 0))
            Using dlg As New CynoDor.Developer.Win.Dialogs.KarteiDlg(bl)
                dlg.InitDlg()
                dlg.Show()
                Application.DoEvents()
                Dim box = Part025_DeveloperCard.AllControls(dlg).OfType(Of CynoDor.Developer.Win.Controls.PictureBox)().Single()
                Assert.NotNull(box.Pic1.Image)
                ' the file is no picture any more when the card reloads its record
                File.WriteAllText(pic, "no picture")
                bl.DialogRefresh()
                Application.DoEvents()
                Assert.Null(box.Pic1.Image)
                dlg.Close()
            End Using
        Finally
            File.Delete(path)
            File.Delete(pic)
        End Try
    End Sub

    <Fact>
    Public Sub Card_AKeyThatIsNotUniqueAsksThroughTheKeyDialogEvent()
        Dim path = MakeGcx()
        Try
            Dim gis = MapInfoWithSelectedSchacht()
            Global.MapInfo.Application.EvalValues("tmpScalar.col1") = "2"
            Dim bl As New KarteiBL(True)
            Dim asked As String = Nothing
            AddHandler bl.ShowPrimKeyDlg, Sub(dlgInfo, keyVal) asked = $"{dlgInfo.Tabelle}.{dlgInfo.Schluesselspalte}={keyVal}"
            bl.Init(New Gcf(path), gis, 0)
            Assert.Equal("Schacht.ID=1", asked)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Card_NavigatesToTheNextSelectedRecord()
        Dim path = MakeGcx()
        Try
            Dim gis = MapInfoWithSelectedSchacht()
            Global.MapInfo.Application.EvalValues("SelectionInfo(3)") = "2"
            Global.MapInfo.Application.EvalValues("TableInfo(tmpRowCount ,8)") = "2"
            Global.MapInfo.Application.Tables("Schacht").RowList.Add(New Dictionary(Of String, String) From {{"ID", "2"}, {"Bezeichnung", "S2"}, {"Saniert", "F"}, {"Material", "PVC"}})
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), gis, 0))
            Assert.Equal((0, 2), (bl.DataPosition, bl.DataCount))
            Global.MapInfo.Application.Log.Clear()
            Assert.True(bl.FetchRecord(1))
            Assert.Equal(1, bl.DataPosition)
            Assert.Contains("Do: SELECT * FROM tmpKartei_0_1 WHERE tmpKartei_0_1.rowid=2 INTO tmpKarteiAkt_0_1 NOSELECT", Global.MapInfo.Application.Log)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Card_ALabelWithTheSumOfTheLinkedRecords_ShowsItOnEveryRefresh()
        Dim path = MakeGcx(linkedRecordsBox:=True)
        Dim ds = ReadGcx(path)
        ' a Label without a column: the sum of Laenge over the Schacht's Haltung records
        Dim r = ds.Tables("Control").NewRow()
        r("Id") = 6 : r("DialogId") = 1 : r("ParentControlId") = 0 : r("Typ") = "Label" : r("Text1") = "Summe" : r("Zeile") = 6 : r("Spalte") = 1
        r("Funktion") = "Funktion=Sum(Laenge);Tabelle2=Haltung;Tabelle_bearbeiten=Haltung" : r("Breite") = 30 : r("Breite1") = 10 : r("Hoehe") = 1
        ds.Tables("Control").Rows.Add(r)
        ds.WriteXml(path, XmlWriteMode.IgnoreSchema)
        Try
            Dim gis = MapInfoWithSelectedSchacht()
            Dim haltung As New Global.MapInfo.StandInTable()
            For Each c In {"HID", "SchachtID", "Laenge"}
                haltung.FieldList.Add(New Global.MapInfo.StandInField With {.Name = c, .Type = 1S, .Width = 20})
            Next
            With Global.MapInfo.Application.EvalValues
                For Each name In {"Haltung", "tmpKarteiCtl_0_1_5", "tmpKartei_0_1_F_Haltung"}
                    Global.MapInfo.Application.Tables(name) = haltung
                    .Item($"TableInfo({name}, 4)") = "3" : .Item($"TableInfo({name}, 6)") = "F"
                Next
                .Item("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3") = "H1@³1@³12.5"
                ' MapInfo sums into a dynamic column of the record's selection
                .Item("TableInfo(tmpKarteiAkt_0_1, 3)") = "2"
                .Item("ColumnInfo(tmpKarteiAkt_0_1,tmpFktValue6,1)") = "tmpFktValue6" : .Item("ColumnInfo(tmpKarteiAkt_0_1,tmpFktValue6,3)") = "8"
            End With
            Global.MapInfo.Application.Tables("tmpKarteiAkt_0_1").RowList(0)("tmpFktValue6") = "12.5"
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), gis, 0))
            Dim label = bl.Gcf.GetControlInfo(6)
            Assert.Equal(12.5, CDbl(bl.GetDataValue(label)))
            Assert.Equal(12.5, CDbl(bl.GetDataValue(label)))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Card_WritesAnEditedValueToTheTableOnApply()
        Dim path = MakeGcx()
        Try
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), MapInfoWithSelectedSchacht(), 0))
            Global.MapInfo.Application.Log.Clear()
            Dim msg As String = Nothing
            bl.SetControlValueByDBSpalte("Bezeichnung", "S2", msg)
            bl.ApplyData()
            Dim done = Global.MapInfo.Application.Log.Where(Function(l) l.StartsWith("Do: ") AndAlso Not l.Contains("PROGRESSBARS")).ToList()
            Dim update = done.FindIndex(Function(l) l.StartsWith("Do: UPDATE tmpKarteiAkt_0_1 SET") AndAlso l.Contains("Bezeichnung=""S2"" WHERE rowid=1"))
            Assert.True(update >= 0)
            Assert.True(done.IndexOf("Do: COMMIT Table Schacht Interactive") > update)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Card_DeletesTheRecordAndCommitsTheTable()
        Dim path = MakeGcx()
        Try
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), MapInfoWithSelectedSchacht(), 0))
            Global.MapInfo.Application.Log.Clear()
            Dim cancel As Boolean
            bl.DeleteData(cancel, False)
            Assert.False(cancel)
            Dim done = Global.MapInfo.Application.Log.Where(Function(l) l.StartsWith("Do: ") AndAlso Not l.Contains("PROGRESSBARS")).ToList()
            Assert.Equal({"Do: DELETE FROM tmpKarteiAkt_0_1", "Do: COMMIT Table Schacht Interactive"}, done)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Card_AutomaticStyling_SendsTheChangedStyleValueThenEndsWhereTheCodeEnds()
        Dim path = MakeGcx(autoStyleColumn:="Material")
        Try
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), MapInfoWithSelectedSchacht(), 0))
            Global.MapInfo.Application.Log.Clear()
            Dim msg As String = Nothing
            bl.SetControlValueByDBSpalte("Material", "PVC", msg)
            ' The styling call itself is not written in the code (NotImplementedException "ObjektgestaltungsCalling ...").
            Assert.Throws(Of NotImplementedException)(Sub() bl.ApplyData())
            Assert.Contains("Do: INSERT INTO gmAutoStyle (KeyCol,Value) VALUES (""Material"", ""PVC"")", Global.MapInfo.Application.Log)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Gcf_CheckConfig_RefusesAHistoryTableThatIsNotOpen()
        Dim path = MakeGcx(historyTable:="Historie")
        Try
            Dim gis = MapInfoWithSelectedSchacht()
            Dim ex = Assert.Throws(Of CynoDor.Shared.Error.WarningException)(Function() New Gcf(path).CheckConfig(gis.GisData))
            Assert.Contains("Historie", ex.Message)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Report_ExportsTheLinkedTableOfADialogButtonOnce()
        Dim path = MakeGcx(linkedRecordsBox:=True)
        Try
            ' the linked Haltung records behind a DialogButton (link 1) instead of a box
            Dim ds = ReadGcx(path)
            With ds.Tables("Control").Select("Typ = 'DialogBox'").Single()
                .Item("Typ") = "DialogButton" : .Item("Funktion") = "DIALOGNR=2;CITEMLINKGCFID=1"
            End With
            ds.WriteXml(path, XmlWriteMode.IgnoreSchema)
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), MapInfoWithSelectedSchacht(), 0))
            Global.MapInfo.Application.Log.Clear()
            ' No OleDb here: the report stops at the index table of its .mdb, after the tables are exported into it.
            Assert.Throws(Of NotImplementedException)(Function() New Report(False, "Schacht.rpt", bl))
            Assert.Single(Global.MapInfo.Application.Log, Function(l) l.StartsWith("Do: Commit Table") AndAlso l.EndsWith("Table ""Haltung_ID"""))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub PrintDataTablePdf_WritesTheRecordsFieldsIntoThePdf()
        CynoDor.ApplicationInfoDev.Init(New Global.MapInfo.Types.StandInMapInfoPro(), Nothing)
        Dim dt As New DataTable("Schacht")
        dt.Columns.Add("ID") : dt.Columns.Add("Bezeichnung") : dt.Columns.Add("Material")
        dt.Rows.Add("7", "Schacht am Markt", "Beton")
        Dim pdfPath = IO.Path.Combine(CynoDor.ApplicationInfoDev.GetInfoDev.TempPath, "Print.pdf")
        File.Delete(pdfPath)
        Dim print As New PrintDataTablePdf(dt)
        Try
            print.Print()
        Catch ex As System.ComponentModel.Win32Exception
            ' no PDF viewer here: the file is written before it is opened
        End Try
        Try
            Dim reader As New iTextSharp.text.pdf.PdfReader(pdfPath)
            Dim content = System.Text.Encoding.GetEncoding(1252).GetString(reader.GetPageContent(1))
            reader.Close()
            Assert.Contains("(Schacht am Markt)", content)
            Assert.Contains("(Bezeichnung:", content)
        Finally
            File.Delete(pdfPath)
        End Try
    End Sub

    <Fact>
    Public Sub PrintDataTablePdf_AFailedPrintLeavesThePdfFileFree()
        CynoDor.ApplicationInfoDev.Init(New Global.MapInfo.Types.StandInMapInfoPro(), Nothing)
        Dim pdfPath = IO.Path.Combine(CynoDor.ApplicationInfoDev.GetInfoDev.TempPath, "Print.pdf")
        File.Delete(pdfPath)
        ' A table without records leaves the document without pages: Print fails.
        Dim print As New PrintDataTablePdf(New DataTable("Schacht"))
        Assert.ThrowsAny(Of Exception)(Sub() print.Print())
        ' The next print opens the file as the constructor does, not locked by the failed one.
        Using fs As New FileStream(pdfPath, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
        File.Delete(pdfPath)
    End Sub

    <Theory>
    <InlineData("[Schacht].{ID}", "Schacht.ID")>
    <InlineData("""Kanal""", "Kanal")>
    Public Sub MacroParser_StripBrackets(macro As String, expected As String)
        Assert.Equal(expected, macro.StripBrackets())
    End Sub

    <Theory>
    <InlineData("", False, False, "SqlCommand ist leer")>
    <InlineData("Select * From {Schacht} Into Sel1", True, True, "können nicht zusammen")>
    Public Sub MacroParser_DoSql_RefusesAnEmptyCommandAndHideWithDoLink(sql As String, doLink As Boolean, hide As Boolean, expected As String)
        CynoDor.ApplicationInfoDev.Init(New Global.MapInfo.Types.StandInMapInfoPro(), Nothing)
        Dim ex = Assert.Throws(Of CynoDor.Shared.Error.WarningException)(Function() New MacroParser().DoSql(sql, "Sel1", False, doLink, hide))
        Assert.Contains(expected, ex.Message)
    End Sub

    <Fact>
    Public Sub MacroParser_DoSql_PutsInEachVariableWhereOneNameStartsAnother()
        MapInfoWithSelectedSchacht()
        Dim env = Function(n As String, v As String) If(String.IsNullOrEmpty(Environment.GetEnvironmentVariable(n)), v, Environment.GetEnvironmentVariable(n))
        Dim pg As New CynoDor.Gis.PostGis.Data(New CynoDor.Data.PostgreSQL.PgSettings(env("PGHOST", "127.0.0.1"), Integer.Parse(env("PGPORT", "5432")),
            env("PGUSER", "cynodor"), env("PGPASSWORD", "cynodor"), env("PGDATABASE", "cynodor_test"), "public"), "s025")
        Dim name = "t025m" & Guid.NewGuid().ToString("N").Substring(0, 6)
        pg.Execute($"CREATE TABLE public.{name} (id integer PRIMARY KEY, name varchar(20))")
        Try
            pg.Execute($"INSERT INTO public.{name} VALUES (1, 'alt'), (2, 'alt'), (3, 'alt')")
            CynoDor.ApplicationInfoWin.GetInfoWin.MixDataGis.TableManager.AddBaseTable(New CynoDor.Gis.TableManager.TableInfo With {.Name = name, .Schema = "public", .DataGis = pg})
            Global.MapInfo.Application.EvalValues("intId") = "1" : Global.MapInfo.Application.EvalValues("intId2") = "2"
            Assert.True(New MacroParser().DoSql($"Update {{{name}}} Set [name] = 'neu' Where [id] >= @intId And [id] <= @intId2", "", False, False, False))
            Assert.Equal("1,2", pg.ExecuteScalar($"SELECT string_agg(id::text, ',' ORDER BY id) FROM public.{name} WHERE name = 'neu'"))
        Finally
            pg.Execute($"DROP TABLE IF EXISTS public.{name}")
        End Try
    End Sub

    <Fact>
    Public Sub MacroParser_FindRegExDistinct_ListsEachMatchOnce()
        ' The matches are trimmed: " @a" and "@a" are one variable.
        Assert.Equal({"@a", "@b"}, "select @a, @b where x = @a".FindRegExDistinct("\s?@\w+"))
    End Sub

    <Fact>
    Public Sub Card_APlugInDllThatCannotLoadAfterTheConfigFileWasRepairedAsksForARestart()
        Dim path = MakeGcx()
        Dim ds = ReadGcx(path)
        ds.Tables("Application").Rows(0)("PlugIn") = "Defekt.dll"
        ds.WriteXml(path, XmlWriteMode.IgnoreSchema)
        Dim dll = IO.Path.Combine(IO.Path.GetDirectoryName(path), "Defekt.dll")
        Dim dir = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), $"cd025_mi_{Guid.NewGuid():N}")).FullName
        Dim appPath = CynoDor.Project.Management.Shared.ApplicationInfo.GetInfo.AppPath
        Try
            File.WriteAllText(dll, "kein Assembly")
            IO.Directory.CreateDirectory(IO.Path.Combine(dir, "ClientSetup"))
            File.WriteAllText(IO.Path.Combine(dir, "ClientSetup", "MapInfow.exe.config"), "<configuration />")
            Dim gis = MapInfoWithSelectedSchacht()
            ' MapInfo Pro 21 installed in dir; the card's program folder (AppPath) holds ClientSetup
            Global.MapInfo.Application.AppName = "MapInfo Pro" : Global.MapInfo.Application.AppVersion = "2100"
            Global.MapInfo.Application.AppFullName = IO.Path.Combine(dir, "MapInfoPro.exe")
            CynoDor.Project.Management.Shared.ApplicationInfo.GetInfo.AppPath = dir
            Dim bl As New KarteiBL(True)
            Dim ex = Assert.Throws(Of CynoDor.Shared.Error.WarningException)(Sub() bl.Init(New Gcf(path), gis, 0))
            ' the missing config file is copied from ClientSetup and the user is told to restart
            Assert.Contains("Die MapInfo-Installation wurde repariert", ex.Message)
            Assert.True(File.Exists(IO.Path.Combine(dir, "MapInfow.exe.config")))
        Finally
            CynoDor.Project.Management.Shared.ApplicationInfo.GetInfo.AppPath = appPath
            Global.MapInfo.Application.AppName = Nothing : Global.MapInfo.Application.AppVersion = Nothing : Global.MapInfo.Application.AppFullName = Nothing
            File.Delete(path) : File.Delete(dll) : IO.Directory.Delete(dir, True)
        End Try
    End Sub

End Class

''' <summary>
''' 028's entry points as 042 (MapBasicEntryPoints) calls them, and the card's plug-ins found by name.
''' </summary>
Public Class Part028_Developer2
    Inherits CardContextTests

    <Fact>
    Public Sub CheckConfigFile_AsMapBasicCallsIt_ChecksTheGcxAndWritesItsLockFile()
        Dim path = Part025_Developer.MakeGcx()
        Try
            StartMapInfoAnd042()
            Dim ep As New CynoDor.Developer2.EntryPoints()
            Assert.Equal(1, ep.CheckConfigFile("Kanal", path))
            Assert.True(File.Exists(IO.Path.Combine(IO.Path.GetDirectoryName(path), "Kanal.lock")))
            ' An empty table id commits nothing.
            Assert.False(ep.CommitTableOrGroup(""))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub AccelerateDeveloperKartei_CreatesAndFillsTheThreeWarmUpTables()
        StartMapInfoAnd042()
        Dim ep As New CynoDor.Developer2.EntryPoints()
        ep.AccelerateDeveloperKartei()
        Dim sent = Global.MapInfo.Application.Log.Where(Function(l) l.Contains("INSERT INTO")).ToList()
        Assert.Equal(3, sent.Count)
        Assert.Contains(sent, Function(l) l.Contains("INSERT INTO StartNET1"))
        Assert.Contains(sent, Function(l) l.Contains("INSERT INTO StartNET2"))
        Assert.Contains(sent, Function(l) l.Contains("INSERT INTO StartNET3"))
    End Sub

    <Theory>
    <InlineData("Alkis", "AlkisPlugin")>
    <InlineData("Kanal", "KanalXPlugin")>
    <InlineData("Gibtsnicht", Nothing)>
    Public Sub GetPlugIn_FindsTheCardPlugInByItsName(name As String, expected As String)
        CynoDor.ApplicationInfoDev.Init(New Global.MapInfo.Types.StandInMapInfoPro(), Nothing)
        Dim plugIn = CynoDor.ApplicationInfoDev.GetInfoDev.GetPlugIn(name)
        Assert.Equal(expected, plugIn?.GetType().Name)
    End Sub

End Class

''' <summary>
''' The card's new record, its key check, the history table, and the multi-editor card with the GIS picker (025 KarteiBL
''' with 026's UpdateFunctionsBL and HistoryBL, 025 MultiEditorGisPickerBL/GcfBL) on the MapInfo stand-in.
''' </summary>
Public Class Part025_DeveloperCard
    Inherits CardContextTests

    Private Shared Function Sent() As List(Of String)
        Return Global.MapInfo.Application.Log.Where(Function(l) l.StartsWith("Do: ") AndAlso Not l.Contains("PROGRESSBARS")).ToList()
    End Function

    <Fact>
    Public Sub NewRecord_GetsTheNextKeyAndTheGcxDefaultWrittenToTheTable()
        Dim path = Part025_Developer.MakeGcx()
        Try
            Dim gis = Part025_Developer.MapInfoWithSelectedSchacht()
            ' A record just made in MapInfo: no key, no Bezeichnung (the .gcx gives DEFAULTWERT=neu).
            With Global.MapInfo.Application.Tables("Schacht").RowList(0)
                .Item("ID") = "" : .Item("Bezeichnung") = ""
            End With
            With Global.MapInfo.Application.EvalValues
                .Add("TableInfo(Schacht, 3)", "1") : .Add("tmpAutoValue.col1", "41") : .Add("TableInfo(tmpTableChecker, 8)", "1")
                ' MapInfo's answer for the record once the two updates are in
                .Item("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3 & ""@³"" & tmpGT.col4") = "42@³neu@³T@³Beton"
            End With
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), gis, 0))
            Dim done = Sent()
            Dim key = done.IndexOf("Do: UPDATE tmpKarteiAkt_0_1 SET ID = 42")
            Dim def = done.IndexOf("Do: UPDATE tmpKarteiAkt_0_1 SET Bezeichnung = neu")
            Assert.True(key >= 0 AndAlso def > key)
            Assert.Equal("Do: COMMIT Table Schacht Interactive", done(def + 1))
            Assert.Equal("42", bl.GetControlValueByDBSpalte("ID"))
        Finally
            File.Delete(path)
        End Try
    End Sub

    ''' <summary>
    ''' The card has no required-field flag (016 ItemNameEnum, the .gcx and KarteiBL hold none): the field it refuses is the
    ''' key column. An empty key gets the next key (test above); a key another record holds is refused with WRN_0011, which
    ''' the EditBox shows before it reloads the stored value.
    ''' </summary>
    <Fact>
    Public Sub KeyField_AValueAnotherRecordHoldsIsRefused()
        Dim path = Part025_Developer.MakeGcx()
        Try
            Dim bl As New KarteiBL(True)
            Dim gcf As New Gcf(path)
            Assert.Equal(1, bl.Init(gcf, Part025_Developer.MapInfoWithSelectedSchacht(), 0))
            Dim keyCtl = gcf.GetControlInfos(bl.DlgInfo.ID, 0).First(Function(c) c.DbSpalte = "ID")
            Global.MapInfo.Application.EvalValues("TableInfo(tmpPrimaryCol, 8)") = "1"
            Dim msg = bl.CheckPrimaryKey(keyCtl, "7")
            Assert.Contains("Der Wert der Spalte ID in Schacht ist bereits vorhanden", msg)
            Assert.Contains(Sent(), Function(l) l.Contains("FROM Schacht") AndAlso l.Contains("INTO tmpPrimaryCol"))
            ' the record's own key is no clash
            Assert.Null(bl.CheckPrimaryKey(keyCtl, "1"))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub History_ApplyAndDeleteArchiveTheOldValuesInTheHistorieTable()
        Dim path = Part025_Developer.MakeGcx(historyTable:="Historie")
        Try
            Dim gis = Part025_Developer.MapInfoWithSelectedSchacht()
            Global.MapInfo.Application.Tables("Historie") = New Global.MapInfo.StandInTable()
            Global.MapInfo.Application.EvalValues("TableInfo(Historie, 6)") = "F"
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), gis, 0))
            Assert.True(bl.HasHistory)
            Global.MapInfo.Application.Log.Clear()
            Dim msg As String = Nothing
            bl.SetControlValueByDBSpalte("Bezeichnung", "S2", msg)
            bl.ApplyData()
            Dim head = "Do: INSERT INTO Historie (Datum,Uhrzeit,PrimaerSchluessel,PrimaerSpalte,PrimaerTabelle,FremdSchluessel,FremdSpalte,FremdTabelle,Spalte,Wert_Alt,Wert_Neu) VALUES ("
            Dim inserts = Function() Sent().Where(Function(l) l.StartsWith(head)).Select(Function(l) String.Join(",", l.Substring(head.Length).Split(","c).Skip(2))).ToList()
            ' (date and time left out) the old value is archived before the record is written
            Assert.Equal({"""1"",""ID"",""Schacht"","""","""","""",""Bezeichnung"",""S1"",""S2"")"}, inserts())
            Assert.True(Sent().IndexOf("Do: COMMIT Table Historie Interactive") < Sent().FindIndex(Function(l) l.StartsWith("Do: UPDATE tmpKarteiAkt_0_1 SET")))
            Global.MapInfo.Application.Log.Clear()
            Dim cancel As Boolean
            bl.DeleteData(cancel, False)
            ' each column of the deleted record once, marked DLG_0257
            Assert.Equal({"ID"",""1", "Bezeichnung"",""S1", "Saniert"",""True", "Material"",""Beton"}.Select(Function(v) $"""1"",""ID"",""Schacht"","""","""","""",""{v}"",""archiviert"")"), inserts())
        Finally
            File.Delete(path)
        End Try
    End Sub

    ''' <summary>
    ''' 028's entry point on the MapInfo of MapInfoWithSelectedSchacht; runs entry, answers the dialogs it shows modally
    ''' (onForm; the form is closed after unless onForm returns False) and returns what entry returned.
    ''' </summary>
    Private Shared Function RunCard028(entry As Func(Of CynoDor.Developer2.EntryPoints, Integer), onForm As Func(Of Form, Boolean)) As Integer
        CynoDor.ApplicationInfoWin.GetInfoWin.SetAppName(Nothing)
        Dim idle As EventHandler = Sub(sender, e)
                                       For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                           If onForm(f) Then f.Close()
                                       Next
                                   End Sub
        AddHandler Application.Idle, idle
        Try
            Return entry(New CynoDor.Developer2.EntryPoints())
        Finally
            RemoveHandler Application.Idle, idle
        End Try
    End Function

    Friend Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return {c}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf AllControls))
    End Function

    <Fact>
    Public Sub GisPicker_ATablePickedAtThePointIsChosenAndItsCardOpens()
        Dim path = Part025_Developer.MakeGcx()
        Try
            Part025_Developer.MapInfoWithSelectedSchacht()
            ' Schacht is a main table of a group's .gcx, Haltung has a multi-editor link: both have objects in the circle.
            Dim grp As New CynoDor.Project.ManagementData.Group With {.ConfigFileName = path}
            grp.Table.Add(New CynoDor.Project.ManagementData.Table With {.NameInternal = "Schacht"})
            CynoDor.Project.Management.Shared.Globals.AppInfo.Groups.Add(grp)
            OpenTable("tmpMELink2", 1, "Id", "Tab1", "Tab2")
            OpenTable("Haltung", 1, "ID")
            OpenTable("tmpME", 1, "Bezug", "Ziel", "KarteiTyp", "Spalte", "MinZoom")
            With Global.MapInfo.Application.EvalValues
                .Item("TableInfo(Schacht, 5)") = "T" : .Item("TableInfo(Haltung, 5)") = "T"
                .Item("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3") = "7@³Haltung@³Schacht"
                .Item("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3 & ""@³"" & tmpGT.col4 & ""@³"" & tmpGT.col5") = "Schacht@³Schacht@³0@³@³0"
            End With
            Dim offered As String() = Nothing, shown As New List(Of String)
            ' The program's culture is German; 032's CastDoubleToString writes its numbers with a point in any culture.
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Dim r As Integer
            Try
                r = RunCard028(Function(ep) ep.ShowMultiEditorGisPicker(3500000.5, 5700000.25, 25, -1),
                               Function(f)
                                   If f.GetType().Name = "ChooseDLG" Then
                                       offered = AllControls(f).OfType(Of ListBox)().Single().Items.Cast(Of Object)().Select(Function(i) i.ToString()).ToArray()
                                       AllControls(f).OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                                       Return False
                                   End If
                                   shown.AddRange(AllControls(f).OfType(Of TextBox)().Select(Function(t) t.Text))
                                   Return True
                               End Function)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Assert.Equal({"Schacht (Fachmodul)", "Haltung"}, offered)
            Assert.Contains("Do: select * from Schacht where TmpDotNetPoint contains part obj into ""TmpMEGisPicker"" noselect", Global.MapInfo.Application.Log)
            Assert.Contains("Do: dim TmpDotNetPoint as object  Set Distance Units ""m"" TmpDotNetPoint=CreateCircle(3500000.5,5700000.25,25)", Global.MapInfo.Application.Log)
            ' the group's card on the record picked
            Assert.Equal(1, r)
            Assert.Contains("1", shown)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub MultiEditorCard_ShowsTheLinkedRecordsOfTheSelectedRecord()
        Part025_Developer.MapInfoWithSelectedSchacht()
        ' gmMultieditor: a Schacht shows its Haltung records; gmLink: Schacht.ID = Haltung.SchachtID
        OpenMultiEditorAndLinkTables("Bezug", "Ziel", "KarteiTyp", "Spalte", "Info", "MinZoom")
        For Each t In {"Haltung", "tmpKarteiCtl_0_1_1_1"}
            OpenTable(t, 1, "HID", "SchachtID", "Laenge")
        Next
        With Global.MapInfo.Application.EvalValues
            .Item("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3 & ""@³"" & tmpGT.col4 & ""@³"" & tmpGT.col5 & ""@³"" & tmpGT.col6") = "Schacht@³Haltung@³1@³1,2@³@³0"
            .Item(String.Join(" & ""@³"" & ", Enumerable.Range(1, 9).Select(Function(i) $"tmpGT.col{i}"))) = "7@³Schacht@³Haltung@³ID@³SchachtID@³Tabellen_Verbindung@³@³False@³1"
            .Item("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3") = "H5@³1@³12.5"
            ' the card's header: ID and Bezeichnung of the selected Schacht records
            .Item("TableInfo(Schacht, 4)") = "4" : .Item("TableInfo(tmpKartei_0_1, 6)") = "F"
            For Each c In {"ID", "Bezeichnung", "Saniert", "Material"}.Select(Function(n, i) (n, i + 1))
                .Item($"ColumnInfo(Schacht,COL{c.Item2},1)") = c.Item1 : .Item($"ColumnInfo(Schacht,{c.Item1},1)") = c.Item1 : .Item($"ColumnInfo(tmpKartei_0_1,{c.Item1},2)") = CStr(c.Item2)
            Next
            .Item("tmpGT.col1 & ""@³"" & tmpGT.col2") = "1@³S1"
        End With
        Dim tabs As String() = Nothing, cells As String() = Nothing, errors As New List(Of String)
        Dim r = RunCard028(Function(ep) ep.ShowMultiEditorKarteiPicker(CynoDor.Contracts.Gis.IGis.TableType.MapInfoTable, "Schacht"),
                           Function(f)
                               If TypeOf f IsNot CynoDor.Developer.Win.Dialogs.KarteiDlg Then errors.Add(f.GetType().Name) : Return True
                               Dim box = AllControls(f).Single(Function(c) c.GetType().Name = "MultiEditorBox")
                               tabs = AllControls(box).OfType(Of TabPage)().Select(Function(t) t.Text).ToArray()
                               Dim grid = AllControls(box).OfType(Of CynoDor.Win.Controls.BaseGrid)().First(Function(g) g.DataSource IsNot Nothing)
                               cells = grid.DataSource.Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray()
                               Return True
                           End Function)
        Assert.Empty(errors)
        Assert.Equal(1, r)
        Assert.Contains("Do: SELECT * FROM Haltung WHERE Haltung.SchachtID IN (SELECT ID FROM tmpKarteiAkt_0_1 GROUP BY ID)   INTO tmpKarteiCtl_0_1_1_1 NOSELECT", Global.MapInfo.Application.Log)
        Assert.Equal({"Haltung (1)"}, tabs)
        Assert.Contains("H5", cells)
    End Sub

    <Fact>
    Public Sub MultiEditorPicker_TakesTheTablesMinZoomFromTheMetadataTable()
        Dim gis = Part025_Developer.MapInfoWithSelectedSchacht()
        OpenMultiEditorAndLinkTables("Bezug", "Ziel", "KarteiTyp", "Spalte", "Info", "MinZoom")
        OpenTable("gmMetaTable", 1, "TableName", "Key", "Value")
        With Global.MapInfo.Application.EvalValues
            .Item("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3 & ""@³"" & tmpGT.col4 & ""@³"" & tmpGT.col5 & ""@³"" & tmpGT.col6") = "Schacht@³Haltung@³1@³1,2@³@³0"
            .Item(String.Join(" & ""@³"" & ", Enumerable.Range(1, 9).Select(Function(i) $"tmpGT.col{i}"))) = "7@³Schacht@³Haltung@³ID@³SchachtID@³Tabellen_Verbindung@³@³False@³1"
            .Item("TableInfo(Schacht, 4)") = "4"
            .Item("tmpScalar.col1") = "5000"
        End With
        gis.GisData.Selection.Set(CynoDor.Contracts.Gis.IGis.TableType.MapInfoTable, "Schacht")
        Dim picker As New MultiEditorGisPickerBL(gis)
        picker.InitializeBl()
        Assert.Contains(Global.MapInfo.Application.Log, Function(l) l.StartsWith("Do: Select Value From gmMetaTable WHERE TableName = ""Schacht"" And Key = ""MinZoom"""))
        Assert.Equal(5000, picker.GisPickerGcf.GetDialogInfo(1).MinZoom)
    End Sub

    <Fact>
    Public Sub MultiEditorCard_EditingALinkedRecordOpensItsGeneratedCard()
        Part025_Developer.MapInfoWithSelectedSchacht()
        Dim meCols = {"Bezug", "Ziel", "KarteiTyp", "Spalte", "Info", "MinZoom", "Spalten", "AutoZeilenhöhe", "x", "y", "SpaltenVerbinden"}
        OpenMultiEditorAndLinkTables(meCols)
        For Each t In {"Haltung", "tmpKarteiCtl_0_1_1_1", "tmpNewDlgSelection"}
            OpenTable(t, 1, "HID", "SchachtID", "Laenge")
        Next
        With Global.MapInfo.Application.EvalValues
            ' KarteiTyp 1: the linked record opens in a card generated from its table (no metadata table gmMetaColumn open)
            .Item(String.Join(" & ""@³"" & ", Enumerable.Range(1, meCols.Length).Select(Function(i) $"tmpGT.col{i}"))) = "Schacht@³Haltung@³1@³1,2@³@³0@³1@³False@³0@³0@³"
            .Item(String.Join(" & ""@³"" & ", Enumerable.Range(1, 9).Select(Function(i) $"tmpGT.col{i}"))) = "7@³Schacht@³Haltung@³ID@³SchachtID@³Tabellen_Verbindung@³@³False@³1"
            .Item("tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3") = "H5@³1@³12.5"
            .Item("TableInfo(Schacht, 4)") = "4" : .Item("TableInfo(tmpKartei_0_1, 6)") = "F"
            For Each c In {"ID", "Bezeichnung", "Saniert", "Material"}.Select(Function(n, i) (n, i + 1))
                .Item($"ColumnInfo(Schacht,COL{c.Item2},1)") = c.Item1 : .Item($"ColumnInfo(Schacht,{c.Item1},1)") = c.Item1 : .Item($"ColumnInfo(tmpKartei_0_1,{c.Item1},2)") = CStr(c.Item2)
            Next
            .Item("tmpGT.col1 & ""@³"" & tmpGT.col2") = "1@³S1"
            .Item("TableInfo(Haltung, 19)") = ""
            For Each c In {"HID", "SchachtID", "Laenge"}
                .Item($"ColumnInfo(Haltung,{c},3)") = "1" : .Item($"ColumnInfo(Haltung,{c},4)") = "20"
            Next
        End With
        Dim card As Form = Nothing, linkedCard As String() = Nothing, errors As New List(Of String)
        RunCard028(Function(ep) ep.ShowMultiEditorKarteiPicker(CynoDor.Contracts.Gis.IGis.TableType.MapInfoTable, "Schacht"),
                   Function(f)
                       If TypeOf f IsNot CynoDor.Developer.Win.Dialogs.KarteiDlg Then errors.Add(f.GetType().Name) : Return True
                       If f Is card Then Return False
                       If card IsNot Nothing Then linkedCard = AllControls(f).Select(Function(c) c.Text).ToArray() : Return True
                       card = f
                       Dim grid = AllControls(f).OfType(Of CynoDor.Win.Controls.BaseGrid)().First(Function(g) g.DataSource IsNot Nothing)
                       grid.Grid.Rows(0).Activate()
                       ' the picked Haltung record is MapInfo's selection for the card it opens
                       For Each t In {"Query2", "tmpKartei_1_1", "tmpKarteiAkt_1_1"}
                           OpenTable(t, 1, "HID", "SchachtID", "Laenge")
                       Next
                       With Global.MapInfo.Application.EvalValues
                           .Item("SelectionInfo(1)") = "Haltung" : .Item("SelectionInfo(2)") = "Query2" : .Item("SelectionInfo(3)") = "1"
                           .Item("TableInfo(Query2, 3)") = "1" : .Item("TableInfo(Haltung, 6)") = "F"
                       End With
                       grid.TsmEdit.PerformClick()
                       Return True
                   End Function)
        Assert.Empty(errors)
        ' its fields are captioned with the column names
        Assert.Contains("Laenge", linkedCard)
    End Sub

    <Fact>
    Public Sub TreeBox_SetToAlwaysNew_ShowsTheChangedRowOnTheNextDropDown()
        Dim path = Part025_Developer.MakeGcx()
        Try
            ' Material as a TreeBox over table Baum, read again on every drop-down (ALWAYSNEW)
            Dim ds = Part025_Developer.ReadGcx(path)
            With ds.Tables("Control").Select("DBSpalte = 'Material'").Single()
                .Item("Typ") = "TreeBox" : .Item("Funktion") = "TREEBOXBASETABLE=Baum;TREEBOXCOLUMN=Wert;SPALTENNAME=Wert;ALWAYSNEW=True"
            End With
            ds.WriteXml(path, XmlWriteMode.IgnoreSchema)
            Dim bl As New KarteiBL(True)
            Assert.Equal(1, bl.Init(New Gcf(path), Part025_Developer.MapInfoWithSelectedSchacht(), 0))
            OpenTable("Baum", 1, "ID", "X", "Typ", "Wert", "Info")
            Dim row = "tmpGT.col1 & ""@³"" & tmpGT.col2 & ""@³"" & tmpGT.col3 & ""@³"" & tmpGT.col4 & ""@³"" & tmpGT.col5"
            Global.MapInfo.Application.EvalValues(row) = "001@³0@³Beton@³Beton@³"
            Using dlg As New CynoDor.Developer.Win.Dialogs.KarteiDlg(bl)
                dlg.InitDlg()
                dlg.Show()
                Application.DoEvents()
                Dim box = AllControls(dlg).OfType(Of CynoDor.Developer.Win.Controls.TreeBox)().Single()
                Dim button = DirectCast(box.Cmb1.ButtonsRight("TreeView"), Global.Infragistics.Win.UltraWinEditors.DropDownEditorButton)
                Dim dropDown = Function() As String
                                   AllControls(box).OfType(Of Button)().Single().PerformClick()
                                   Application.DoEvents()
                                   Assert.True(button.IsDroppedDown)
                                   Dim text = DirectCast(button.Control, Global.Infragistics.Win.UltraWinTree.UltraTree).Nodes(0).Text
                                   button.CloseUp()
                                   Return text
                               End Function
                Assert.Equal("Beton", dropDown())
                ' no cancel value configured (default -1): the row with 0 in X can be picked
                Assert.Null(DirectCast(button.Control, Global.Infragistics.Win.UltraWinTree.UltraTree).Nodes(0).Tag)
                Global.MapInfo.Application.EvalValues(row) = "001@³0@³PVC@³PVC@³"
                Assert.Equal("PVC", dropDown())
                dlg.Close()
            End Using
        Finally
            File.Delete(path)
        End Try
    End Sub

    ''' <summary>A table open in the stand-in MapInfo with these columns (text) and this many rows.</summary>
    ''' <summary>
    ''' The multi-editor table gmMultieditor and its copy tmpME (with meCols), and the link tables gmLink, tmpLink and
    ''' tmpLinkME2, open with one record each.
    ''' </summary>
    Private Shared Sub OpenMultiEditorAndLinkTables(ParamArray meCols As String())
        For Each t In {"gmMultieditor", "tmpME"}
            OpenTable(t, 1, meCols)
        Next
        For Each t In {"gmLink", "tmpLink", "tmpLinkME2"}
            OpenTable(t, 1, "Id", "Tab1", "Tab2", "Link1", "Link2", "Verbindung", "LinkTyp", "KeineLoeschWeitergabe", "Sortsequence")
        Next
    End Sub

    Private Shared Sub OpenTable(name As String, rows As Integer, ParamArray columns As String())
        Dim t As New Global.MapInfo.StandInTable()
        For Each c In columns
            t.FieldList.Add(New Global.MapInfo.StandInField With {.Name = c, .Type = 1, .Width = 32})
        Next
        Global.MapInfo.Application.Tables(name) = t
        With Global.MapInfo.Application.EvalValues
            .Item($"TableInfo({name}, 4)") = CStr(columns.Length) : .Item($"TableInfo({name}, 8)") = CStr(rows) : .Item($"TableInfo({name}, 6)") = "F"
            For i = 1 To columns.Length
                .Item($"ColumnInfo({name},COL{i},1)") = columns(i - 1) : .Item($"ColumnInfo({name},COL{i},3)") = "1"
                .Item($"ColumnInfo({name},{columns(i - 1)},1)") = columns(i - 1) : .Item($"ColumnInfo({name},{columns(i - 1)},2)") = CStr(i)
            Next
        End With
    End Sub

End Class
