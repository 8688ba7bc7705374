' Exposes the add-in's commands to the host GIS: the constructor sets up the shared context, and
' the other members forward to MapBasicEntryPoints and MacroExecution, launch companion
' executables from the application folder, or open dialogs owned by the GIS window. Most launch
' and dialog methods catch errors and log or show them, but StartAccessOverview and
' StartTeamViewer have no handler. Commands that depend on groups first check that groups are
' loaded.
Imports System.Data.Entity
Imports System.IO
Imports System.ServiceModel
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.Management.Client
Imports CynoDor.Project.Management.Shared.Interfaces
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.Fehler
Imports CynoDor.Shared
Imports MapInfo.Types
Imports BaseGlobals = CynoDor.Project.Management.Shared.Globals
Imports ApplicationMessage = CynoDor.Project.Management.Shared.Helper
Imports MessageService = CynoDor.Project.Management.Shared.Globals


Public Class EntryPoints

    ''' <summary>
    ''' Globals.Init must run first, since Globals.Info stays Nothing until it does and the other
    ''' members read it.
    ''' </summary>
    Public Sub New(miPro As IMapInfoPro, mbApp As IMapBasicApplication, ribbonFileName As String)
        Globals.Init(miPro, mbApp, ribbonFileName)
        Developer.Globals.Init(miPro, mbApp)
        ModuleInitializer.Initialize()
    End Sub

    Public Function ShowLogin() As Boolean
        Return MapBasicEntryPoints.ShowLoginWindow(Nothing, Nothing, 3, 1)
    End Function

    Public Sub ShowGroupCollectionChooser(app As IMapBasicApplication)
        Dim Args As String = ""
        MapBasicEntryPoints.ShowGroupCollectionChooser(Args, app)
    End Sub

    Public Sub CloseGroupCollection(app As IMapBasicApplication)
        MapBasicEntryPoints.CloseGroupCollection(app)
    End Sub

    Public Function SaveGroupCollection(argument As String, app As IMapBasicApplication) As Boolean
        Return MapBasicEntryPoints.SaveGroupCollection(argument, False)
    End Function

    Public Sub ReloadGroupCollection()
        Dim Args As String = ""
        MapBasicEntryPoints.LoadGroupCollection(Args)
    End Sub

    Public Sub StartManagement()
        Try
            Dim startInfo As New ProcessStartInfo(Path.Combine(Globals.Info.AppPath, "CynoDor.Management.exe"))
            ' The user name is wrapped in quotes with any inner quotes backslash-escaped, so a"b
            ' becomes -u "a\"b".
            startInfo.Arguments = "-u """ & Replace(Globals.Info.UserName, """", "\""") & """"
            Dim proc As New Process With {.StartInfo = startInfo}
            proc.Start()
        Catch ex As Exception
            ' A failed start is only written to the protocol; the caller gets no error.
            Globals.Info.Protocol.Write(ex)
        End Try
    End Sub
    
    
    Public Sub ExecuteMacro(macroType As MacroTypeEnum, macroId As Guid)
        MacroExec.MacroExecution.ExecuteMacro(macroType, macroId)
    End Sub

    Public Sub ShowManagementInfo()
        Try
            ' A Nothing group list counts as empty, so the warning also covers groups that were
            ' never loaded.
            If Not If(BaseGlobals.AppInfo.Groups?.Any, False) Then
                ApplicationMessage.MessageBoxWarning("Bitte laden Sie zuerst die Gruppen")
                Exit Sub
            End If

            Dim argument As String = ""

            For Each group In BaseGlobals.AppInfo.Groups
                argument = argument & group.GroupID.ToString & "&"
            Next
            ' Drops the trailing separator, so groups G1 and G2 give G1&G2; the check above
            ' guarantees at least one group, so the string is never empty here.
            argument = argument.Substring(0, argument.Length - 1)


            Dim startInfo As New ProcessStartInfo(Path.Combine(Globals.Info.AppPath, "CynoDor.Management.exe"))
            startInfo.Arguments = "-groups " & argument
            Dim proc As New Process With {.StartInfo = startInfo}
            proc.Start()
        Catch ex As Exception
            Globals.Info.Protocol.Write(ex)
        End Try
    End Sub

    Public Sub StartAccessOverview()
        Dim startInfo As New ProcessStartInfo(Path.Combine(Globals.Info.AppPath, "CynoDor.LicenseInfo.exe"))
        Dim proc As New Process With {.StartInfo = startInfo}
        proc.Start()
    End Sub

    Public Sub StartTeamViewer()
        'hier die Fernhilfeadresse aus Tabelle CynoDorMetaData lesen
        Dim cFernhilfeAdresse = Globals.Info.ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.TeamviewerLink, "https://get.teamviewer.com/YOUR_LINK_ID")

        ' The address read from the metadata store is passed unchanged to Process.Start, with no
        ' error handling.
        Process.Start(cFernhilfeAdresse)

    End Sub
    Public Sub ShowContactSupport()
        Try
            Dim windowContact As New SendErrorReport
            Globals.Info.SetWindowOwnerGis(windowContact)
            windowContact.ShowDialog()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Public Sub ShowRelationpathWindow()
        Try
            If Not If(BaseGlobals.AppInfo.Groups?.Any, False) Then
                ApplicationMessage.MessageBoxWarning("Bitte laden Sie zuerst die Gruppen")
                Exit Sub
            End If

            ' The loaded groups are passed to the window's constructor; the check above ensures
            ' the list has entries.
            Dim relPathWindow As New RelationPathWindow(BaseGlobals.AppInfo.Groups)
            Globals.Info.SetWindowOwnerGis(relPathWindow)
            relPathWindow.ShowDialog()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub
    
    Public Function GetFilePath(name As String) As String
        ' Matches on exact name and takes the first hit; with no match the null-conditional
        ' returns Nothing, otherwise the network path with a trailing backslash ensured.
        Dim path As FilePath = Globals.Info.ProjektManagementDataStore.FilePath.FirstOrDefault(Function(n) n.Name = name)
        Return path?.NetworkPath.EnsureEndsWith("\")
    End Function

    Public Sub Unload()
        MapBasicEntryPoints.Unload()
    End Sub
End Class
