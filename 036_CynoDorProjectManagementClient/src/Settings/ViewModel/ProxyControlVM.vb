Imports System.Linq.Expressions
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData

Namespace Settings.ViewModel
Public Class ProxyControlVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Nothing means "not yet loaded"; the getter then reads the stored value once.
    ''' </summary>
    Private _proxyHost As String

    Public Property ProxyHost As String
        Get
            If _proxyHost Is Nothing Then
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    _proxyHost = bl.GetCynoDorMetaData(CynoDorMetaDataKey.ProxyHost)
                End Using
            End If
            Return _proxyHost
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so setting "" before the value
            ' is loaded saves nothing; change notice is raised either way.
            If Me._proxyHost <> value Then
                _proxyHost = value
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    ' Save happens before RefreshProxy, and both run inside the same Using block,
                    ' whose store object is disposed afterwards.
                    bl.SetCynoDorMetaData(CynoDorMetaDataKey.ProxyHost, value, False)
                    bl.SaveChanges()
                    RefreshProxy()
                End Using
            End If
            RaisePropertyChanged(Function() ProxyHost)
        End Set
    End Property

    Private _proxyPort As Integer

    Public Property ProxyPort As Integer
        Get
            ' 0 means "not loaded", so a stored port of 0 is read again on every access; a stored
            ' value that is not numeric makes CInt throw.
            If _proxyPort = 0 Then
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    _proxyPort = CInt(bl.GetCynoDorMetaData(CynoDorMetaDataKey.ProxyPort))
                End Using
            End If
            Return _proxyPort
        End Get
        Set(value As Integer)
            If _proxyPort <> value Then
                _proxyPort = value
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    bl.SetCynoDorMetaData(CynoDorMetaDataKey.ProxyPort, CStr(value), False)
                    bl.SaveChanges()
                    RefreshProxy()
                End Using
            End If
            RaisePropertyChanged(Function() ProxyPort)
        End Set
    End Property

    Private _proxyUserPasswordAuthentication As Boolean

    Public Property ProxyUserPasswordAuthentication As Boolean
        Get
            Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                ' Not cached: read on every get; TryParse sets the field to False when the stored
                ' text is missing or not "True"/"False".
                Boolean.TryParse(bl.GetCynoDorMetaData(CynoDorMetaDataKey.ProxyUserPasswordAuthentication), _proxyUserPasswordAuthentication)
            End Using
            Return _proxyUserPasswordAuthentication
        End Get

        Set(value As Boolean)
            ' Unlike the string properties, this is saved and the proxy refreshed on every set,
            ' even when the value is unchanged.
            _proxyUserPasswordAuthentication = value
            Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                bl.SetCynoDorMetaData(CynoDorMetaDataKey.ProxyUserPasswordAuthentication, value.ToString, False)
                bl.SaveChanges()
                RefreshProxy()
            End Using
            RaisePropertyChanged(Function() ProxyUserPasswordAuthentication)
        End Set
    End Property

    Private _proxyBypassProxyOnLocal As Boolean
    Public Property ProxyBypassProxyOnLocal As Boolean
        Get
            Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                Boolean.TryParse(bl.GetCynoDorMetaData(CynoDorMetaDataKey.ProxyBypassProxyOnLocal), _proxyBypassProxyOnLocal)
            End Using
            Return _proxyBypassProxyOnLocal
        End Get
        Set(value As Boolean)
            ' Same pattern: value.ToString writes "True"/"False", which TryParse in the getter
            ' reads back.
            _proxyBypassProxyOnLocal = value
            Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                bl.SetCynoDorMetaData(CynoDorMetaDataKey.ProxyBypassProxyOnLocal, value.ToString, False)
                bl.SaveChanges()
                RefreshProxy()
            End Using
            RaisePropertyChanged(Function() ProxyBypassProxyOnLocal)
        End Set
    End Property

    Private _proxyUser As String

    Public Property ProxyUser As String
        Get
            ' Loaded once, like ProxyHost; later reads come from the field.
            If _proxyUser Is Nothing Then
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    _proxyUser = bl.GetCynoDorMetaData(CynoDorMetaDataKey.ProxyUser)
                End Using
            End If
            Return _proxyUser
        End Get
        Set(value As String)
            If Me._proxyUser <> value Then
                _proxyUser = value
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    bl.SetCynoDorMetaData(CynoDorMetaDataKey.ProxyUser, value, False)
                    bl.SaveChanges()
                    RefreshProxy()
                End Using
            End If
            RaisePropertyChanged(Function() ProxyUser)
        End Set
    End Property

    ''' <summary>
    ''' Holds the encrypted form: it is decrypted on every read and compared in encrypted form on
    ''' write.
    ''' </summary>
    Private _proxyPassword As String

    Public Property ProxyPassword As String
        Get
            If _proxyPassword Is Nothing Then
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    _proxyPassword = bl.GetCynoDorMetaData(CynoDorMetaDataKey.ProxyPassword)
                End Using
            End If
            Return Helper.DecryptPassword(_proxyPassword)
        End Get
        Set(value As String)
            ' Detecting a change relies on EncryptPassword giving the same output for the same
            ' input; this setter raises no change notice itself.
            If Me._proxyPassword <> Helper.EncryptPassword(value) Then
                _proxyPassword = Helper.EncryptPassword(value)
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    bl.SetCynoDorMetaData(CynoDorMetaDataKey.ProxyPassword, _proxyPassword, False)
                    bl.SaveChanges()
                    RefreshProxy()
                End Using
            End If
        End Set
    End Property

    ''' <summary>
    ''' Binding surface for the password box: reads always return the fixed mask, and a write
    ''' forwards the typed text to ProxyPassword for encryption and storage.
    ''' </summary>
    Public Property ProxyPasswordText As String
        Get
            Return "*****"
        End Get
        Set(value As String)
            ProxyPassword = value
            RaisePropertyChanged(Function() ProxyPasswordText)
        End Set
    End Property

    ''' <summary>
    ''' Called after every saved proxy change, so the shared info's default proxy is reset right
    ''' after the store is written.
    ''' </summary>
    Private Sub RefreshProxy()
        ApplicationInfo.GetInfo().SetDefaultWebProxy()
    End Sub
End Class
End Namespace
