' Backs a window with two license lists: licenses offered by the license server and licenses held
' locally, each loaded on the first read of its list property. Each list is wrapped in its WPF
' default collection view, and that view's CurrentChanged event copies the selected item into the
' matching current-license property. The borrow and return commands are enabled only while their
' current license is set, and they pass that license to the LicenseServer instance. Load failures
' are written to the protocol, while command and selection failures are shown to the user.
Imports System.ComponentModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared.License

Namespace Licenses.ViewModel
Public Class BorrowLicenseWindowVM
    Inherits CynoDor.SharedUI.ViewModel.ViewModelBase

#Region "Member"
    Private _currentServerLicense As AppLicense
    Private _serverLicenseData As List(Of AppLicense)
    Private _serverLicenseDataView As System.Windows.Data.CollectionView

    Private _currentMyLicense As AppLicense
    Private _myLicenseData As List(Of AppLicense)
    Private _myLicenseDataView As System.Windows.Data.CollectionView

    Private _borrowLicenseCommand As System.Windows.Input.ICommand
    Private _unBorrowLicenseCommand As System.Windows.Input.ICommand

#End Region ' Member

#Region "Properties"

    Public Property CurrentServerLicense As AppLicense
        Get
            Return _currentServerLicense
        End Get
        Set
            _currentServerLicense = Value
            RaisePropertyChanged("CurrentServerLicense")
        End Set
    End Property
    ''' <summary>
    ''' Reading returns Nothing while loading fails, because the refresh only logs the error, and
    ''' the next read tries again.
    ''' </summary>
    Public Property ServerLicenseData As List(Of AppLicense)
        Get
            If (_serverLicenseData Is Nothing) Then
                RefreshServerLicenseData()
            End If
            Return _serverLicenseData
        End Get
        Set
            ' Detaches from the previous view before replacing it, so a view of an old list cannot
            ' keep pushing its selection into CurrentServerLicense.
            If (_serverLicenseDataView IsNot Nothing) Then
                RemoveHandler _serverLicenseDataView.CurrentChanged, AddressOf ServerLicenseDataViewCurrentChanged
            End If
            _serverLicenseData = Value
            ' GetDefaultView returns the view that WPF shares for this list, so a control bound to
            ' ServerLicenseData moves the same current item that the handler observes.
            _serverLicenseDataView = CType(System.Windows.Data.CollectionViewSource.GetDefaultView(_serverLicenseData), System.Windows.Data.CollectionView)
            ' The move to the first item happens before the handler is attached, so this move
            ' alone does not set CurrentServerLicense.
            _serverLicenseDataView.MoveCurrentToFirst()
            AddHandler _serverLicenseDataView.CurrentChanged, AddressOf ServerLicenseDataViewCurrentChanged
            Me.RaisePropertyChanged("ServerLicenseData")
        End Set
    End Property

    Public Property CurrentMyLicense As AppLicense
        Get
            Return _currentMyLicense
        End Get
        Set
            _currentMyLicense = Value
            RaisePropertyChanged("CurrentMyLicense")
        End Set
    End Property
    Public Property MyLicenseData As List(Of AppLicense)
        Get
            ' Same lazy pattern as ServerLicenseData: a failed load leaves the list Nothing, and
            ' the next read retries it.
            If (_myLicenseData Is Nothing) Then
                RefreshMyLicenseData()
            End If
            Return _myLicenseData
        End Get
        Set
            If (_myLicenseDataView IsNot Nothing) Then
                RemoveHandler _myLicenseDataView.CurrentChanged, AddressOf MyLicenseDataViewCurrentChanged
            End If
            _myLicenseData = Value
            _myLicenseDataView = CType(System.Windows.Data.CollectionViewSource.GetDefaultView(_myLicenseData), System.Windows.Data.CollectionView)
            _myLicenseDataView.MoveCurrentToFirst()
            AddHandler _myLicenseDataView.CurrentChanged, AddressOf MyLicenseDataViewCurrentChanged
            Me.RaisePropertyChanged("MyLicenseData")
        End Set
    End Property

    Public Property LicenseServer As LicenseServer = New LicenseServer

    Public ReadOnly Property BorrowLicenseCommand As System.Windows.Input.ICommand
        Get
            If ObjectExtensions.IsNull(_borrowLicenseCommand) Then
                ' The predicate keeps the command disabled while CurrentServerLicense is Nothing.
                _borrowLicenseCommand = New SharedUI.Commands.ViewModelCommand(Of BorrowLicenseWindowVM)(Me, Function() CurrentServerLicense IsNot Nothing, Sub() Me.ExecuteBorrowLicenseCommand())
            End If
            Return _borrowLicenseCommand
        End Get
    End Property

    Public ReadOnly Property UnBorrowLicenseCommand As System.Windows.Input.ICommand
        Get
            If ObjectExtensions.IsNull(_unBorrowLicenseCommand) Then
                ' Evaluates as (CurrentMyLicense Is Nothing) = False, so returning a license needs
                ' a selected local license.
                _unBorrowLicenseCommand = New SharedUI.Commands.ViewModelCommand(Of BorrowLicenseWindowVM)(Me, Function() CurrentMyLicense Is Nothing = False, Sub() Me.ExecuteUnBorrowLicenseCommand())
            End If
            Return _unBorrowLicenseCommand
        End Get
    End Property

#End Region ' Properties

#Region "Private Methods"

    Private Sub RefreshServerLicenseData()
        Try
            ' Assigning through the property rather than the field rebuilds the collection view
            ' and raises the change notification.
            Me.ServerLicenseData = Me.LicenseServer.GetAvailableLicense
        Catch ex As Exception
            Fehler.Protocol.Write(ex)
        End Try
    End Sub

    Private Sub RefreshMyLicenseData()
        Try
            Using bl As New LicenseDataBL()
                ' Local licenses are sorted by AppName before they are wrapped in the view, and
                ' LicenseDataBL is disposed even if the query throws.
                Me.MyLicenseData = (From al As AppLicense In bl.GetAppLicense().OrderBy(Function(a) a.AppName) Select al).ToList()
            End Using

        Catch ex As Exception
            Fehler.Protocol.Write(ex)
        End Try
    End Sub

    Private Sub ExecuteBorrowLicenseCommand()
        Try
            Me.LicenseServer.BorrowLicense(Me.CurrentServerLicense)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub ExecuteUnBorrowLicenseCommand()
        Try
            Me.LicenseServer.UnBorrowLicense(Me.CurrentMyLicense)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub ServerLicenseDataViewCurrentChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' A Nothing current item, which the view reports when it sits before the first or
            ' after the last item, is ignored, so the previous selection stays in
            ' CurrentServerLicense.
            If _serverLicenseDataView.CurrentItem IsNot Nothing Then Me.CurrentServerLicense = CType(_serverLicenseDataView.CurrentItem, AppLicense)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub MyLicenseDataViewCurrentChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Same rule as for the server view: only an item that is not Nothing replaces
            ' CurrentMyLicense.
            If _myLicenseDataView.CurrentItem IsNot Nothing Then Me.CurrentMyLicense = CType(_myLicenseDataView.CurrentItem, AppLicense)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

#End Region ' Private Methods

End Class
End Namespace
