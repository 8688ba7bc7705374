' Shows the locally stored licenses sorted by AppName and offers two actions: updating licenses
' and opening the borrow window. Before an update, the code makes sure a customer ID exists and
' prompts for a registration key when it is missing. If a warning occurs, it falls back to
' importing a license file. Both actions reload LicenseData afterwards. The information-user lock
' flag is not stored here but passed straight to the shared application info.
Imports System.Windows
Imports CynoDor.Project.ManagementData

Namespace Licenses.ViewModel
Public Class LicenseControlVM
    Inherits CynoDor.SharedUI.ViewModel.ViewModelBase

#Region "Member"
    Private _licenseData As List(Of AppLicense)
    Private _isLoading As Boolean

    Private _updateLicenseCommand As System.Windows.Input.ICommand
    Private _borrowLicenseCommand As System.Windows.Input.ICommand

    Private _refreshLicensedataMessage As String
    Private _refreshLicensedataMessageForeground As System.Windows.Media.Brush

#End Region ' Member

#Region "Properties"

    ''' <summary>
    ''' Loaded on first read. Unlike the borrow view model, this property does not catch load
    ''' errors, so they leave the getter into the binding.
    ''' </summary>
    Public Property LicenseData As List(Of AppLicense)
        Get
            If _licenseData Is Nothing Then
                RefreshLicenseData()
            End If
            Return _licenseData
        End Get
        Set(value As List(Of AppLicense))
            _licenseData = value
            Me.RaisePropertyChanged("LicenseData")
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes go straight to ApplicationInfo.GetInfo(), and changes made there by other
    ''' code raise no notification here.
    ''' </summary>
    Public Property LockFullLicensesForInformationUsers As Boolean
        Get
            Return ApplicationInfo.GetInfo().LockFullLicensesForInfoUsers
        End Get
        Set(value As Boolean)
            ApplicationInfo.GetInfo().LockFullLicensesForInfoUsers = value
            Me.RaisePropertyChanged("LockFullLicensesForInformationUsers")
        End Set
    End Property

    Public Property IsLoading As Boolean
        Get
            Return _isLoading
        End Get
        Set(value As Boolean)
            _isLoading = value
            Me.RaisePropertyChanged("IsLoading")
        End Set
    End Property

    Public ReadOnly Property UpdateLicenseCommand As System.Windows.Input.ICommand
        Get
            If ObjectExtensions.IsNull(_updateLicenseCommand) Then
                _updateLicenseCommand = New SharedUI.Commands.ViewModelCommand(Of LicenseControlVM)(Me, Function() True, Sub() Me.ExecuteUpdateLicenseCommand())
            End If
            Return _updateLicenseCommand
        End Get
    End Property

    Public ReadOnly Property BorrowLicenseCommand As System.Windows.Input.ICommand
        Get
            If ObjectExtensions.IsNull(_borrowLicenseCommand) Then
                _borrowLicenseCommand = New SharedUI.Commands.ViewModelCommand(Of LicenseControlVM)(Me, Function() True, Sub() Me.ExecuteBorrowLicenseCommand())
            End If
            Return _borrowLicenseCommand
        End Get
    End Property

    Public Property RefreshLicensedataMessage As String
        Get
            Return _refreshLicensedataMessage
        End Get
        Set(value As String)
            _refreshLicensedataMessage = value
            Me.RaisePropertyChanged("RefreshLicensedataMessage")
        End Set
    End Property

    Public Property RefreshLicensedataMessageForeground As System.Windows.Media.Brush
        Get
            Return _refreshLicensedataMessageForeground
        End Get
        Set(value As System.Windows.Media.Brush)
            _refreshLicensedataMessageForeground = value
            Me.RaisePropertyChanged("RefreshLicensedataMessageForeground")
        End Set
    End Property

#End Region ' Properties

#Region "Private Methods"
    Private Sub ExecuteUpdateLicenseCommand()
        Try
            Me.IsLoading = True
            UpdateLicenseData()
            RefreshLicenseData()
            ' Reached only when UpdateLicenseData and the reload finished without an exception,
            ' including when the import fallback ran after a warning.
            Me.RefreshLicensedataMessage = "Lizenzen wurden aktualisiert"
            Me.RefreshLicensedataMessageForeground = System.Windows.Media.Brushes.Green
        Catch ex As Exception
            Fehler.Message.Show(ex)
        Finally
            IsLoading = False
        End Try
    End Sub


    Private Sub ExecuteBorrowLicenseCommand()
        Try
            Dim win As New BorrowLicenseWindow
            ' GetWindow finds the window that contains Owner, so the dialog is modal to it.
            ' Without an Owner the dialog opens unowned.
            If Me.Owner.IsNotNull() Then win.Owner = Window.GetWindow(Me.Owner)
            win.ShowDialog()
            ' Reloads regardless of how the dialog was closed.
            RefreshLicenseData()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub RefreshLicenseData()
        Me.LicenseData = GetLicenseData()
    End Sub

    Private Function GetLicenseData() As List(Of AppLicense)
        Using bl = New CynoDor.Project.Management.Shared.License.LicenseDataBL
            Return bl.GetAppLicense().OrderBy(Function(al As AppLicense) al.AppName).ToList()
        End Using
    End Function

    Private Sub UpdateLicenseData()

        ' Set when the customer-ID check or the update raised a WarningException. Other exceptions
        ' propagate to ExecuteUpdateLicenseCommand, which shows them and skips the reload.
        Dim nameExistWarning = False

        Try
            CheckCustomerID()
            Dim bl As New [Shared].License.LicenseBL
            bl.UpdateLicense()
        Catch ex As CynoDor.Shared.Error.WarningException
            Fehler.Message.Show(ex)
            nameExistWarning = True
        End Try

        If nameExistWarning Then
            Dim bl As New [Shared].License.LicenseBL
            ' Fallback path: for example, a user who cancels registration first sees the warning
            ' message and then gets the import.
            bl.ImportLicenseFile()
        End If
    End Sub

    Private Sub CheckCustomerID()
        Dim customerID = ApplicationInfo.GetInfo().Customer.ID
        ' The registration prompt appears only when no customer ID is stored. An existing ID skips
        ' straight to the final check.
        If String.IsNullOrEmpty(customerID) Then
            Dim win As New RegistrationWindow
            If Me.Owner.IsNotNull() Then win.Owner = Window.GetWindow(Me.Owner)
            ' GetValueOrDefault turns a Nothing result into False, so only an OK with a non-empty
            ' key continues.
            If win.ShowDialog.GetValueOrDefault Then
                Dim registrationKey As String = win.RegistrationKey

                Dim bl As New [Shared].License.LicenseBL
                Dim id As String = bl.GetCustomerID(registrationKey)
                ' An empty lookup result leaves the stored ID unchanged, so the check below still
                ' fails.
                If Not String.IsNullOrEmpty(id) Then
                    ApplicationInfo.GetInfo().Customer.ID = id
                End If
            End If
        End If
        customerID = ApplicationInfo.GetInfo().Customer.ID
        If String.IsNullOrEmpty(customerID) Then
            Dim msg As String = String.Format("Es konnten keine Kundeninformationen gefunden werden.{0}Bitte kontaktieren Sie den CynoDor Support.", Environment.NewLine)
            ' UpdateLicenseData catches this warning and shows it before falling back to the
            ' import.
            Throw New CynoDor.Shared.Error.WarningException(msg)
        End If
    End Sub
#End Region ' Private Methods

End Class
End Namespace
