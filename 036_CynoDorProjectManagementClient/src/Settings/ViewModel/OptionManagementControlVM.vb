' Backs the options screen with bindable properties that read from and write to outside stores,
' keeping little state of its own. Message texts and flags live as metadata in the project data
' store, which is opened and disposed on each access. Rendering, folder, search, lock and logo
' options pass through to the ApplicationInfo singleton. The update interval and default action
' live in the info of a lazily built update worker and are saved to the database on every change,
' while e-mail settings go through the data store with the password encrypted on write.
Imports Xceed.Wpf.Toolkit
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.UpdateBaseLib.Model
Imports CynoDor.Project.Management.Client.Update.ViewModel
Imports CynoDor.Project.Management.Shared.Serializer
Imports CynoDor.Shared.Tools

Namespace Settings.ViewModel
Public Class OptionManagementControlVM
    Inherits ViewModelBase

#Region "Properties"

    Public Sub New()


    End Sub

    ''' <summary>
    ''' Holds only the last value read; the getter reloads it from the store on every access and the
    ''' setter does not update it.
    ''' </summary>
    Private _showprojectmessage As Boolean

    Public Property ShowProjectMessage As Boolean
        Get
            Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                ' CBool accepts Boolean text such as "True" or numeric text, so other stored
                ' content makes this getter throw.
                _showprojectmessage = CBool(bl.GetCynoDorMetaData(CynoDorMetaDataKey.ShowProjectMessage))
            End Using
            Return _showprojectmessage
        End Get
        Set(value As Boolean)
            Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                ' The change is committed with SaveChanges before the store is disposed, so the
                ' value is persisted before the notification makes bindings read it back.
                bl.SetCynoDorMetaData(CynoDorMetaDataKey.ShowProjectMessage, value, False)
                bl.SaveChanges()
            End Using
            RaisePropertyChanged(Function() ShowProjectMessage)
        End Set
    End Property

    Private _projectAllUserMessage As String

    ''' <summary>
    ''' Unlike the flags, the text is loaded once and kept in the field, so changes made to the
    ''' store elsewhere are not seen until a new view model is created.
    ''' </summary>
    Public Property ProjectAllUserMessage As String
        Get
            If _projectAllUserMessage Is Nothing Then
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    _projectAllUserMessage = bl.GetCynoDorMetaData(CynoDorMetaDataKey.ProjectAllUsersMessage)
                End Using
            End If
            Return _projectAllUserMessage
        End Get
        Set(value As String)
            ' Writes and saves only when the text differs from the held value, so repeated binding
            ' updates with the same text do not hit the database; the notification is raised
            ' either way.
            If _projectAllUserMessage <> value Then
                _projectAllUserMessage = value
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    bl.SetCynoDorMetaData(CynoDorMetaDataKey.ProjectAllUsersMessage, value, False)
                    bl.SaveChanges()
                End Using

            End If
            RaisePropertyChanged("ProjectAllUserMessage")
        End Set
    End Property


    Private _showcitymessage As Boolean

    ''' <summary>
    ''' Same read-on-every-get and save-on-set pattern as ShowProjectMessage, under the city message
    ''' key.
    ''' </summary>
    Public Property ShowCityMessage As Boolean
        Get
            Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                _showcitymessage = CBool(bl.GetCynoDorMetaData(CynoDorMetaDataKey.ShowCityMessage))
            End Using
            Return _showcitymessage
        End Get
        Set(value As Boolean)
            Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                bl.SetCynoDorMetaData(CynoDorMetaDataKey.ShowCityMessage, value, False)
                bl.SaveChanges()
            End Using
            RaisePropertyChanged(Function() ShowCityMessage)
        End Set
    End Property

    Private _cityAllUserMessage As String

    ''' <summary>
    ''' Held after the first read, like ProjectAllUserMessage, under the city key.
    ''' </summary>
    Public Property CityAllUserMessage As String
        Get
            If _cityAllUserMessage Is Nothing Then
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    _cityAllUserMessage = bl.GetCynoDorMetaData(CynoDorMetaDataKey.CityAllUsersMessage)
                End Using
            End If
            Return _cityAllUserMessage
        End Get
        Set(value As String)
            If _cityAllUserMessage <> value Then
                _cityAllUserMessage = value
                Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    bl.SetCynoDorMetaData(CynoDorMetaDataKey.CityAllUsersMessage, value, False)
                    bl.SaveChanges()
                End Using
            End If
            RaisePropertyChanged("CityAllUserMessage")
        End Set
    End Property

    ''' <summary>
    ''' These pass-through options keep no local state: each get and set goes to the ApplicationInfo
    ''' singleton, so a change made there by other code is seen on the next read but raises no
    ''' notification here.
    ''' </summary>
    Public Property MapUseEnhancedRendering As Boolean
        Get
            Return ApplicationInfo.GetInfo().UseEnhancedRendering
        End Get
        Set(value As Boolean)
            ApplicationInfo.GetInfo().UseEnhancedRendering = value
            RaisePropertyChanged("MapUseEnhancedRendering")
        End Set
    End Property

    Public Property UseGroupFolders As Boolean
        Get
            Return ApplicationInfo.GetInfo().UseGroupFolders
        End Get
        Set(value As Boolean)
            ApplicationInfo.GetInfo().UseGroupFolders = value
            RaisePropertyChanged("UseGroupFolders")
        End Set
    End Property

    ''' <summary>
    ''' Datenbanksuche nutzen
    ''' </summary>
    ''' <returns></returns>
    Public Property UseDbSearch As Boolean
        Get
            Return ApplicationInfo.GetInfo.UseDbSearch
        End Get
        Set(value As Boolean)
            ApplicationInfo.GetInfo.UseDbSearch = value
            RaisePropertyChanged("UseDbSearch")
        End Set
    End Property

    Public Property UseAuthSelection As Boolean
        Get
            Return ApplicationInfo.GetInfo().UseAuthSelection
        End Get
        Set(value As Boolean)
            ApplicationInfo.GetInfo().UseAuthSelection = value
            RaisePropertyChanged("UseAuthSelection")
        End Set
    End Property

    Public Property IsLocked As Boolean
        Get
            Return ApplicationInfo.GetInfo().IsLocked
        End Get
        Set(value As Boolean)
            ApplicationInfo.GetInfo().IsLocked = value
            RaisePropertyChanged("IsLocked")
            ' Also raises LockMessage, so bindings to the message refresh whenever the lock is
            ' toggled.
            RaisePropertyChanged("LockMessage")
        End Set
    End Property

    Public Property LockMessage As String
        Get
            Return ApplicationInfo.GetInfo().LockMessage
        End Get
        Set(value As String)
            ApplicationInfo.GetInfo().LockMessage = value
            RaisePropertyChanged("LockMessage")
        End Set
    End Property

    Public Property LogoPath As String
        Get
            Return ApplicationInfo.GetInfo().LogoPath
        End Get
        Set(value As String)
            ApplicationInfo.GetInfo().LogoPath = value
            RaisePropertyChanged("LogoPath")
        End Set
    End Property

    ''' <summary>
    ''' Auto checking counts as on when the stored interval is zero or more, and -1 means off.
    ''' Turning it off writes -1 and turning it on restores LastCheckInterval, e.g. stored 14, then
    ''' off gives -1, then on gives 14 again.
    ''' </summary>
    Public Property UpdateAutoCheck As Boolean
        Get
            Return CheckIntervallValue >= 0
        End Get
        Set(value As Boolean)
            If value Then
                CheckIntervallValue = LastCheckInterval
            Else
                CheckIntervallValue = -1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Intervall zum Checken von Updates
    ''' </summary>
    ''' <returns></returns>
    Private Property CheckIntervallValue As Integer
        Get
            ' The interval lives in the worker's ClientCynoDorInfo, so the first read builds the
            ' worker. The setter saves the whole service info to the database and notifies all
            ' four properties derived from this value.
            Return CType(Worker.Info, ClientCynoDorInfo).Info.Interval
        End Get
        Set(value As Integer)
            CType(Worker.Info, ClientCynoDorInfo).Info.Interval = value
            Worker.Info.SaveServiceInfoInDb()
            RaisePropertyChanged("UpdateAutoCheck")
            RaisePropertyChanged("UpdateCheckIntervall")
            RaisePropertyChanged("IntervallEditable")
            RaisePropertyChanged("IntervallNotEditable")
        End Set
    End Property

    ''' <summary>
    ''' Intervall zum Checken von Updates
    ''' </summary>
    ''' <returns></returns>
    Public Property UpdateCheckIntervall As String
        Get
            Return CheckIntervallValue.ToString()
        End Get
        Set(value As String)
            Dim i = -2

            ' Only non-negative integers are accepted: "30" sets both LastCheckInterval and the
            ' stored interval to 30, while "abc" or "-5" change nothing and raise no notification.
            If Integer.TryParse(value, i) AndAlso i >= 0 Then
                If Not i < 0 Then LastCheckInterval = i
                CheckIntervallValue = i
            End If
        End Set
    End Property

    Public ReadOnly Property IntervallEditable As Boolean
        Get
            Return CheckIntervallValue >= 0
        End Get
    End Property

    Public ReadOnly Property IntervallNotEditable As Boolean
        Get
            Return Not IntervallEditable
        End Get
    End Property

    ''' <summary>
    ''' The interval restored when auto checking is turned back on. It defaults to 7 and is replaced
    ''' by the stored interval when the worker is first built, if that interval is not negative.
    ''' </summary>
    Private _lastCheckInterval As Integer = 7
    Public Property LastCheckInterval As Integer
        Get
            Return _lastCheckInterval
        End Get
        Set(value As Integer)
            _lastCheckInterval = value
            RaisePropertyChanged("LastCheckInterval")
        End Set
    End Property

    Private Property UpdateDefaultAction As UpdateAction
        Get
            ' The default action is stored in the worker info and saved on every change. Both
            ' option properties are notified because they are two views of this one value.
            Return CType(Worker.Info, ClientCynoDorInfo).Info.DefaultAction
        End Get
        Set(value As UpdateAction)
            CType(Worker.Info, ClientCynoDorInfo).Info.DefaultAction = value
            Worker.Info.SaveServiceInfoInDb()
            RaisePropertyChanged("DownloadAndInstall")
            RaisePropertyChanged("DownloadOrInstall")
        End Set
    End Property

    Public Property DownloadAndInstall As Boolean
        Get
            Return UpdateDefaultAction = UpdateAction.DownloadAndInstall
        End Get
        Set(value As Boolean)
            ' A false value is ignored, so unchecking one option never overwrites the action; only
            ' checking an option writes it.
            If value Then UpdateDefaultAction = UpdateAction.DownloadAndInstall
        End Set
    End Property

    Public Property DownloadOrInstall As Boolean
        Get
            Return UpdateDefaultAction = UpdateAction.DownloadOrInstall
        End Get
        Set(value As Boolean)
            If value Then UpdateDefaultAction = UpdateAction.DownloadOrInstall
        End Set
    End Property

    Private _worker As CynoDorUpdateWorker

    Private ReadOnly Property Worker As CynoDorUpdateWorker
        Get
            ' Built once on first use with the configured update stage. It is then initialised
            ' with the application name, the customer ID, and the server and database from
            ' DbConfig, which CType requires to be a SqlServer.
            If IsNothing(_worker) Then
                _worker = New CynoDorUpdateWorker(ApplicationInfo.GetInfo().Config.UpdateStage)
                With CType(ApplicationInfo.GetInfo().DbConfig, SqlServer)
                    _worker.Init(False, ApplicationInfo.GetInfo().AppName, ApplicationInfo.GetInfo().Customer.ID, .Server, .Database)
                End With

                ' Seeds LastCheckInterval from the stored interval so that re-enabling auto
                ' checking restores it; a negative stored interval keeps the default of 7.
                If Not _worker.Info.Info.Interval < 0 Then
                    LastCheckInterval = _worker.Info.Info.Interval
                End If

            End If

            Return _worker
        End Get
    End Property

#End Region




#Region "E-Mail Property"

    ''' <summary>
    ''' The e-mail properties use the data store held by ApplicationInfo directly, with no Using
    ''' block or SaveChanges. They pass True as the last argument where the message properties pass
    ''' False.
    ''' </summary>
    Public Property EMailServer As String
        Get
            Return ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.EMailServer)
        End Get
        Set(value As String)
            ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.EMailServer, value, True)
            RaisePropertyChanged(Function() EMailServer)
        End Set
    End Property

    Public Property EMailUseSsl As Boolean
        Get
            Return ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.EmailUseSSL).ToBool()
        End Get
        Set(value As Boolean)
            ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.EmailUseSSL, value, True)
            RaisePropertyChanged(Function() EMailUseSsl)
        End Set
    End Property

    Public Property EMailUser As String
        Get
            Return ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.EMailUser)
        End Get
        Set(value As String)
            ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.EMailUser, value, True)
            RaisePropertyChanged(Function() EMailUser)
        End Set
    End Property

    Public Property EMailPassword As String
        Get
            ' The store keeps only the encrypted form: the getter decrypts with DecryptDbms and
            ' the setter encrypts with EncryptDbms before writing, so the two must stay paired.
            Return Security.DecryptDbms(ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.EmailPassword))
        End Get
        Set(value As String)
            ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.EmailPassword, Security.EncryptDbms(value), True)
            RaisePropertyChanged(Function() EMailPassword)
        End Set
    End Property

    Public Property EMailFrom As String
        Get
            Return ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.EmailFrom)
        End Get
        Set(value As String)
            ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.EmailFrom, value, True)
            RaisePropertyChanged(Function() EMailFrom)
        End Set
    End Property


#End Region
End Class
End Namespace
