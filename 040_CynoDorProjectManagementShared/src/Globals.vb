' Holds, per MapInfo Pro session, the GIS wrapper objects built in the constructor from
' IMapInfoPro and the MapBasic application, and forwards most other settings, paths and logging
' objects to the shared ApplicationInfo. The constructor builds the objects in dependency order:
' MapInfo data, then the Mix data layer over it with the session id, then the application wrapper,
' and finally MainGis from the Mix data and the application. Helper methods start the external
' help viewer and make WPF windows owned by a native window, by default MapInfo's main window.
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.Management.[Shared].Serializer
Imports CynoDor.[Shared].[Error]
Imports CynoDor.[Shared].Tools
Imports MapInfo.Data
Imports MapInfo.Types

Public Class Globals
    ReadOnly Property MiPro As IMapInfoPro
        Get
            Return _MiPro
        End Get
    End Property
    Private _MiPro As IMapInfoPro

    ReadOnly Property MapBasicApplication As IMapBasicApplication
        Get
            Return _MapBasicApplication
        End Get
    End Property
    Private _MapBasicApplication As IMapBasicApplication

    ''' <summary>
    ''' Ini, DbConfig, the paths, UserSettings and the logging objects are not held here; each get
    ''' asks the shared ApplicationInfo again.
    ''' </summary>
    ReadOnly Property Ini As IniFile
        Get
            Return AppInfo.Ini
        End Get
    End Property

    ReadOnly Property DbConfig As ManagementConfiguration
        Get
            Return AppInfo.Item(False)
        End Get
    End Property

    ReadOnly Property AppPath As String
        Get
            Return AppInfo.AppPath
        End Get
    End Property

    ReadOnly Property TempPath As String
        Get
            Return AppInfo.TempPath
        End Get
    End Property

    ReadOnly Property UserSettings As CynoDorIni
        Get
            Return AppInfo.UserSettings
        End Get
    End Property

    ReadOnly Property MainGis As IGisMain
        Get
            Return _MainGis
        End Get
    End Property
    Private _MainGis As IGisMain

    ReadOnly Property AppGis() As CynoDor.Contracts.Gis.IGisApplication
        Get
            Return _AppGis
        End Get
    End Property
    Private _AppGis As CynoDor.Contracts.Gis.IGisApplication

    ''' <summary>
    ''' DataGis hands out the Mix layer, which wraps MiDataGis together with the session id, not the
    ''' raw MapInfo data.
    ''' </summary>
    ReadOnly Property DataGis As IGisData
        Get
            Return MixDataGis
        End Get
    End Property

    ReadOnly Property MixDataGis As CynoDor.Gis.Mix.Data
        Get
            Return _MixDataGis
        End Get
    End Property
    Private _MixDataGis As CynoDor.Gis.Mix.Data

    ReadOnly Property MiDataGis As CynoDor.Gis.MapInfo.Data
        Get
            Return _MiDataGis
        End Get
    End Property
    Private _MiDataGis As CynoDor.Gis.MapInfo.Data

    ReadOnly Property ProjektManagementDataStore As CynoDor.Project.ManagementData.CynoDor_ProjektManagementDataStore
        Get
            Return AppInfo.ProjektManagementDataStore
        End Get
    End Property

    ''' <summary>
    ''' Each get creates a new business-logic object over the same shared data store, so callers
    ''' that need one instance must keep the reference.
    ''' </summary>
    ReadOnly Property ProjektManagementDataStoreBL As ProjektManagementDataStoreBL
        Get
            Return New ProjektManagementDataStoreBL(ProjektManagementDataStore)
        End Get
    End Property

    ReadOnly Property Protocol As Protocol
        Get
            Return AppInfo.Protocol
        End Get
    End Property

    ReadOnly Property Message As Message
        Get
            Return AppInfo.Message
        End Get
    End Property

    ReadOnly Property Debug As Debug
        Get
            Return AppInfo.Debug
        End Get
    End Property

    ReadOnly Property AccessLog As AccessLogging
        Get
            Return AppInfo.AccessLog
        End Get
    End Property

    ReadOnly Property HelpDirectory As String
        Get
            Return AppInfo.HelpDirectory
        End Get
    End Property

    ReadOnly Property HelpVersion As Integer
        Get
            Return AppInfo.HelpVersion
        End Get
    End Property

    ''' <summary>
    ''' Starts the help viewer without waiting for it. If CynoDor.Help.exe is not in HelpDirectory,
    ''' nothing happens and no error is raised.
    ''' </summary>
    Public Sub ShowHelp(ByVal topicId As Integer, Optional ByVal helpConfigName As String = "CynoDor")
        Dim strExePath = IO.Path.Combine(HelpDirectory, "CynoDor.Help.exe")
        If IO.File.Exists(strExePath) Then
            ' Arguments are joined without quotes, so helpConfigName must not contain spaces. For
            ' example, topic 42 with the default config and HelpVersion 3 gives "-Config CynoDor
            ' -TopicId 42 -Version 3".
            Dim execOption = "-Config " & helpConfigName & " -TopicId " & topicId
            ' The version is appended only when it is positive; with 0 the arguments end after the
            ' topic id.
            If HelpVersion > 0 Then
                execOption &= " -Version " & HelpVersion
            End If
            Dim info As New ProcessStartInfo(strExePath, execOption)
            ' The working directory is the viewer's own folder, so relative paths it uses resolve
            ' there.
            info.WorkingDirectory = IO.Path.GetDirectoryName(strExePath)
            ' Disposing here only releases this side's process handle; the viewer keeps running.
            Using proc = Process.Start(info)
            End Using
        End If
    End Sub

    ReadOnly Property UserName As String
        Get
            Return AppInfo.UserName
        End Get
    End Property

    ReadOnly Property ClientComputerName As String
        Get
            Return AppInfo.ComputerName
        End Get
    End Property

    ''' <summary>
    ''' Shared, so every Globals instance forwards to the same ApplicationInfo.
    ''' </summary>
    Public Shared ReadOnly Property AppInfo As ApplicationInfo
        Get
            Return ApplicationInfo.GetInfo
        End Get
    End Property

    Public Sub New(ByVal miPro As IMapInfoPro,
                   ByVal mbApplication As IMapBasicApplication)
        _MiPro = miPro
        _MapBasicApplication = mbApplication

        ' Order matters: each later object is built from one created before it.
        _MiDataGis = New CynoDor.Gis.MapInfo.Data(miPro)
        _MixDataGis = New CynoDor.Gis.Mix.Data(MiDataGis, AppInfo.SessionId)
        _AppGis = New CynoDor.Gis.MapInfo.Application(miPro)
        _MainGis = New CynoDor.Gis.MainGis(MixDataGis, AppGis)

    End Sub

    Public Sub SetWindowOwnerGis(ByVal win As System.Windows.Window)
        ' Uses the MiPro passed to the constructor, so the window is owned by MapInfo's main
        ' window handle.
        SetWindowOwner(win, MiPro.MainHwnd)
    End Sub

    Public Sub SetWindowOwner(ByVal win As System.Windows.Window, ByVal hndl As IntPtr)
        ' WindowInteropHelper lets a WPF window take a Win32 handle as its owner, which
        ' Window.Owner cannot, since that property takes only another WPF Window; an owned window
        ' stays above its owner.
        Dim helper As New System.Windows.Interop.WindowInteropHelper(win)
        helper.Owner = hndl
    End Sub

End Class
