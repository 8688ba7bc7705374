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
        End With

        Assert.Equal(2, app.Windows.Count)
        Assert.Equal({"Strassen", "Query1"}, app.Tables.GetList(True))
        Assert.Equal({"Strassen"}, app.Tables.GetList(False))
        app.Window(7).Close()
        app.Map(5).RemoveLayers("Kanal ""alt""")
        app.RunMenuCommand(0)
        app.RunMenuCommand(304)

        Dim done = Sent().Where(Function(l) l.StartsWith("Do: ")).ToList()
        Assert.Equal({"Do: Close Window 1234", "Do: Remove Map Window 5 Layer ""Kanal """"alt""""""", "Do: Run menu command id 304"}, done)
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
    Public Sub ApplicationAndData_OverIMapInfoPro_RunMapBasicThroughTheAddInHost()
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

End Class
