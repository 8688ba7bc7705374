Option Strict On
Namespace Update.Model
  Public Class ComponentConfig
    Public Property AppName As String
    Public Property Name As String
    Public Property Folder As String
    ''' <summary>
    ''' A String-evaluating ComponentConfig.
    ''' Using "#APPINFO#" for GetVersion per Application Info,
    ''' using "#DBKEY#" for GetVersion per DbInit-key and using "#ASSEMBLY#" for GetVersion of Assembly
    ''' </summary>
    Public Property VersionSource As String
    Public Property DownloadFolder As String
    Public Property NotInstallingMessage As String
    Public Property HyperlinkUrl As String
    Public Property HyperlinkDescription As String
    Public Property IsClientSpecific As Boolean
    Public Property Title As String
    Public Property IconSource As String

    ''' <summary>
    ''' The prefix used to build the key under which this version is stored in the Db
    ''' </summary>
    Public Property DbVersionPrefix As String

    Public Property UseNoMetaInfo As Boolean

    Public Property UseNoFileFolder As Boolean

    ''' <summary>
    ''' Installation is allowed only when NotInstallingMessage is Nothing or empty. Any text in the
    ''' message blocks it.
    ''' </summary>
    Public ReadOnly Property IsInstallable() As Boolean
      Get
        Return String.IsNullOrEmpty(NotInstallingMessage)
      End Get
    End Property
    ''' <summary>
    ''' Example: prefix "DBUpdate" and version "8.0" give "DBUpdate 8.0".
    ''' GetComponentByDbVersionPrefix matches keys of this form back to their component.
    ''' </summary>
    Public Function GetDbVersionKey(version As String) As String
      Return DbVersionPrefix + " " + version
    End Function
  End Class

End Namespace
