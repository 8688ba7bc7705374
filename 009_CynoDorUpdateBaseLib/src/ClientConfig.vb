' Holds the updater's client-side settings. It loads them from an XML file or from raw XML bytes
' with XmlSerializer, and falls back to built-in defaults when no client data is given. Both
' loaders first hand the common-configuration source to the shared CommonConfig state, then build
' the ClientConfig. Every path helper starts from Config.ApplicationPath, so that must be set
' before any directory or file name is requested. All helpers except the log file path also go
' through UpdateFolder, which places the download, extraction and version-file locations inside
' the update directory.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports CynoDor.Contracts.Update.Config
Imports CynoDor.Contracts.Update.Model

Public Class ClientConfig
    Inherits ConfigBase

#Region "Properties"
    Public Property UpdateFolder As String
    Public Property UpdateMessage As String
    Public Property ExtractionFolder As String
    ''' <summary>
    ''' Pattern for a target-version token. With the default from InitConfig it matches text such as
    ''' TO1.2 or TOB2.0.1: the literal TO, an optional stage letter A or B, then one to four
    ''' dot-separated numbers.
    ''' </summary>
    Public Property RegexTargetVersion As String
    ''' <summary>
    ''' The default 2 equals the length of the literal TO that opens the default pattern.
    ''' </summary>
    Public Property RegexPrefixLength As Integer
    ''' <summary>
    ''' Adresse des Update-Dienstes (basicHttp). Leer: der Client-Endpunkt aus der Anwendungskonfiguration gilt.
    ''' </summary>
    Public Property UpdateServiceUrl As String

    ''' <summary>
    ''' XmlArrayItem makes each entry serialize as an InstallerFile element nested inside the
    ''' InstallerFiles element.
    ''' </summary>
    <XmlArrayItem("InstallerFile")>
    Public Property InstallerFiles As ObservableCollection(Of String)


#End Region

#Region "Methods"

    ''' <summary>
    ''' Ohne CommonConfig-Datei und -Bytes gelten die eingebauten Vorgaben von CommonConfig.
    ''' </summary>
    Protected Overrides Function GetDefaultCommonConfig() As CommonConfig
        Return CommonConfig.Deserialize(Nothing)
    End Function

    ''' <summary>
    ''' Reads the client file with XmlSerializer, or builds a default-filled instance when the file
    ''' does not exist. The common-config path is stored first, so it is set even if reading fails.
    ''' Any exception is caught without rethrow, and because result is only assigned after a
    ''' completed read, a failure returns Nothing.
    ''' </summary>
    Public Shared Function Deserialize(commonConfigFile As String, configFile As String) As ClientConfig
        Dim result As ClientConfig = Nothing
        Dim version As FileStream = Nothing
        Try
            CommonConfig.ConfigFile = commonConfigFile

            If Not File.Exists(configFile) Then
                result = New ClientConfig
                ClientConfig.InitConfig(result)
            Else
                version = New FileStream(configFile, FileMode.Open, FileAccess.Read)
                Dim ser As New XmlSerializer(GetType(ClientConfig))
                result = TryCast(ser.Deserialize(version), ClientConfig)
            End If
        Catch
        Finally

            ' Closing in Finally releases the file handle whether deserialization succeeded or
            ' threw.
            If Not IsNothing(version) Then
                version.Close()
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same flow as Deserialize, but from in-memory XML. The common bytes are stored on
    ''' CommonConfig first. Present configBytes are deserialized, while absent ones give the
    ''' InitConfig defaults. Exceptions are caught and the result is then Nothing.
    ''' </summary>
    Public Shared Function DeserializeBytes(commonConfigBytes As Byte(), configBytes As Byte()) As ClientConfig
        Dim result As ClientConfig = Nothing
        Dim version As FileStream = Nothing
        Try
            CommonConfig.ConfigBytes = commonConfigBytes

            If configBytes.IsNotNull Then
                Dim xmlStream As New MemoryStream(configBytes)
                Dim ser As New XmlSerializer(GetType(ClientConfig))
                result = TryCast(ser.Deserialize(xmlStream), ClientConfig)
            Else
                result = New ClientConfig
                ClientConfig.InitConfig(result)
            End If
        Catch
        Finally

            If Not IsNothing(version) Then
                version.Close()
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Supplies the defaults used when neither a client file nor client bytes are given;
    ''' UpdateServiceUrl is not assigned here and stays Nothing.
    ''' </summary>
    Private Shared Sub InitConfig(ByRef client As ClientConfig)
        With client
            .UpdateFolder = "CynoDor_Update"
            .ExtractionFolder = "Extracted"
            .RegexTargetVersion = "TO([A-B]){0,1}\d+(\.\d+){0,3}"
            .RegexPrefixLength = 2
            ' {0} and {1} are String.Format placeholders, so callers must pass two arguments: the
            ' name first, then the version.
            .UpdateMessage = "Update für {0} auf Version {1} vorhanden"
            .InstallerFiles = New ObservableCollection(Of String) From
            {
                "EntityFramework.dll",
                "EntityFramework.SqlServer.dll",
                "CynoDor.Contracts.dll",
                "CynoDor.Data.dll",
                "CynoDor.Data.Access.dll",
                "CynoDor.Data.Oracle.dll",
                "CynoDor.Data.PostgreSQL.dll",
                "CynoDor.Data.SqlServer.dll",
                "CynoDor.Extensions.dll",
                "CynoDor.Gis.dll",
                "CynoDor.Project.Contracts.dll",
                "CynoDor.Project.Management.Shared.dll",
                "CynoDor.Project.ManagementData.dll",
                "CynoDor.Res.dll",
                "CynoDor.Shared.dll",
                "CynoDor.UpdateBase.Lib.dll",
                "CynoDor.UpdateInstaller.exe",
                "CynoDor.SharedUI.dll",
                "CynoDor.Wpf.Extended.Toolkit.dll"
            }
        End With
    End Sub

    ''' <summary>
    ''' Path.Combine returns UpdateFolder unchanged when it is an absolute path, so a rooted setting
    ''' moves the whole update tree away from the application path.
    ''' </summary>
    Public Function GetUpdateDirectory() As String
        Return Path.Combine(Config.ApplicationPath, UpdateFolder)
    End Function

    Public Function GetVersionInfoFilename() As String
        Return Path.Combine(GetUpdateDirectory, "Version.xml")
    End Function

    Public Function GetLogFilePath() As String
        Return Path.Combine(Config.ApplicationPath, "UpdateClient.log")
    End Function

    Public Function GetZipFileName(appName As String, appComponentName As String, installedVersion As String, targetVersion As String) As String
        Return MyBase.GetFullyQualifiedFileName(GetUpdateDirectory, _
                                                MyBase.ZipFileBaseName, _
                                                appName, _
                                                appComponentName, _
                                                installedVersion, _
                                                targetVersion, _
                                                "zip")
    End Function

    ''' <summary>
    ''' Resolves the component through the base class and nests its DownloadFolder under the update
    ''' directory. When that folder is empty or Nothing, the update directory itself is used.
    ''' Example: ApplicationPath C:\App, the default UpdateFolder and DownloadFolder Maps give
    ''' C:\App\CynoDor_Update\Maps. If GetComponentByName returns Nothing, reading DownloadFolder
    ''' throws.
    ''' </summary>
    Public Function GetDownloadDirectory(componentName As String) As String
        Dim component As ComponentConfig = MyBase.GetComponentByName(componentName)
        If String.IsNullOrEmpty(component.DownloadFolder) Then
            Return GetUpdateDirectory()
        Else
            Return Path.Combine(GetUpdateDirectory(), component.DownloadFolder)
        End If
    End Function
    Public Function GetExtractionDirectory() As String
        Return Path.Combine(GetUpdateDirectory(), ExtractionFolder)
    End Function

#End Region


End Class
