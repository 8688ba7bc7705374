' View model for one row of an update list, built in one of three shapes: a plain message, an
' offered update, or a historicised entry for an installed component. FileState and
' IsProgressVisible drive the derived visibility and caption properties, so their setters raise
' change notifications for those dependents. The view model does not run commands itself;
' DoCommand, its can-execute check and the ManuallyInstalled setter raise events carrying
' Filename, and a subscriber does the work and answers the can-execute query. Key returns
' Filename, so the value passed as filename, key or installation date identifies the item in its
' keyed collection.
Imports CynoDor.SharedUI.Tools
Imports CynoDor.UpdateBaseLib.UpdateService
Imports CynoDor.SharedUI.Commands
Imports CynoDor.Contracts.Update
Imports CynoDor.Shared.Model
Imports CynoDor.Contracts.Update.Model
Imports CynoDor.SharedUI.ViewModel


Namespace ViewModel

  Public Class UpdateInfoModel
    Inherits CynoDor.SharedUI.ViewModel.ViewModelBase
    Implements Contracts.Collections.IKeyObservableCollectionItem(Of String)

#Region "Events"
    Public Event DoHistoricise(currentFilename As String)
    Public Event DoDoCommand(currentFilename As String)
    ''' <summary>
    ''' The handler sets canexecute through ByRef; with no subscriber it stays False.
    ''' </summary>
    Public Event DoCanExecuteCommand(currentFilename As String, ByRef canexecute As Boolean)
#End Region

#Region "Members"

    Protected _AppName, _ComponentName As String

    ''' <summary>
    ''' Informations about the update
    ''' </summary>
    Private _NewestVersion As VersionNumber2

    Private _ZipFileSize As String

    ''' <summary>
    ''' Name of the file for download on NetworkShare
    ''' </summary>
    Private _Filename As String

    ''' <summary>
    ''' Description in Title for display
    ''' </summary>
    Protected _Title As String

    Private _FileState As UpdateFileStates = UpdateFileStates.None

    ''' <summary>
    ''' Used if file is downloaded
    ''' </summary>
    Private _FullFilename As String

    ''' <summary>
    ''' Additional information that describes the changes
    ''' </summary>
    Protected _UpdateMessage As String

    Private _IsUsedAsMessage As Boolean = False

    Protected _IsUpdateMessageDisplayed As Boolean = False

    Private _ProgressValue As Integer

    ''' <summary>
    ''' Starts True, but every constructor sets IsProgressVisible to False, which also hides nothing
    ''' until FileState is set.
    ''' </summary>
    Private _IsProgressVisible As Boolean = True

    Private ReadOnly _ManuallyInstalled As Boolean = False

    Private _CommandMode As DoCommandMode

    Private _Stage As UpdateStage
    Protected _WhatsNewFiles As List(Of CynoDorHyperlink)

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor is used to display a generic Update information
    ''' </summary>
    ''' <param name="message">Message to display</param>
    ''' <param name="key">Not null string that supports changes</param>
    Public Sub New(ByVal message As String, key As String)
      ' Message items have no version, app or component name, so ToString returns only Title and
      ' IconSourcePath falls back to the blank icon.
      _Title = message
      _Filename = key
      _IsUsedAsMessage = True
      ' Goes through the property so the IsDoCommandVisible notification is raised too.
      IsProgressVisible = False
    End Sub

    Public Sub New(appName As String, componentName As String, ByVal newestVersion As VersionNumber2, ByVal filesize As String, updateMessage As String, ByVal title As String, ByVal filename As String)

      ' Only newestVersion and appName are checked; componentName, filesize and the other texts
      ' may be Nothing.
      If newestVersion Is Nothing Then
        Throw New ArgumentException("newestVersion can't be nothing.")
      End If

      If String.IsNullOrEmpty(appName) Then
        Throw New ArgumentException("appName can't be nothing OR EMPTY.")
      End If

      _AppName = appName
      _ComponentName = componentName
      _NewestVersion = newestVersion
      _ZipFileSize = filesize
      _Title = title
      _Filename = filename
      _UpdateMessage = updateMessage
      _IsUsedAsMessage = False
      IsProgressVisible = False
    End Sub

    ''' <summary>
    ''' Constructor is used to display an Update information
    ''' </summary>
    Public Sub New(ByVal info As UpdateInfo)
      ' Reads the other instance's fields directly and relies on the chained constructor for the
      ' appName and newestVersion checks.
      Me.New(info._AppName, info._ComponentName, info._NewestVersion, info._ZipFileSize, info._UpdateMessage, info._Title, info._Filename)

      If IsNothing(info._WhatsNewFiles) Then
        _WhatsNewFiles = New List(Of CynoDorHyperlink)
      Else
        ' The list is copied, so later adds or removes on either instance do not affect the other;
        ' the hyperlink objects themselves are shared.
        _WhatsNewFiles = New List(Of CynoDorHyperlink)(info._WhatsNewFiles)
      End If

      ' Goes through the property setter so the dependent visibility properties raise change
      ' notifications.
      FileState = UpdateFileStates.None

    End Sub

    ''' <summary>
    ''' This constructor is used to add last installed versions of not manually installed components to the update info view model
    ''' </summary>
    ''' <param name="componentName">Name of the component</param>
    ''' <param name="installationDate">datetime as string</param>
    ''' <param name="newestVersion">newest version number of the component (AppVersion.xml or from the setup file)</param>
    ''' <param name="title">shorten version of the component name</param>
    Public Sub New(componentName As String, installationDate As String, newestVersion As VersionNumber2, title As String)
      _ComponentName = componentName
      _Title = title
      _IsUsedAsMessage = False
      ' Filename, and so Key, holds the installation date text for historicised entries.
      _Filename = installationDate
      _NewestVersion = newestVersion
      IsProgressVisible = False
      ' Historicised hides the command, the update message and the link box, and shows the date.
      FileState = UpdateFileStates.Historicised
    End Sub

#End Region

#Region "Properties"

    Public Property NewestVersion() As VersionNumber2
      Get
        Return _NewestVersion
      End Get
      Set(ByVal value As VersionNumber2)
        _NewestVersion = value
      End Set
    End Property

    Public ReadOnly Property AppName As String
      Get
        Return _AppName
      End Get
    End Property

    Public ReadOnly Property ComponentName As String
      Get
        Return _ComponentName
      End Get
    End Property

    ''' <summary>
    ''' Whatsnew files which represent the content that is changed
    ''' </summary>
    Public ReadOnly Property Hyperlinks As List(Of CynoDorHyperlink)
      Get
        ' Unlike Links, this creates the list on first read, so reading Hyperlinks first makes
        ' Links return an empty collection instead of Nothing.
        If _WhatsNewFiles Is Nothing Then
          _WhatsNewFiles = New List(Of CynoDorHyperlink)
        End If

        Return _WhatsNewFiles

      End Get
    End Property

    ''' <summary>
    ''' Size of the update file as it is offered at the network share
    ''' </summary>
    Public ReadOnly Property ZipFileSize() As String
      Get
        Return _ZipFileSize
      End Get
    End Property

    Public Property Filename() As String
      Get
        Return _Filename
      End Get
      Set(ByVal value As String)
        _Filename = value
      End Set
    End Property

    Public ReadOnly Property Title() As String
      Get
        Return _Title
      End Get
    End Property

    Public ReadOnly Property LongName As String
      Get
        ' For example, Title "Editor", ShortDisplay "2.1" and ZipFileSize "12 MB" give "Editor
        ' V2.1 (12 MB)".
        Return Title + " V" + NewestVersion.ShortDisplay + " (" + ZipFileSize + ")"
      End Get
    End Property

    Public ReadOnly Property Links As CynoDorHyperLinkModelCollection
      Get
        If IsNothing(_WhatsNewFiles) Then
          Return Nothing
        End If

        ' A new wrapper collection is built on every read, so changes made to it do not reach
        ' _WhatsNewFiles.
        Dim collection As New CynoDorHyperLinkModelCollection()
        For Each link As CynoDorHyperlink In _WhatsNewFiles
          collection.Add(New CynoDorHyperLinkModel(link))
        Next

        Return collection

      End Get
    End Property


    Public Property FileState() As UpdateFileStates
      Get
        Return _FileState
      End Get
      Set(ByVal value As UpdateFileStates)
        ' Any new property that depends on FileState must be added to the notifications below, or
        ' bound views will not refresh.
        _FileState = value
        RaisePropertyChanged("FileState")
        RaisePropertyChanged("IsDoCommandVisible")
        RaisePropertyChanged("DoCommandDescription")
        RaisePropertyChanged("IsDoHistoricizeVisible")
        RaisePropertyChanged("IsHistoricizingDateVisible")
        RaisePropertyChanged("IsLinkBoxVisible")
        RaisePropertyChanged("HasUpdateMessage")
      End Set
    End Property

    Public Property FullFilename() As String
      Get
        Return _FullFilename
      End Get
      Set(ByVal value As String)
        _FullFilename = value
      End Set
    End Property

    Public Property UpdateMessage As String
      Get
        ' Empty text is returned as Nothing, so callers see only Nothing or non-empty text.
        If String.IsNullOrEmpty(_UpdateMessage) Then
          Return Nothing
        Else
          Return _UpdateMessage
        End If

      End Get
      Set(ByVal value As String)
        _UpdateMessage = value
      End Set
    End Property

    Public ReadOnly Property IsUsedAsMessage As Boolean
      Get
        Return _IsUsedAsMessage
      End Get
    End Property

    Public ReadOnly Property HasUpdateMessage As Boolean
      Get
        ' Historicised entries never report a message, even when _UpdateMessage is set.
        Return (Not String.IsNullOrEmpty(UpdateMessage)) AndAlso (Not FileState = UpdateFileStates.Historicised)
      End Get
    End Property

    Public Property IsUpdateMessageDisplayed As Boolean
      Get
        Return _IsUpdateMessageDisplayed
      End Get
      Set(value As Boolean)
        _IsUpdateMessageDisplayed = value
        RaisePropertyChanged("IsUpdateMessageDisplayed")
      End Set
    End Property

    Public ReadOnly Property IconSourcePath As String
      Get
        If String.IsNullOrEmpty(ComponentName) Then
          ' Items without a component name, such as plain messages, fall back to the blank icon.
          Return Config.Client.IconPath + "/blank.png"
        Else
          Return Config.Client.GetIconSourcePath(ComponentName)
        End If
      End Get
    End Property

    Public ReadOnly Property IsHistoricizingDateVisible As Boolean
      Get
        Return (FileState = UpdateFileStates.Historicised)
      End Get
    End Property

    Public ReadOnly Property IsLinkBoxVisible As Boolean
      Get
        Return Not IsHistoricizingDateVisible
      End Get
    End Property

    Public ReadOnly Property DoCommandDescription As String
      Get
        ' Message items get no caption and never reach the component config lookup below.
        If IsUsedAsMessage Then
          Return String.Empty
        End If

        Dim compConfig As Contracts.Update.Model.ComponentConfig = Config.Client.GetComponentByName(ComponentName)

        Select Case FileState
          Case UpdateFileStates.None
            ' Example: FileState None, an installable component and CommandMode
            ' DownloadAndSilentInstall give "Installieren" (install); any other mode gives
            ' "Herunterladen" (download).
            If compConfig.IsInstallable Then
              If CommandMode = DoCommandMode.DownloadAndSilentInstall Then
                Return "Installieren"
              Else
                Return "Herunterladen"
              End If
            Else
              Return String.Empty
            End If
          Case UpdateFileStates.FullFileIsAvailable
            ' Once the full file is present, installable components show "Installieren" and others
            ' show "Öffnen" (open).
            If compConfig.IsInstallable Then
              Return "Installieren"
            Else
              Return "Öffnen"
            End If

          Case UpdateFileStates.Historicised
            Return String.Empty
          Case Else
            Return String.Empty
        End Select

      End Get
    End Property

    Public ReadOnly Property IsDoCommandVisible As Boolean
      Get
        ' The command stays hidden while progress is visible, so a running download cannot be
        ' started again from this row.
        If IsUsedAsMessage OrElse IsProgressVisible Then Return False

        If FileState = UpdateFileStates.FullFileIsAvailable Then
          Return True
        ElseIf (FileState = UpdateFileStates.None) Then
          ' Before download, the button appears only for the component that Config.Client reports
          ' as the application's own component.
          Return (ComponentName = Config.Client.GetAppComponentName())
        Else
          Return False
        End If

      End Get
    End Property

    Public Property DownloadProgressValue As Integer
      Get
        Return _ProgressValue
      End Get
      Set(value As Integer)
        _ProgressValue = value
        RaisePropertyChanged("DownloadProgressValue")
      End Set
    End Property

    Public Property IsProgressVisible As Boolean
      Get
        Return _IsProgressVisible
      End Get
      Set(value As Boolean)
        _IsProgressVisible = value
        RaisePropertyChanged("IsProgressVisible")
        RaisePropertyChanged("IsDoCommandVisible")
      End Set
    End Property

    Public Property ManuallyInstalled As Boolean
      Get
        Return _ManuallyInstalled
      End Get
      Set(value As Boolean)
        ' Setting True raises DoHistoricise with the Filename, and the subscriber does the
        ' historicising; setting False does nothing.
        If value Then
          RaiseEvent DoHistoricise(Filename)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Retrieve the visibility property of the
    ''' historicize button displayd in the UpdateView
    ''' </summary>
    Public ReadOnly Property IsDoHistoricizeVisible As Boolean
      Get
        If String.IsNullOrEmpty(ComponentName) Then
          Return False
        End If

        Dim compConfig As Contracts.Update.Model.ComponentConfig = Config.Client.GetComponentByName(ComponentName)

        ' Only non-installable components whose full file is available can be historicised.
        Return (Not compConfig.IsInstallable) AndAlso (FileState = UpdateFileStates.FullFileIsAvailable)
      End Get
    End Property

    Public ReadOnly Property Key As String Implements Contracts.Collections.IKeyObservableCollectionItem(Of String).Key
      Get
        Return _Filename
      End Get
    End Property

    Public Property CommandMode As DoCommandMode
      Get
        Return _CommandMode
      End Get
      Set(value As DoCommandMode)
        _CommandMode = value
        ' The caption for FileState None depends on CommandMode, so its notification is raised
        ' here.
        RaisePropertyChanged("DoCommandDescription")
      End Set
    End Property

    Public Property Stage As UpdateStage
      Get
        Return _Stage
      End Get
      Set(value As UpdateStage)
        ' No change notification is raised, so bound views do not refresh when Stage changes.
        _Stage = value
      End Set
    End Property

    Public ReadOnly Property DbKeyUpdateMessage As String
      Get
        Return ComponentName + "#" + NewestVersion.FullDisplay
      End Get
    End Property

#End Region

#Region "RelayCommands"

#Region "DoCommand"
    Private _DoCommand As RelayCommand(Of String)
    Public ReadOnly Property DoCommand As RelayCommand(Of String)
      Get
        ' Created once on first read and then reused, so bindings keep the same command instance.
        If _DoCommand Is Nothing Then
          _DoCommand = New RelayCommand(Of String)(Sub(filename) ExecuteDoCommand(filename), Function(filename) As Boolean
                                                                                              Return CanExecuteDoCommand(filename)
                                                                                            End Function)
        End If
        Return _DoCommand
      End Get
    End Property

    Private Sub ExecuteDoCommand(currentFilename As String)
      ' The command parameter is not used; the item's own Filename is sent instead.
      RaiseEvent DoDoCommand(Filename)
    End Sub

    Private Function CanExecuteDoCommand(currentFilename As String) As Boolean
      ' Starts False, so the command is disabled unless a DoCanExecuteCommand handler sets it.
      Dim result As Boolean
      RaiseEvent DoCanExecuteCommand(Filename, result)
      Return result
    End Function

#End Region

#End Region

    Public Overrides Function ToString() As String
      ' Items made by the message constructor have no version, so only Title is returned.
      If IsNothing(_NewestVersion) Then
        Return Title
      End If

      Return Title + " " + _NewestVersion.ShortDisplay
    End Function

  End Class
End Namespace
