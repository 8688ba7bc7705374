Imports System.IO
Imports CynoDor.Contracts.Developer
Imports CynoDor.Developer
Imports CynoDor.Developer.Macro

''' <summary>
''' The record card (025 CynoDor.Developer with what only 026/027 hold, 027 CynoDor.Developer.Win, 028 CynoDor.Developer2,
''' 019 CynoDor.Developer.Kanal) on a .gcx configuration made here and the MapInfo stand-in.
''' </summary>
Public Class Part025_Developer

    ''' <summary>A .gcx (the DataSet of 040's gcx.xsd) with one main dialog on table Schacht and its field controls.</summary>
    Friend Shared Function MakeGcx() As String
        Dim ds As New DataSet
        ds.ReadXmlSchema(GetType(CynoDor.Project.Management.Shared.Globals).Assembly.GetManifestResourceStream("CynoDor.Project.Management.Shared.gcx.xsd"))
        ds.Tables("Application").Rows.Add(ds.Tables("Application").NewRow().ItemArray)
        With ds.Tables("Application").Rows(0)
            .Item("Id") = 1 : .Item("Name") = "Kanal" : .Item("Version") = "1.0"
        End With
        Dim dlg = ds.Tables("Dialog").NewRow()
        dlg("Id") = 1 : dlg("Tabelle") = "Schacht" : dlg("Titel") = "Schacht" : dlg("HauptDialog") = True : dlg("Schluesselspalte") = "ID"
        ds.Tables("Dialog").Rows.Add(dlg)
        Dim ctl = Sub(id As Integer, typ As String, col As String, funktion As String)
                      Dim r = ds.Tables("Control").NewRow()
                      r("Id") = id : r("DialogId") = 1 : r("ParentControlId") = 0 : r("Typ") = typ : r("Text1") = col : r("DBSpalte") = col
                      r("Funktion") = funktion : r("Zeile") = id : r("Spalte") = 1 : r("Breite") = 20 : r("Hoehe") = 1
                      ds.Tables("Control").Rows.Add(r)
                  End Sub
        ctl(1, "EditBox", "ID", "")
        ctl(2, "EditBox", "Bezeichnung", "DEFAULTWERT=neu;READONLY=0")
        ctl(3, "CheckBox", "Saniert", "")
        ctl(4, "DropList", "Material", "LISTTABLE=Material;LISTFIELD=Name")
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
            Assert.Equal("Material", drop.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListTable))
            Assert.Equal("Name", drop.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListField))
            Assert.Equal("neu", controls(1).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.DefaultWert))
            Assert.Equal(path, DirectCast(gcf, IGcfInfo).GetGcfPath())
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Theory>
    <InlineData("[Schacht].{ID}", "Schacht.ID")>
    <InlineData("""Kanal""", "Kanal")>
    Public Sub MacroParser_StripBrackets(macro As String, expected As String)
        Assert.Equal(expected, macro.StripBrackets())
    End Sub

    <Fact>
    Public Sub MacroParser_FindRegExDistinct_ListsEachMatchOnce()
        ' The matches are trimmed: " @a" and "@a" are one variable.
        Assert.Equal({"@a", "@b"}, "select @a, @b where x = @a".FindRegExDistinct("\s?@\w+"))
    End Sub

End Class

''' <summary>
''' 028's entry points as 042 (MapBasicEntryPoints) calls them, and the card's plug-ins found by name.
''' </summary>
Public Class Part028_Developer2

    <Fact>
    Public Sub CheckConfigFile_AsMapBasicCallsIt_ChecksTheGcxAndWritesItsLockFile()
        Dim path = Part025_Developer.MakeGcx()
        Try
            CynoDor.ApplicationInfoWin.Init(New Global.MapInfo.Types.StandInMapInfoPro(), Nothing)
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
        Global.MapInfo.Application.Start()
        GetType(CynoDor.Gis.MapInfo.Common).GetField("_Mi", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)?.SetValue(Nothing, Nothing)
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
