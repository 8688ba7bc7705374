Imports CynoDor.Contracts
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Developer.PlugIn
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.ManagementData
Imports MapInfo.Types

Namespace Global.CynoDor

    ''' <summary>
    ''' Application context of the record card ("Kartei"): the project-management Globals (040: settings, data store,
    ''' logging, the GIS objects over the MapInfo session) plus what the card asks of its program (application name,
    ''' configuration file and ids of a table, query columns, plug-ins by name, licence check).
    ''' </summary>
    Public Class ApplicationInfoDev
        Inherits CynoDor.Project.Management.Shared.Globals
        Implements IGlobals, IMessage, IProtocol, IDebug

        Protected Shared _info As ApplicationInfoDev

        Public Sub New(miPro As IMapInfoPro, mbApplication As IMapBasicApplication)
            MyBase.New(miPro, mbApplication)
            _info = Me
        End Sub

        ''' <summary>
        ''' Sets up the context over the MapInfo session (the program does this once at start).
        ''' </summary>
        Public Shared Sub Init(miPro As IMapInfoPro, mbApplication As IMapBasicApplication)
            _info = New ApplicationInfoDev(miPro, mbApplication)
        End Sub

        Public Shared ReadOnly Property GetInfo As ApplicationInfoDev
            Get
                Return GetInfoDev
            End Get
        End Property

        Public Shared ReadOnly Property GetInfoDev As ApplicationInfoDev
            Get
                Return _info
            End Get
        End Property

        Private _appName As String

        ''' <summary>
        ''' Name of the card application (the GCF's AppName); "CynoDor" until the program sets one.
        ''' </summary>
        Public Property AppName As String
            Get
                Return If(String.IsNullOrEmpty(_appName), AppInfo.AppName, _appName)
            End Get
            Set(value As String)
                _appName = value
            End Set
        End Property

        ''' <summary>
        ''' The table of the loaded groups with this name (name, alias or file name without extension).
        ''' </summary>
        Public Function GetTable(tableName As String) As Table
            For Each grp In AppInfo.Groups
                For Each tbl In grp.Table
                    If String.Equals(tbl.NameInternal, tableName, StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(tbl.AliasInternal, tableName, StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(IO.Path.GetFileNameWithoutExtension(If(tbl.FileName, "")), tableName, StringComparison.OrdinalIgnoreCase) Then
                        Return tbl
                    End If
                Next
            Next
            Return Nothing
        End Function

        Public Function GetTableId(tableName As String) As Guid
            Dim tbl = GetTable(tableName)
            Return If(tbl Is Nothing, Guid.Empty, tbl.TableID)
        End Function

        Public Function GetGroupId(tableName As String) As Guid
            Dim tbl = GetTable(tableName)
            Return If(tbl Is Nothing OrElse tbl.Group Is Nothing, Guid.Empty, tbl.Group.GroupID)
        End Function

        ''' <summary>
        ''' The GCF file of the group that holds the table ("" when none), relative names under AppPath.
        ''' </summary>
        Public Function GetConfigFile(tableName As String) As String
            Dim tbl = GetTable(tableName)
            If tbl Is Nothing OrElse tbl.Group Is Nothing OrElse String.IsNullOrEmpty(tbl.Group.ConfigFileName) Then Return ""
            Return GetGcfPath(tbl.Group.ConfigFileName)
        End Function

        Public Function GetGcfPath(cfgFile As String) As String
            If String.IsNullOrEmpty(cfgFile) OrElse IO.Path.IsPathRooted(cfgFile) Then Return cfgFile
            Return IO.Path.Combine(AppPath, cfgFile)
        End Function

        ''' <summary>
        ''' The configuration's synchronisation start table (MetaRelationen key Synchronisation = True); Nothing when none.
        ''' </summary>
        Public Function GetSyncStartTable(gcf As CynoDor.Developer.Gcf) As String
            Dim tables = gcf.GetMetaRelationenTablesByKeyValue(CynoDor.Project.ManagementData.Config.GcfMetaRelationenInfo.Keys.Synchronisation, True)
            If tables.Count > 1 Then Throw New Exception(AppName & ": In der gcf sind mehrere Synchronisations-Starttabellen konfiguriert!")
            Return tables.FirstOrDefault()
        End Function

        ''' <summary>
        ''' User status of the table: 1 = full rights, 3 and more = read only.
        ''' </summary>
        Public Function GetUserStatus(tableName As String) As Integer
            Dim tbl = GetTable(tableName)
            If tbl IsNot Nothing AndAlso tbl.ReadOnly.GetValueOrDefault Then Return 3
            Return 1
        End Function

        ''' <summary>
        ''' Column list for the DBMS query of a table (the columns 040 keeps for it), "*" when none are kept.
        ''' </summary>
        Public Function GetQueryColumns(tableName As String, withAutoColumns As Boolean) As String
            Dim tbl = GetTable(tableName)
            If tbl Is Nothing OrElse tbl.ColumnInfo Is Nothing OrElse tbl.ColumnInfo.Count = 0 Then Return "*"
            Return String.Join(",", tbl.ColumnInfo.Select(Function(c) c.Name))
        End Function

        ''' <summary>
        ''' The built-in plug-in of this name ("Kanal", "Alkis", ...): the IPlugIn class named after it (KanalXPlugin,
        ''' AlkisPlugin) in the CynoDor.Developer* assemblies beside the card; Nothing when none fits.
        ''' </summary>
        Public Overridable Function GetPlugIn(plugInName As String) As IPlugIn
            If String.IsNullOrEmpty(plugInName) Then Return Nothing
            Dim dir = IO.Path.GetDirectoryName(GetType(ApplicationInfoDev).Assembly.Location)
            For Each dll In IO.Directory.GetFiles(dir, "CynoDor.Developer*.dll")
                Try
                    Reflection.Assembly.LoadFrom(dll)
                Catch ex As BadImageFormatException
                End Try
            Next
            For Each asm In AppDomain.CurrentDomain.GetAssemblies().Where(Function(a) a.GetName().Name.StartsWith("CynoDor.Developer", StringComparison.OrdinalIgnoreCase))
                Dim types As Type()
                Try
                    types = asm.GetTypes()
                Catch ex As Reflection.ReflectionTypeLoadException
                    types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                End Try
                For Each t In types
                    If t.IsClass AndAlso Not t.IsAbstract AndAlso GetType(IPlugIn).IsAssignableFrom(t) AndAlso
                       t.Name.StartsWith(plugInName, StringComparison.OrdinalIgnoreCase) AndAlso t.Name.EndsWith("PlugIn", StringComparison.OrdinalIgnoreCase) Then
                        Return DirectCast(Activator.CreateInstance(t), IPlugIn)
                    End If
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Opens the table in MapInfo under destTableName (a DBMS table through sqlCmd, saved at destTablePath), or
        ''' refreshes it when it is open: the mixed data layer's OpenOrRefreshInMi.
        ''' </summary>
        Public Function OpenOrRefreshTableInMi(tableName As String, destTableName As String, sqlCmd As String, destTablePath As String) As Boolean
            Dim mix As Object = MixDataGis
            mix.OpenOrRefreshInMi(tableName, destTableName, MixDataGis.Table(tableName).TableType, sqlCmd, destTablePath)
            Return True
        End Function

        ''' <summary>
        ''' The licence of a (sub-)configuration's application, checked by 040's LicenseBL (it throws when there is none
        ''' or it has expired); ALKIS is checked too, as MapBasic's own licence check does.
        ''' </summary>
        Public Overridable Sub CheckLicense(gcf As CynoDor.Developer.Gcf)
            Dim licBl As New CynoDor.Project.Management.Shared.License.LicenseBL()
            licBl.CheckLicense(gcf.AppName, Nothing, True, False)
        End Sub

#Region "IGlobals (the contracts' view of the context, for plug-ins)"

        Private ReadOnly Property IGlobals_AppPath As String Implements IGlobals.AppPath
            Get
                Return AppPath
            End Get
        End Property

        Private ReadOnly Property IGlobals_Message As IMessage Implements IGlobals.Message
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property IGlobals_Protocol As IProtocol Implements IGlobals.Protocol
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property IGlobals_Debug As IDebug Implements IGlobals.Debug
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property IAppInfo_AppName As String Implements IAppInfo.AppName
            Get
                Return AppName
            End Get
        End Property

        Private ReadOnly Property IAppInfo_AppVersion As String Implements IAppInfo.AppVersion
            Get
                Return AppInfo.AppVersion
            End Get
        End Property

        Private ReadOnly Property IAppInfo_LogPath As String Implements IAppInfo.LogPath
            Get
                Return AppInfo.LogPath
            End Get
        End Property

        Private ReadOnly Property IAppInfo_ComputerName As String Implements IAppInfo.ComputerName
            Get
                Return ClientComputerName
            End Get
        End Property

        Private ReadOnly Property IAppInfo_UserName As String Implements IAppInfo.UserName
            Get
                Return UserName
            End Get
        End Property

        Private ReadOnly Property IAppInfo_SessionId As String Implements IAppInfo.SessionId
            Get
                Return AppInfo.SessionId
            End Get
        End Property

        Private Sub IMessage_Show(ex As Exception) Implements IMessage.Show
            Message.Show(ex)
        End Sub

        Private Sub IMessage_Show(ex As Exception, hWnd As IntPtr) Implements IMessage.Show
            Message.Show(ex)
        End Sub

        Private Sub IProtocol_Write(ex As Exception) Implements IProtocol.Write
            Protocol.Write(ex)
        End Sub

        Private Sub IDebug_Write(ex As Exception, Optional category As String = Nothing) Implements IDebug.Write
            Debug.Write(ex, category)
        End Sub

        Private Sub IDebug_Write(message As String, Optional category As String = Nothing) Implements IDebug.Write
            Debug.Write(message, category)
        End Sub

#End Region

    End Class

End Namespace
