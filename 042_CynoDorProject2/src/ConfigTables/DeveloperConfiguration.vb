' Builds and caches the list of application configurations for the groups passed to the
' constructor, and answers lookups against that list. On first access, each group is checked with
' GetConfigfileName for the current user. Only groups with a non-empty file name are kept, and
' only when that file exists under the application path; each such file is loaded as a Gcf.
' GetAppConfig and GetAppConfigList search only entries whose Gcf is a developer config.
Imports CynoDor.Project
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData

Namespace ConfigTables
Public Class DeveloperConfiguration

    ''' <summary>
    ''' Set once in the constructor and read only when AppConfigList is first built.
    ''' </summary>
    Private ReadOnly Property Groups As List(Of ManagementData.Group)

    Public Sub New(ByVal groups As List(Of ManagementData.Group))
        Me.Groups = groups
    End Sub

    Private ReadOnly Property User As User
        Get
            ' Read from AppInfo on every access, so each GetConfigfileName call uses whoever is
            ' the current user at that moment.
            Return AppInfo.User
        End Get
    End Property

#Region "App Configurations"

    Public Class Appconfig
        Public Property Group As ManagementData.Group
        Public Property GroupName As String
        Public Property ApplicationName As String
        Public Property ConfigFileName As String
        Public Property Gcf As Gcf
    End Class

    ''' <summary>
    ''' Stays Nothing until AppConfigList is first read, then is reused as is; later changes to
    ''' Groups or to files on disk are not picked up.
    ''' </summary>
    Private _appConfigList As List(Of Appconfig)

    Public ReadOnly Property AppConfigList As List(Of Appconfig)
        Get
            If ObjectExtensions.IsNull(_appConfigList) Then
                _appConfigList = New List(Of Appconfig)

                ' GetConfigfileName runs twice per kept group, once in this filter and again
                ' below, so both calls must give the same name.
                For Each g In Groups.
                    Where(Function(grp) GetConfigfileName(grp, User).IsNotEmpty).
                    Select(Function(grp) grp)

                    Dim configFileName = GetConfigfileName(g, User)
                    Dim path = IO.Path.Combine(Globals.Info.AppPath, configFileName)

                    ' A group whose config file is missing is skipped without error, so the list
                    ' can be shorter than the number of groups with a file name.
                    If IO.File.Exists(path) Then
                        Dim config As Gcf = New CynoDor.Project.Management.Shared.Gcf(path)
                        Dim app = config.ApplicationName

                        _appConfigList.Add(New Appconfig() With {.Group = g,
                                                                 .GroupName = g.DisplayName,
                                                                 .ApplicationName = app,
                                                                 .ConfigFileName = configFileName,
                                                                 .Gcf = config})
                    End If
                Next
            End If

            Return _appConfigList
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for a null group or when no developer config has the same GroupID; otherwise
    ''' it returns the first match in list order.
    ''' </summary>
    Public Function GetAppConfig(ByVal group As ManagementData.Group) As Appconfig
        If ObjectExtensions.IsNull(group) Then Return Nothing

        Return AppConfigList.
            FirstOrDefault(Function(g) g.Gcf.IsDeveloperConfig AndAlso
                                       g.Group.GroupID = group.GroupID)
    End Function

    Public Function GetAppConfigList(ByVal tableName As String) As List(Of Appconfig)
        ' An empty table name gives Nothing rather than an empty list, so callers must check for
        ' both.
        If tableName.IsEmpty Then Return Nothing

        Return AppConfigList.Where(Function(g) g.Gcf.IsDeveloperConfig AndAlso
                                               g.Gcf.GetDialogTables.Any(Function(t) t.IsEqual(tableName, True))).ToList()
    End Function

#End Region

End Class
End Namespace
