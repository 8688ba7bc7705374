' Checks an update service for newer versions of the configured components and merges its answers
' with update zip files already downloaded to disk. Callers run Init first: it fills the generic
' client info that every later call reads for the app name, customer id and installed versions.
' UpdatingState carries the outcome. Any state below zero marks the service as unavailable, and
' the query and merge methods then skip the service. Results come back as
' UpdateInfoModelCollection lists, and progress is reported through events: one per added entry,
' one per state change and one per file to download.
Imports System.Net.NetworkInformation
Imports System.ServiceModel
Imports CynoDor.Contracts.Update
Imports CynoDor.Contracts.Update.Model
Imports CynoDor.Shared.Error
Imports CynoDor.UpdateBaseLib.UpdateService

Namespace ViewModel
''' <summary>
''' Worker-Class for Updates
''' </summary>
Public Class UpdateWorker(Of T As {New, Model.ClientCynoDorInfo})
    Public Event DoDownloadFile(downloader As FileDownloader)
    Public Event UpdatingStateChanged()
    Public Event UpdateinfoAdded(infoAdded As UpdateInfoModel)
    Public LoadingUpdateInfos As Boolean = False
    ''' <summary>
    ''' Holds the last exception caught by Init or by the merge of service and disk results, next to
    ''' the NoNetwork state set at the same time.
    ''' </summary>
    Public RequestError As Exception

    Private _updatingState As UpdatingStates = 0
    Private _info As T
    ''' <summary>
    ''' Only the first character of the argument matters, case-insensitively: "beta" gives Beta,
    ''' "alpha" gives Alpha, and any other text or Nothing gives Manipulation.
    ''' </summary>
    Public Sub New(maximalUpdateStage As String)
        If ObjectExtensions.IsNull(maximalUpdateStage) Then
            MinimumStage = UpdateStage.Manipulation
            Return
        End If
        Select Case maximalUpdateStage.Substring(0, 1).ToUpper
            Case "A" : MinimumStage = UpdateStage.Alpha
            Case "B" : MinimumStage = UpdateStage.Beta
            Case Else : MinimumStage = UpdateStage.Manipulation
        End Select
    End Sub

#Region "Methods"

    Public Sub Init(doNewRequest As Boolean, appname As String, customerId As String, server As String, database As String)
        Try
            ' A missing network only records a state and does not stop the call, so Info.Init
            ' still runs.
            If Not NetworkInterface.GetIsNetworkAvailable() Then
                UpdatingState = UpdatingStates.NetworkNotAvailable
            End If

            ' A new request is made only if it was asked for and the current state still counts as
            ' available. After the NetworkNotAvailable line above, that depends on whether that
            ' state's value is below zero.
            Info.Init((doNewRequest AndAlso IsUpdateServiceAvailable), appname, customerId, server, database, MinimumStage)
        Catch ex As InfoException
            UpdatingState = UpdatingStates.NoNetwork
            RequestError = ex

            ' An InfoException is recorded and then rethrown to the caller, while any other
            ' exception below is logged and swallowed.
            Throw
        Catch ex As Exception
            GetInfo.Protocol.Write(ex)
            UpdatingState = UpdatingStates.NoNetwork
            RequestError = ex
        End Try
    End Sub

    Public Function GetDetailedUpdateMessage() As String
        Dim msg As String
        Dim updateTarget As String = Info.AppComponent.Name
        ' Builds a message only when a newest version is known for the app component. A difference
        ' that is only a build update yields an empty string, as does a missing entry.
        If Not IsNothing(Info.NewestVersion) AndAlso
            Info.NewestVersion.ContainsKey(updateTarget) AndAlso
            Not IsNothing(Info.NewestVersion(updateTarget)) Then
            Dim installedVersion As Model.VersionNo = Info.InstalledVersion(updateTarget)
            If Not Info.NewestVersion(updateTarget).IsBuildUpdate(installedVersion) Then
                msg = String.Format(Config.Client.UpdateMessage, Info.AppName.Highlight, Info.NewestVersion(updateTarget).ShortDisplay)
            Else
                msg = String.Empty
            End If
        Else
            msg = String.Empty
        End If
        Return msg
    End Function
    Public Sub SetUpdateState(list As UpdateInfoModelCollection)
        If IsUpdateServiceAvailable() Then
            ' An IndexOfFirstHistoricItem of zero or less counts as up to date, and any positive
            ' index means something is available. The state is left alone while the service is
            ' unavailable.
            If list.IndexOfFirstHistoricItem <= 0 Then
                UpdatingState = UpdatingStates.UpToDate
            Else
                UpdatingState = UpdatingStates.AvailableToDownload
            End If
        End If
    End Sub

    Public Function GetAvailableUpdateInfos() As UpdateInfoModelCollection
        GetInfo.Debug.Write("Requesting for Updateinfo", Nothing)
        Dim list As New UpdateInfoModelCollection
        ' Nothing is requested unless the client info reports a newest version. Components that
        ' are configured but not installed are skipped.
        If Not String.IsNullOrEmpty(Info.Info.NewestVersion) Then
            For Each component In Config.Client.Components
                If Info.InstalledVersion.ContainsKey(component.Name) Then
                    For Each ui In GetUpdateInfosByService(component.Name).Values
                        list.Add(ui)
                    Next
                End If
            Next
        End If
        Return list
    End Function

    Public Sub DownloadSeparately(uis As UpdateInfoModelCollection)
        GetInfo.Debug.Write("Requesting for Upfatefiles", Nothing)
        Using client As UpdateServiceClient = GetNewUpdateServiceClient()
            For Each component In Config.Client.Components
                If Info.InstalledVersion.ContainsKey(component.Name) Then
                    ' Asks the service for file URIs per installed component, sending the full
                    ' installed version and the customer id as a Guid.
                    For Each uriFile In client.GetUpdateFile2(Info.AppName, component.Name, Info.InstalledVersion(component.Name).FullDisplay, New Guid(Info.CustomerId), MinimumStage)
                        With uriFile
                            ' A file is offered for download only if its name is a key in uis and
                            ' that entry is still marked NewFile, so stored or unknown files are
                            ' ignored.
                            If uis.ContainsKey(IO.Path.GetFileName(.LocalPath)) AndAlso uis(IO.Path.GetFileName(.LocalPath)).FileState = UpdateFileStates.NewFile Then
                                Dim index As Integer = -1
                                ' Finds the position of the same file in uis by a linear search,
                                ' so each downloader carries its row index.
                                For i As Integer = 0 To uis.Count - 1
                                    If uis(i).Filename = IO.Path.GetFileName(.LocalPath) Then
                                        index = i
                                        Exit For
                                    End If
                                Next
                                ' Downloading is left to the DoDownloadFile handlers; this method
                                ' only builds a FileDownloader per file and raises the event.
                                Dim fdl As New FileDownloader(uriFile, component.Name, index)

                                RaiseEvent DoDownloadFile(fdl)
                            End If
                        End With
                    Next

                End If
            Next

        End Using
    End Sub
    Public Function GetUpdateInfosFromNotInstalledFiles(customerId As String) As UpdateInfoModelCollection
        Dim list As New UpdateInfoModelCollection
        Dim zips = GetAllAvailableZipFiles(customerId)

        For Each zf In zips
            ' Version, size, title and tip are all derived from the zip on disk, and the title
            ' comes from the configured component named by the dictionary value.
            Dim vn As VersionNumber2 = UpdateClientHelper.GetTargetVersionFromFilename(zf.Key)
            Dim zipFileInfo As New IO.FileInfo(zf.Key)
            Dim size As String = zipFileInfo.ToSizeText
            Dim title As String = Config.Client.GetComponentByName(zf.Value).Title
            Dim msg As String = String.Empty
            Dim m As Metainfo = UpdateClientHelper.GetMetaInfoFromZipFile(zf.Key)
            If Not IsNothing(m) Then
                msg = m.MessageTip
            End If
            ' Entries built here are marked Stored, which separates them from service entries that
            ' still need downloading.
            Dim updateInfo As New UpdateInfoModel(Info.AppName, zf.Value, vn, size, msg, title, IO.Path.GetFileName(zf.Key)) With {
                .FileState = UpdateFileStates.Stored
            }
            list.Add(updateInfo)
        Next

        Return list
    End Function

    Protected Function GetAllAvailableZipFiles(customerId As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        For Each component In Config.Client.Components
            For Each uiList In UpdateClientHelper.GetUpdateinfosByDownloadedZipfiles(component, customerId).Values
                ' Keys are full file paths mapped to component names. Dictionary.Add throws if the
                ' same path appears twice.
                result.Add(uiList.FullFilename, component.Name)
            Next
        Next
        Return result
    End Function

    Protected Function GetUpdateInfosViaServiceOrDownloadedFiles(ByRef loadingSuccessful As Boolean,
                                                                 commandmode As DoCommandMode,
                                                                 customerId As String) As UpdateInfoModelCollection
        Dim list As New UpdateInfoModelCollection
        Try
            ' When the service is unavailable, an empty list is returned and loadingSuccessful is
            ' left untouched.
            If IsUpdateServiceAvailable Then
                Dim notInstalled As UpdateInfoModelCollection
                Try
                    notInstalled = GetUpdateInfosFromNotInstalledFiles(customerId)
                Catch ex As Exception
                    ' Each step is wrapped with its own message so that the outer catch logs which
                    ' phase failed.
                    Throw New Exception("Fehler beim Ermitteln der Zip-Files", ex)
                End Try
                Dim availables As UpdateInfoModelCollection
                Try
                    availables = GetAvailableUpdateInfos()
                Catch ex As Exception
                    Throw New Exception("Fehler beim Ermitteln der verfügbaren Updates", ex)
                End Try

                For Each ui In availables.Values
                    ui.CommandMode = commandmode
                    Dim version = notInstalled.GetNewestVersion(ui.ComponentName)
                    ' For the app component, a service entry is kept only when no downloaded zip
                    ' is newer than its NewestVersion.
                    If ui.ComponentName = Config.Client.GetAppComponentName Then
                        'Release nur ergänzen, wenn wirklich das Newest enthalten ist
                        If Not IsNothing(version) AndAlso version.CompareTo(ui.NewestVersion) > 0 Then
                            ' Exit For ends the whole loop here, so this and any later service
                            ' entries are left out of the list.
                            Exit For
                        End If
                        list.Add(ui)
                        RaiseEvent UpdateinfoAdded(ui)
                    Else
                        list.Add(ui)
                        RaiseEvent UpdateinfoAdded(ui)
                    End If
                Next
                ' Stored zips are merged in by file name. A file already listed from the service
                ' is just re-marked as Stored.
                For Each ui In notInstalled.Values
                    ui.CommandMode = commandmode
                    'Solche, die nicht schon geladen sind ergänzen
                    If Not list.ContainsKey(ui.Filename) Then
                        ' A stored zip is added only if the list holds no newer version of its
                        ' component. CleanList then runs with the added entry.
                        If Not list.ContainsComponentWithNewerVersion(ui) Then
                            list.Add(ui)
                            list.CleanList(ui)
                            RaiseEvent UpdateinfoAdded(ui)
                        End If
                    Else
                        list(ui.Filename).FileState = UpdateFileStates.Stored
                    End If
                Next
            End If
        Catch ex As Exception
            GetInfo.Protocol.Write(ex)
            ' loadingSuccessful is only ever set to False here, so the caller must set it to True
            ' beforehand.
            loadingSuccessful = False
            UpdatingState = UpdatingStates.NoNetwork
            RequestError = ex
        End Try

        Return list
    End Function

    Protected Function GetVersionFromKey(keyvalue As String) As VersionNumber2
        For Each component In Config.Client.Components
            ' The prefix match ignores case. With prefix "DB" and key "DB 1.2 > 1.3", the text
            ' after ">" gives version 1.3, and "DB 1.2" gives 1.2.
            If keyvalue.StartsWithIC(component.DbVersionPrefix) Then
                Try
                    Dim strVersion = keyvalue.Replace(component.DbVersionPrefix, "").Trim
                    Dim ar = strVersion.Split(">")
                    If ar.Count > 1 Then
                        Return New VersionNumber2(ar.Last.Trim)
                    End If
                    Return New VersionNumber2(strVersion.Trim)
                Catch ex As Exception
                    ' An unparsable version and a key that matches no component both return
                    ' Nothing.
                    Return Nothing
                End Try
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Prüfen, ob eine neue Version aktualisiert werden muss
    ''' </summary>
    Public Function GetUpdateInfosByService(componentName As String) As UpdateInfoModelCollection
        Using client As UpdateServiceClient = GetNewUpdateServiceClient()
            ' The service is queried with the short installed version, and the customer id is
            ' turned into a Guid, which throws FormatException if it is not in Guid form.
            Dim uisServer = client.GetUpdateInfos2(Info.AppName, componentName, Info.InstalledVersion(componentName).ShortDisplay, New Guid(Info.CustomerId), MinimumStage)
            Dim uis As New UpdateInfoModelCollection
            For Each row In uisServer
                uis.Add(New UpdateInfoModel(row))
            Next
            Return uis
        End Using
    End Function
    Protected Function GetNewUpdateServiceClient() As UpdateServiceClient
        ' Every caller gets the same client instance from Globals rather than a newly built one.
        Return Globals.UpdateServiceClient
    End Function

#End Region

#Region "Properties"
    Public Property MinimumStage As UpdateStage
    Public Property UpdatingState As UpdatingStates
        Get
            Return _updatingState
        End Get
        Set(value As UpdatingStates)
            _updatingState = value
            ' The event fires on every assignment, even when the value does not change.
            RaiseEvent UpdatingStateChanged()
        End Set
    End Property

    Public ReadOnly Property IsUpdateServiceAvailable As Boolean
        Get
            ' Availability is judged from the numeric value of the current state: zero and above
            ' count as available.
            Return UpdatingState >= 0
        End Get
    End Property
    Public ReadOnly Property NewUpdateAvailable() As Boolean
        Get
            Return Not IsNothing(Info.NewestVersion(Info.AppComponent.Name))
        End Get
    End Property

    Public ReadOnly Property Info As T
        Get
            ' The info object is created on first access, so Info never returns Nothing and all
            ' callers share one instance.
            If IsNothing(_info) Then _info = New T
            Return _info
        End Get
    End Property

    Public ReadOnly Property AppPath As String
        Get
            Return Config.ApplicationPath
        End Get
    End Property

#End Region

End Class
End Namespace
