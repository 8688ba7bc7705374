Imports System.Data.Entity.Core.Objects
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Schema
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Shared.License
Imports CynoDor.Project.Management.Shared.Serializer
Imports CynoDor.Project.Management.Shared.Types.Search
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared.Tools

' 040 CynoDor.Project.Management.Shared: application context (ApplicationInfo, CynoDorIni, XML config), business-layer
' rules that run without the SQL Server management database, licence refusals, .gcx config import into the Gcf model.
' The per-user INI (%APPDATA%\AGIS) is pointed at a temp folder through XDG_CONFIG_HOME (Mono's ApplicationData).
Public Class Part040_ManagementSharedTests
    Implements IDisposable

    Private Shared ReadOnly ConfigHome As String = Path.Combine(Path.GetTempPath(), "cd040_cfg_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "cd040_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", ConfigHome)
        Directory.CreateDirectory(_dir)
        ' the one instance is built anew on this INI folder (another class's tests may have made it on theirs)
        GetType(ApplicationInfo).GetField("_applicationInfo", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_dir, True)
        ' The update library's own log again for the other parts' tests (ApplicationInfo.Debug reads WPF's design mode).
        CynoDor.UpdateBaseLib.Globals.GetInfo.Debug = New CynoDor.UpdateBaseLib.UpdateClientLog
        CynoDor.UpdateBaseLib.Globals.GetInfo.Protocol = New CynoDor.UpdateBaseLib.UpdateClientLog
    End Sub

    Private Shared ReadOnly Property Info As ApplicationInfo
        Get
            Return ApplicationInfo.GetInfo
        End Get
    End Property

    Friend Shared Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Try
            Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    <Fact>
    Public Sub ApplicationInfo_AppPathIsTheFolderWithProjectMbx_ElseTheIniEntry()
        Dim appPathField = GetType(ApplicationInfo).GetField("_appPath", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim binDir = Path.GetDirectoryName(GetType(ApplicationInfo).Assembly.Location)
        Dim mbx = Path.Combine(binDir, "Project040.mbx")
        File.WriteAllText(mbx, "")
        Try
            appPathField.SetValue(Info, Nothing)
            Assert.Equal(binDir, Info.AppPath)
        Finally
            File.Delete(mbx)
        End Try
        Info.Ini.WriteString("Allgemein", "CynoDorDir", " " & _dir & " ")
        appPathField.SetValue(Info, Nothing)
        Assert.Equal(_dir, Info.AppPath)
        Assert.StartsWith(ConfigHome, Info.Ini.FileName)
        ' At start the update library (009) got this application's Debug and Protocol.
        Assert.Equal(GetType(ApplicationInfo).Assembly, CynoDor.UpdateBaseLib.Globals.GetInfo.Protocol.GetType.Assembly)
    End Sub

    <Fact>
    Public Sub CynoDorIni_SettersWriteTheirValues()
        Dim settings As New CynoDorIni(New IniFile(Path.Combine(_dir, "CynoDor64.ini")))
        settings.CynoDorDir = "C:\CynoDor"
        settings.ReportPfad = "C:\Reports"
        settings.ClipExportDestinationPath = "C:\Clip"
        settings.Sprache = "English"
        settings.AutoStart = True
        settings.DebugType = CynoDorIni.DebugTypeEnum.File
        Dim reread As New CynoDorIni(New IniFile(settings.Ini.FileName))
        Assert.Equal({"C:\CynoDor", "C:\Reports", "C:\Clip", "English"}, {reread.CynoDorDir, reread.ReportPfad, reread.ClipExportDestinationPath, reread.Sprache})
        Assert.True(reread.AutoStart)
        ' Set before its first read: None replaces the stored File.
        reread.DebugType = CynoDorIni.DebugTypeEnum.None
        Assert.Equal(CynoDorIni.DebugTypeEnum.None, New CynoDorIni(New IniFile(settings.Ini.FileName)).DebugType)
    End Sub

    <Fact>
    Public Sub SessionId_IsFourCharsOfTheMachineAndUserHash_PersistedInTheIniOnRequest()
        Info.Ini.WriteBoolean("Allgemein", "PersistSessionId", False)
        Dim dynamicId = Info.SessionId
        Assert.Matches("^[A-Z0-9]{4}$", dynamicId)
        Info.Ini.WriteBoolean("Allgemein", "PersistSessionId", True)
        Info.Ini.WriteString("Allgemein", "SessionId", "")
        Assert.Equal(dynamicId, Info.SessionId)
        Assert.Equal(dynamicId, Info.Ini.GetString("Allgemein", "SessionId", ""))
        Info.Ini.WriteString("Allgemein", "SessionId", "wxyz99")
        Assert.Equal("wxyz", Info.SessionId)
        Info.Ini.WriteBoolean("Allgemein", "PersistSessionId", False)
    End Sub

    <Fact>
    Public Sub XmlConfig_GivesTheManagementConnection_AndTheStoreQueriesGSysVersionThere()
        Info.AppPath = _dir
        Dim cfg = Config.LoadFromFile(Path.Combine(_dir, "CynoDor.Config.xml"))
        cfg.SqlServer = New SqlServer With {.Server = "127.0.0.1", .Database = "CynoDor040", .IntegratedSecurity = True, .ConnectTimeout = 1}
        cfg.Save()
        Info.RefreshConfig()
        Assert.Equal("127.0.0.1", Info(False).Server)
        Assert.Equal("CynoDor040", Info.DbConfig.Database)
        Assert.True(Config.LoadFromFile(Path.Combine(_dir, "CynoDor.Config.xml")).SqlServer.IntegratedSecurity)
        Using store = Info.ProjektManagementDataStore
            Assert.Contains("CynoDor040", store.Connection.ConnectionString)
            Assert.Contains("[GSysVersion]", DirectCast(store.GSysVersion, ObjectQuery).ToTraceString())
        End Using
    End Sub

    <Fact>
    Public Sub XmlConfig_EmptyOrMalformedFile_LoadsAsAnEmptyConfigurationThatSaves()
        Dim file = Path.Combine(_dir, "CynoDor.Config.xml")
        IO.File.WriteAllText(file, "")
        Assert.Null(Config.LoadFromFile(file).SqlServer)
        IO.File.WriteAllText(file, "<Ini><SQL-Server>")
        Dim cfg = Config.LoadFromFile(file)
        cfg.SqlServer = New SqlServer With {.Server = "127.0.0.1"}
        cfg.Save()
        Assert.Equal("127.0.0.1", Config.LoadFromFile(file).SqlServer.Server)
        ' A value XmlSerializer cannot write (a lone surrogate; ChrW(1) it writes as &#x1;) leaves the file as it was and raises no HasSaved.
        Dim saved = False
        AddHandler cfg.HasSaved, Sub() saved = True
        cfg.SqlServer.Server = "127.0.0.1" & ChrW(&HD800)
        cfg.Save()
        Assert.False(saved)
        Assert.Equal("127.0.0.1", Config.LoadFromFile(file).SqlServer.Server)
    End Sub

    <Fact>
    Public Sub CreateAndAddDatabasePath_KeepsDsnCredentialsAndMetaData()
        Using bl As New ProjektManagementDataStoreBL(New CynoDor_ProjektManagementDataStore(New EntityConnectionInfo("127.0.0.1", "CynoDor040").EntityConnectionString))
            ' No SQL Server here: the save fails and the new path stays added in the store.
            Assert.ThrowsAny(Of Exception)(Function() bl.CreateAndAddDatabasePath(Guid.NewGuid, "Kataster", "GIS01", "kataster", "Sql", "KatasterDsn", "gis", "geheim", "<Meta/>", "", False))
            Dim added = bl.DataStore.ObjectStateManager.GetObjectStateEntries(System.Data.Entity.EntityState.Added).Select(Function(e) e.Entity).OfType(Of DatabasePath).Single
            Assert.Equal({"KatasterDsn", "gis", "geheim", "<Meta/>"}, {added.DSN, added.UserName, added.Password, added.MetaData})
        End Using
    End Sub

    <Fact>
    Public Sub NameHelpers_FreeNamesCopyNamesAndTableAliases()
        Dim taken As New List(Of String) From {"Projekt", "Projekt 1"}
        Assert.Equal("Projekt 2", ProjektManagementDataStoreBL.GetNextFreeName("Projekt", Function(n) If(taken.Contains(n), CObj(1), Nothing)))
        Assert.Equal("Neu", ProjektManagementDataStoreBL.GetNextFreeName("", Function(n) Nothing))
        Assert.Equal("Plan - Kopie", ProjektManagementDataStoreBL.GetNextFreeCopyName("Plan"))
        Assert.Equal("Plan - Kopie (2)", ProjektManagementDataStoreBL.GetNextFreeCopyName("Plan - Kopie"))
        Assert.Equal("Plan - Kopie (3)", ProjektManagementDataStoreBL.GetNextFreeCopyName("Plan - Kopie (2)"))
        Assert.Equal("Plan - Kopie (abc) - Kopie", ProjektManagementDataStoreBL.GetNextFreeCopyName("Plan - Kopie (abc)"))
        Assert.Equal("Kosten_Übersicht", Helper.GetTableAliasName("Kosten-Übersicht"))
        Assert.Equal("_1st_table", Helper.GetTableAliasName("1st table"))
        Assert.Equal("_Selection", Helper.GetTableAliasName("Selection"))
    End Sub

    <Fact>
    Public Sub SearchMacro_GivesItsSearchDataOnlyAsSearchWithTableRelation()
        Dim data As New SearchData With {.Name = "Flurstück"}
        data.Tables.Add(New SearchTable With {.Name = "Flurstücke"})
        Dim macro = CynoDor.Project.ManagementData.Macro.CreateMacro(Guid.NewGuid, "Suche Flurstück")
        macro.Type = MacroTypeEnum.Search
        macro.Text = data.Serialize()
        Assert.Null(macro.Search())
        macro.TableRelation = TableRelation.CreateTableRelation(Guid.NewGuid, "JOIN")
        Dim read = macro.Search()
        Assert.Equal("Flurstück", read.Name)
        Assert.Equal("Flurstücke", read.Tables.Single.Name)
        ' A geometry column keeps its type (GeomType of 041) through the stored search, as result and as search column.
        Dim geometry = ColumnInfo.CreateColumnInfo(Guid.NewGuid, "OBJ", "Objekt", "", "geometry", 1)
        geometry.IsSpatial = True
        Dim result As New ResultTable With {.Name = "Flurstücke"}
        result.ResultColumns.Add(New ResultColumn With {.Name = "OBJ", .DataType = geometry.Type})
        data.ResultTables.Add(result)
        data.Tables.Single.SearchColumns.Add(New SearchColumn With {.Name = "OBJ", .DataType = geometry.Type})
        macro.Text = data.Serialize()
        read = macro.Search()
        Assert.Equal(GetType(GeomType), read.ResultTables.Single.ResultColumns.Single.DataType)
        Assert.Equal(GetType(GeomType), read.Tables.Single.SearchColumns.Single.DataType)
        macro.Type = MacroTypeEnum.Macro
        Assert.Null(macro.Search())
        Assert.Equal("Neue Suche", MacroTypeEnum.Search.GetNewString())
    End Sub

    <Fact>
    Public Sub Licence_MissingMalformedOrUndecryptableFilesAndCodesAreRefused()
        Dim bl As New LicenseBL()
        Assert.Throws(Of FileNotFoundException)(Sub() CallPrivate(bl, "ImportLicenseFile", Path.Combine(_dir, "fehlt.xml")))
        Dim noInfos = Path.Combine(_dir, "ohneInfos.xml")
        File.WriteAllText(noInfos, "<CynoDorLicense><License><LicenseID>" & Guid.NewGuid.ToString & "</LicenseID></License></CynoDorLicense>")
        Dim ex = Assert.Throws(Of CynoDor.Shared.Error.WarningException)(Sub() CallPrivate(bl, "ImportLicenseFile", noInfos))
        Assert.Contains("fehlerhaft", ex.Message)
        Dim plainInfos = Path.Combine(_dir, "klartext.xml")
        File.WriteAllText(plainInfos, "<CynoDorLicense><Infos>&lt;ValidTo&gt;2099-12-31&lt;/ValidTo&gt;</Infos></CynoDorLicense>")
        Assert.Throws(Of XmlException)(Sub() CallPrivate(bl, "ImportLicenseFile", plainInfos))
        Assert.Throws(Of XmlException)(Function() New AppLicense With {.DecryptedCode = "<License><ValidTo>2099-12-31</ValidTo></License>"})
    End Sub

    <Fact>
    Public Sub GcxConfig_ValidatesAgainstTheSchema_AndFillsTheGcfModel()
        Dim file = Path.Combine(_dir, "Kanal.gcx")
        Dim doc = <gcx>
                      <Application><Id>1</Id><Name>Kanal</Name><Version>3.5</Version><StartMakro>Run Application "kanal.mbx"</StartMakro><Objektgestaltung>true</Objektgestaltung></Application>
                      <DeveloperMakro><Id>1</Id><MakroName>Haltungen</MakroName><MakroMenu>Kanal</MakroMenu><MakroText>Browse * From Haltung</MakroText><Sortierung>2</Sortierung></DeveloperMakro>
                      <MetaRelationen><Id>1</Id><Table>Haltung</Table><Key>hide</Key><Value>1</Value></MetaRelationen>
                      <MetaRelationen><Id>2</Id><Table>Haltung</Table><Key>primarykey</Key><Value>ID</Value></MetaRelationen>
                      <Dialog><Id>10</Id><Tabelle>Haltung</Tabelle><HauptDialog>true</HauptDialog></Dialog>
                      <Dialog><Id>11</Id><Tabelle>Schaden</Tabelle><HauptDialog>false</HauptDialog></Dialog>
                      <Control><Id>100</Id><DialogId>10</DialogId><Typ>Attributliste</Typ><Funktion>ITEMFUNCTIONNAME=Schaeden;ITEMNAME=5</Funktion></Control>
                      <Link><Id>5</Id><Tab1>Haltung</Tab1><Tab2>Schaden</Tab2><Link1>ID</Link1><Link2>HaltungID</Link2></Link>
                  </gcx>
        doc.Save(file)
        Dim schemas As New XmlSchemaSet()
        Using xsd = GetType(Gcf).Assembly.GetManifestResourceStream("CynoDor.Project.Management.Shared.gcx.xsd")
            schemas.Add(Nothing, XmlReader.Create(xsd))
        End Using
        XDocument.Load(file).Validate(schemas, Nothing)
        Assert.Throws(Of XmlSchemaValidationException)(Sub() XDocument.Parse("<gcx><Dialog><Id>zehn</Id></Dialog></gcx>").Validate(schemas, Nothing))

        Dim gcf As New Gcf(file)
        Assert.Equal("Kanal", gcf.ApplicationName)
        Assert.Equal({"Haltungen", "AutoStart"}, gcf.Macros.Select(Function(m) m.Name))
        Assert.Equal(2, gcf.Macros(0).Sort)
        Assert.Equal("primarykey", gcf.TableMetaDatas.Single.Key)
        Assert.Equal({"Haltung"}, gcf.GetDialogMainTables())
        Dim control = gcf.GetControls().Single
        Assert.Equal("Schaeden", control.GetFunktionItemValue(CynoDor.Contracts.Developer.IGcfControlInfo.ItemNameEnum.ItemFunctionName))
        Dim link = gcf.GetLink(CInt(control.GetFunktionItemValue(CynoDor.Contracts.Developer.IGcfControlInfo.ItemNameEnum.ItemName)))
        Assert.Equal("Schaden", gcf.GetLinkedTableName(gcf.GetTableName(CInt(control.DialogId)), link))
    End Sub

    <Fact>
    Public Sub UserState_AskedForAnotherApplicationType_LeavesTheApplicationsOwnType()
        Info.ApplicationType = ApplicationTypeEnum.CynoDorProject
        Dim usr As New User With {.UserID = Guid.NewGuid, .Name = "Meier"}
        Assert.Equal(UserState.Admin, usr.GetUserState(ApplicationTypeEnum.ManagementSetting))
        Assert.Equal(ApplicationTypeEnum.CynoDorProject, Info.ApplicationType)
    End Sub
End Class
