Imports System.IO
Imports CynoDor.Contracts.Update
Imports CynoDor.Contracts.Update.Model
Imports CynoDor.UpdateBaseLib.UpdateService

Namespace Model
''' <summary>
''' Update-Stand einer Client-Anwendung: installierte und neueste Version je Komponente und die Info der
''' letzten Prüfung (UpdateServiceInfo). Ableitungen (040 CynoDorUpdateInfo) lesen und speichern die Info in
''' ihrer Datenbank; die Basis hält sie im Speicher.
''' </summary>
Public Class ClientCynoDorInfo

#Region "Members"
    Protected _Info As UpdateServiceInfo
#End Region

#Region "Properties"
    Public Property AppName As String
    Public Property CustomerId As String
    Public Property Server As String
    Public Property Database As String
    Public Property MinimumStage As UpdateStage

    ''' <summary>
    ''' Installierte Versionen je Komponentenname; nur Komponenten, deren Version bestimmt werden kann.
    ''' </summary>
    Public ReadOnly Property InstalledVersion As New Dictionary(Of String, VersionNo)

    ''' <summary>
    ''' Neueste Version je installierter Komponente laut Update-Dienst; Nothing, wenn keine neuere vorliegt.
    ''' </summary>
    Public ReadOnly Property NewestVersion As New Dictionary(Of String, VersionNumber2)

    ''' <summary>
    ''' Die eigene Komponente der Anwendung: die erste, deren AppName der der Anwendung ist.
    ''' </summary>
    Public ReadOnly Property AppComponent As ComponentConfig
        Get
            Return Config.Client.Components.FirstOrDefault(Function(c) String.Equals(c.AppName, AppName, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    Public ReadOnly Property Info As UpdateServiceInfo
        Get
            If _Info Is Nothing Then RefreshServiceInfo()
            Return _Info
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Bestimmt die installierten Versionen und, mit doNewRequest, beim Update-Dienst die neuesten; sonst gilt
    ''' die bei der letzten Prüfung gespeicherte neueste Version der Anwendungskomponente.
    ''' </summary>
    Public Sub Init(doNewRequest As Boolean, appName As String, customerId As String, server As String, database As String, minimumStage As UpdateStage)
        Me.AppName = appName
        Me.CustomerId = customerId
        Me.Server = server
        Me.Database = database
        Me.MinimumStage = minimumStage
        RefreshServiceInfo()

        InstalledVersion.Clear()
        NewestVersion.Clear()
        For Each component In Config.Client.Components
            If Not String.IsNullOrEmpty(component.AppName) AndAlso Not String.Equals(component.AppName, appName, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim version As VersionNo = GetInstalledVersion(component)
            If version IsNot Nothing Then InstalledVersion(component.Name) = version
        Next

        Dim appComponentName As String = AppComponent.Name
        If doNewRequest Then
            Using client As UpdateServiceClient = Globals.UpdateServiceClient
                For Each name In InstalledVersion.Keys
                    NewestVersion(name) = client.GetNewestVersion2(appName, name, InstalledVersion(name).ShortDisplay, New Guid(customerId), server, database, minimumStage)
                Next
            End Using
            Info.LastCheck = Now
            Info.NewestVersion = If(NewestVersion.ContainsKey(appComponentName) AndAlso NewestVersion(appComponentName) IsNot Nothing, NewestVersion(appComponentName).ShortDisplay, String.Empty)
            SaveServiceInfoInDb()
        ElseIf Not String.IsNullOrEmpty(Info.NewestVersion) Then
            NewestVersion(appComponentName) = New VersionNumber2(Info.NewestVersion)
        End If
    End Sub

    ''' <summary>
    ''' VersionSource der Komponente: "#APPINFO#" liest Version.xml im Update-Verzeichnis, "#ASSEMBLY#" die
    ''' Dateiversion von &lt;Name&gt;.dll im Anwendungsverzeichnis; sonst (z.B. "#DBKEY#") Nothing.
    ''' </summary>
    Protected Overridable Function GetInstalledVersion(component As ComponentConfig) As VersionNo
        Select Case True
            Case component.VersionSource.StartsWithIC("#APPINFO#")
                Dim file As String = Config.Client.GetVersionInfoFilename
                If Not IO.File.Exists(file) Then Return Nothing
                Return New VersionNo(VersionInfo.DeserializeFromXml(file).Version)
            Case component.VersionSource.StartsWithIC("#ASSEMBLY#")
                Dim file As String = Path.Combine(Config.ApplicationPath, component.Name & ".dll")
                If Not IO.File.Exists(file) Then Return Nothing
                Return New VersionNo(FileVersionInfo.GetVersionInfo(file).FileVersion)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Liest die Info der letzten Prüfung; die Basis legt sie nur beim ersten Mal neu an.
    ''' </summary>
    Public Overridable Sub RefreshServiceInfo()
        If _Info Is Nothing Then
            _Info = New UpdateServiceInfo
            _Info.Init()
        End If
    End Sub

    ''' <summary>
    ''' Speichert die Info der letzten Prüfung; die Basis hält sie nur im Speicher.
    ''' </summary>
    Public Overridable Sub SaveServiceInfoInDb()
    End Sub

#End Region

End Class
End Namespace
