' Drives the dialog for editing one cloud path. The form edits a copy built from the original's
' Source, and only OK writes the saved copy back to the original and raises CloseDialog(True). The
' connection check runs the FTP test on a BackgroundWorker, IsChecking disables the check command
' while it runs, and the completion handler turns the outcome into a message. Changes to Url and
' Name on the copy re-evaluate the OK and check commands. Dispose only marks the window as closed,
' so a check that finishes later shows no message.
Imports System.ComponentModel
Imports System.Net

Namespace PathManagement.ViewModel
  Public Class CloudPathWindowVM
    Inherits SharedUi.ViewModel.ViewModelBase

    Public Event CloseDialog(dlgOk As Boolean)

    Private Property Original As CloudPathVI

    Public Sub New(path As CloudPathVI)
      Me.Original = path
      ' A working copy, so cancelling leaves the original untouched; the handler keeps the
      ' commands' enabled state in step with the fields.
      CloudPath = New CloudPathVI(path.Source)
      AddHandler CloudPath.PropertyChanged, AddressOf CloudPath_PropertyChanged
    End Sub

    Private _displayedPath As CloudPathVI
    Public Property CloudPath As CloudPathVI
      Get
        Return _displayedPath
      End Get
      Set(value As CloudPathVI)
        _displayedPath = value
      End Set
    End Property

    Private _cloudPathTypes As List(Of String)
    Public ReadOnly Property CloudPathTypes As IEnumerable(Of String)
      Get
        ' Built once from the names of the CloudPathType enum values, in the order Enum.GetValues
        ' returns them.
        If _cloudPathTypes.IsNull Then
          _cloudPathTypes = New List(Of String)
          For Each cloudPathType In [Enum].GetValues(GetType(ManagementData.CloudPathType))
            _cloudPathTypes.Add(cloudPathType.ToString)
          Next
        End If
        Return _cloudPathTypes
      End Get
    End Property

    Private _isLoading As Boolean
    Public Property IsChecking As Boolean
      Get
        Return _isLoading
      End Get
      Set(value As Boolean)
        _isLoading = value
        RaisePropertyChanged(Function() IsChecking)
        RaisePropertyChanged(Function() IsNotChecking)
        ' Re-evaluates CanCheckExecute, which blocks a second check while one is running.
        _checkCommand.Invalidate()
      End Set
    End Property

    Public ReadOnly Property IsNotChecking As Boolean
      Get
        Return Not Me.IsChecking
      End Get
    End Property

    ''' <summary>
    ''' Set by Dispose and read when a check completes, so no message is shown for a closed window.
    ''' </summary>
    Private Property WindowClosed As Boolean = False

    Private _okCommand As SharedUi.Commands.ViewModelCommand(Of CloudPathWindowVM)
    Public ReadOnly Property OkCommand As System.Windows.Input.ICommand
      Get
        If _okCommand Is Nothing Then _okCommand = New SharedUi.Commands.ViewModelCommand(Of CloudPathWindowVM)(Me, AddressOf CanOkExecute, AddressOf OkExecute)
        Return _okCommand
      End Get
    End Property

    Private Sub OkExecute(obj As Object)
      Try
        ' The saved copy replaces the original's Source; if Save throws, the error is shown and
        ' the dialog stays open.
        Me.Original.Source = CloudPath.Save()
        RaiseEvent CloseDialog(True)
      Catch ex As Exception
        Fehler.Message.Show(ex)
      End Try
    End Sub

    Private Function CanOkExecute(obj As Object) As Boolean
      Return Me.CloudPath.Name.IsNotEmpty AndAlso
        Me.CloudPath.Url.IsNotEmpty
    End Function

    Private _checkCommand As SharedUi.Commands.ViewModelCommand(Of CloudPathWindowVM)
    Public ReadOnly Property CheckCommand As System.Windows.Input.ICommand
      Get
        If _checkCommand Is Nothing Then _checkCommand = New SharedUi.Commands.ViewModelCommand(Of CloudPathWindowVM)(Me, AddressOf CanCheckExecute, AddressOf CheckExecute)
        Return _checkCommand
      End Get
    End Property

    Private Sub CheckExecute(obj As Object)
      ' Set before the worker starts, so the check button is disabled at once;
      ' Worker_CheckCompleted clears it.
      Me.IsChecking = True
      Dim worker As New BackgroundWorker
      worker.WorkerSupportsCancellation = True
      AddHandler worker.DoWork, AddressOf Worker_Check
      AddHandler worker.RunWorkerCompleted, AddressOf Worker_CheckCompleted
      worker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Runs after the worker finishes, on the starting thread when it has a synchronization
    ''' context, as the UI thread does. An error is mapped to a message: a WebException with
    ''' NameResolutionFailure keeps its own text, an FTP response with NotLoggedIn gets the
    ''' wrong-credentials text, and a UriFormatException gets the invalid-url text. For example, a
    ''' timeout WebException with no FTP response matches none of these and falls back to the
    ''' server-not-responding text.
    ''' </summary>
    Private Sub Worker_CheckCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
      Me.IsChecking = False

      Dim msg = ""
      If e.Error.IsNotNull Then
        Dim webEx = TryCast(e.Error, WebException)
        If webEx.IsNotNull Then
          Select Case webEx.Status
            Case WebExceptionStatus.NameResolutionFailure
              msg = $"{e.Error.Message}!"
            Case Else
              Dim ftpRes = TryCast(webEx.Response, FtpWebResponse)
              If ftpRes.IsNotNull Then
                Select Case ftpRes.StatusCode
                  Case FtpStatusCode.ActionNotTakenFileUnavailable, FtpStatusCode.ActionNotTakenFileUnavailableOrBusy
                    msg = "Datei oder Verzeichnis nicht gefunden oder kein Zugriff!"
                  Case FtpStatusCode.NotLoggedIn
                    msg = "Benutzername oder Passwort falsch!"
                End Select
              End If
          End Select
        Else
          Dim uriEx = TryCast(e.Error, UriFormatException)
          If uriEx.IsNotNull Then msg = "ungültige Url!"
        End If
        ' Fallback for any error the cases above leave without a message, including FTP status
        ' codes not listed there.
        If msg.IsEmpty Then msg = "FTP-Server antwortet nicht!"

        If WindowClosed = False Then Fehler.Message.Show(New Exception($"Verbindungstest nicht erfolgreich:{Environment.NewLine}{msg}", e.Error))
      Else
        If WindowClosed = False Then Fehler.Message.Show(New CynoDor.[Shared].[Error].InfoException($"Verbindungstest erfolgreich."))
      End If
    End Sub

    Private Sub Worker_Check(sender As Object, e As DoWorkEventArgs)
      CynoDor.[Shared].Tools.Ftp.CheckConnection(Me.CloudPath.Url.Replace("\", "/"),
                                        Me.CloudPath.Username,
                                        Me.CloudPath.PasswordDecrypt,
                                        Me.CloudPath.UseSSL,
                                        Me.CloudPath.UsePassive)
    End Sub

    Private Function CanCheckExecute(obj As Object) As Boolean
      Return Not Me.CloudPath.Url.IsEmpty AndAlso Not Me.IsChecking
    End Function

    Public Sub Dispose()
      WindowClosed = True
    End Sub

    Private Sub CloudPath_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
      ' Url affects both commands and Name affects only OK, matching the fields that
      ' CanCheckExecute and CanOkExecute read.
      If e.PropertyName = "Url" Then
        _checkCommand.Invalidate()
        Me._okCommand.Invalidate()
      End If
      If e.PropertyName = "Name" Then
        Me._okCommand.Invalidate()
      End If
    End Sub
  End Class
End Namespace
