' Holds the settings for building and reading update packages: folder names, the zip base name,
' the file-name format, the icon path and the list of components. Deserialize loads them from the
' XML file at the shared ConfigFile path. If no file is there, it reads the shared ConfigBytes. If
' neither exists, it uses a caller-supplied factory or the built-in defaults. ConfigBase calls it
' from its constructor, so both shared members must be set before any ConfigBase-derived object is
' created.
Imports CynoDor.Contracts.Update.Model
Imports System.IO
Imports System.Xml.Serialization
Imports System.Collections.ObjectModel
Imports System.Xml.Schema

Namespace Update.Config
    Public Class CommonConfig
        ''' <summary>
        ''' Shared path read by the ConfigBase constructor. A later change does not affect instances
        ''' that were already built.
        ''' </summary>
        Public Shared Property ConfigFile As String
        ''' <summary>
        ''' In-memory XML, used only when no file exists at the given path.
        ''' </summary>
        Public Shared Property ConfigBytes As Byte()

        ''' <summary>
        ''' The precedence is: existing file, then ConfigBytes, then getdefaultConfig, then
        ''' GetDefaultCommonConfig. The file wins even when bytes are also set.
        ''' </summary>
        Public Shared Function Deserialize(configFile As String, Optional getdefaultConfig As Func(Of CommonConfig) = Nothing) As CommonConfig
            ' File.Exists returns False rather than throwing for Nothing or an invalid path, so an
            ' unset ConfigFile falls through to the byte source.
            If File.Exists(configFile) Then
                Using stream = New FileStream(configFile, FileMode.Open, FileAccess.Read)
                    ' A new serializer is built on each call. Malformed XML makes Deserialize
                    ' throw, with no fallback to the defaults.
                    Dim Serializer As New XmlSerializer(GetType(CommonConfig))
                    ' Returning inside Using still disposes the file stream before the caller gets
                    ' the object.
                    Return CType(Serializer.Deserialize(stream), CommonConfig)
                End Using
            ElseIf ConfigBytes IsNot Nothing Then
                Dim stream = New MemoryStream(ConfigBytes)
                Dim Serializer As New XmlSerializer(GetType(CommonConfig))
                Return CType(Serializer.Deserialize(stream), CommonConfig)
            End If
            ' A supplied factory, such as the ConfigBase override, replaces the built-in defaults
            ' completely.
            Return If(getdefaultConfig Is Nothing, GetDefaultCommonConfig(), getdefaultConfig())
        End Function

        Protected Shared Function GetDefaultCommonConfig() As CommonConfig
            ' The default QualifiedFileName takes the name, installed version, target version and
            ' extension. For example, "UpdateProject", "1.0", "2.0" and "zip" give
            ' "UpdateProject_1.0To2.0.zip". The default list holds five components. Two are named
            ' "Customer", so a lookup by name finds the AppName "Project" one first. The Customer
            ' entries carry a NotInstallingMessage, so ComponentConfig.IsInstallable is False for
            ' them. The last entry reads its version from "#ASSEMBLY#" and sets both UseNo flags.
            Dim common As New CommonConfig With {.UpdateFilesFolder = "Files",
                                                .ZipFileBaseName = "Update",
                                                .UpdateMetaInfoFolder = "MetaInfo",
                                                .QualifiedFileName = "{0}_{1}To{2}.{3}",
                                                .IconPath = "/CynoDor.Management;component/Images",
                                                .Components = New ObservableCollection(Of ComponentConfig) From {
                                                    New ComponentConfig() With {
                                                        .AppName = "Project",
                                                        .Name = "Project 64",
                                                        .Folder = "",
                                                        .NotInstallingMessage = "",
                                                        .HyperlinkUrl = "https://help.vendor.example/gethelp/project/800/de/100",
                                                        .HyperlinkDescription = "Was ist neu?",
                                                        .DownloadFolder = "",
                                                        .IsClientSpecific = False,
                                                        .Title = "CynoDor",
                                                        .VersionSource = "#APPINFO#",
                                                        .IconSource = "CynoDor_16x16",
                                                        .DbVersionPrefix = "DBUpdate",
                                                        .UseNoFileFolder = False,
                                                        .UseNoMetaInfo = False
                                                    },
                                                    New ComponentConfig() With {
                                                        .AppName = "Project",
                                                        .Name = "Customer",
                                                        .Folder = "Kunden",
                                                        .NotInstallingMessage = "Kundenspezifische Updates müssen manuell installiert werden",
                                                        .HyperlinkUrl = "",
                                                        .HyperlinkDescription = "",
                                                        .DownloadFolder = "Download",
                                                        .IsClientSpecific = True,
                                                        .Title = "Sonstige Updates",
                                                        .VersionSource = "#DBKEY#CustUpdate",
                                                        .IconSource = "compression.gif",
                                                        .DbVersionPrefix = "CustUpdate",
                                                        .UseNoFileFolder = False,
                                                        .UseNoMetaInfo = False
                                                    },
                                                    New ComponentConfig() With {
                                                        .AppName = "CynoDor",
                                                        .Name = "Project",
                                                        .Folder = "",
                                                        .NotInstallingMessage = "",
                                                        .HyperlinkUrl = "http://www.vendor.example/Help/780/Project/index.html?help_7.htm",
                                                        .HyperlinkDescription = "Was ist neu?",
                                                        .DownloadFolder = "",
                                                        .IsClientSpecific = False,
                                                        .Title = "CynoDor",
                                                        .VersionSource = "#APPINFO#",
                                                        .IconSource = "CynoDor_LOGO",
                                                        .DbVersionPrefix = "DBUpdate",
                                                        .UseNoFileFolder = False,
                                                        .UseNoMetaInfo = False
                                                    },
                                                    New ComponentConfig() With {
                                                        .AppName = "CynoDor",
                                                        .Name = "Customer",
                                                        .Folder = "Kunden",
                                                        .NotInstallingMessage = "Kundenspezifische Updates müssen manuell installiert werden",
                                                        .HyperlinkUrl = "",
                                                        .HyperlinkDescription = "",
                                                        .DownloadFolder = "Download",
                                                        .IsClientSpecific = True,
                                                        .Title = "Sonstige Updates",
                                                        .VersionSource = "#DBKEY#CustUpdate",
                                                        .IconSource = "compression.gif",
                                                        .DbVersionPrefix = "CustUpdate",
                                                        .UseNoFileFolder = False,
                                                        .UseNoMetaInfo = False
                                                    },
                                                    New ComponentConfig() With {
                                                        .AppName = "RibbonSdk",
                                                        .Name = "RibbonSdk",
                                                        .Folder = "",
                                                        .NotInstallingMessage = "",
                                                        .HyperlinkUrl = "",
                                                        .HyperlinkDescription = "",
                                                        .DownloadFolder = "",
                                                        .IsClientSpecific = False,
                                                        .Title = "",
                                                        .VersionSource = "#ASSEMBLY#",
                                                        .IconSource = "",
                                                        .DbVersionPrefix = "",
                                                         .UseNoFileFolder = True,
                                                         .UseNoMetaInfo = True
                                                    }
                                                }
                                                }
            ' The object is built fresh on each call, so callers may change it without affecting
            ' later defaults.
            Return common
        End Function

        ''' <summary>
        ''' These public read/write properties are written by XmlSerializer as child elements named
        ''' like the properties.
        ''' </summary>
        Public Property UpdateFilesFolder As String
        Public Property UpdateMetaInfoFolder As String
        Public Property ZipFileBaseName As String
        Public Property QualifiedFileName As String
        Public Property IconPath As String

        ''' <summary>
        ''' Each list entry is written as a Component element inside a Components element.
        ''' </summary>
        <XmlArrayItem("Component")>
        Public Property Components As ObservableCollection(Of ComponentConfig)

        Public Function GetComponentByName(name As String) As ComponentConfig
            ' Returns Nothing when no name matches. With duplicate names, the first entry in list
            ' order wins. LINQ throws ArgumentNullException if Components is Nothing.
            Return Components.FirstOrDefault(Function(c) c.Name = name)
        End Function
    End Class
End Namespace
