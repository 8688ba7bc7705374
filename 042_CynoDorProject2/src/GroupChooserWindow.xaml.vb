' Shows a modal dialog for choosing groups and reports the result through a lazily created
' GroupChooserWindowVM. The constructor restores the saved window position and stores the license
' log manager and GIS data. It then hands the group list to the view model and binds the view
' model as DataContext. OK and Cancel only set DialogResult, and closing saves the window
' position. After the dialog returns, callers read Groups and RecentlyAddedGroupIds, which both
' come from the view model.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows
Imports Caliburn.Micro
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.License
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.ViewModel
Public Class GroupChooserWindow
    Public Sub New(ByVal groups As List(Of Group), ByVal dataGis As IGisData, ByVal licenseLogManager As LicenseLogManager)
        ' This call is required by the designer.
        InitializeComponent()

        Try
            Helper.RestoreWindowStartupLocation(Me)
            Me.LicenseLogManager = licenseLogManager

            ' Assigning Groups is the first access to ViewModel, so it creates the view model with
            ' LicenseLogManager and DataGis as they stand at this moment. Both must therefore be
            ' set above this line.
            Me.DataGis = dataGis
            Me.Groups = groups

            ' Binding happens after Groups is assigned, so the view model the view sees already
            ' holds the loaded groups.
            Me.DataContext = Me.ViewModel

        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub
    Public Property LicenseLogManager As LicenseLogManager
    Private _viewModel As GroupChooserWindowVM
    ''' <summary>
    ''' The view model is built only once, on first access. It captures DataGis and
    ''' LicenseLogManager as they are at that moment, so later changes to those properties never
    ''' reach it.
    ''' </summary>
    Private ReadOnly Property ViewModel() As GroupChooserWindowVM
        Get
            If _viewModel.IsNull Then
                _viewModel = New GroupChooserWindowVM(Me.DataGis, Me.LicenseLogManager)
            End If

            Return _viewModel
        End Get
    End Property
    ''' <summary>
    ''' The window keeps no list of its own, so reading or writing Groups goes straight to the view
    ''' model's GroupsLoaded.
    ''' </summary>
    Public Property Groups As List(Of Group)
        Set(value As List(Of Group))
            ViewModel.GroupsLoaded = value
        End Set
        Get
            Return ViewModel.GroupsLoaded

        End Get
    End Property
    Public ReadOnly Property RecentlyAddedGroupIds As List(Of Guid)
        Get
            Return ViewModel.RecentlyAddedGroupIds
        End Get
    End Property
    Private Property DataGis As IGisData

    Private Sub BtnOkClick(sender As Object, e As RoutedEventArgs) Handles btnOk.Click
        Try

            ' In WPF, setting DialogResult on a window opened with ShowDialog ends ShowDialog with
            ' that value and closes the window.
            Me.DialogResult = True

        Catch ex As Exception

            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub BtnCancelClick(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Try
            Me.DialogResult = False

        Catch ex As Exception

            Fehler.Message.Show(ex)
        End Try

    End Sub

    Private Sub GroupChooserWindowClosing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            ' This runs on every close, including Cancel and the title-bar button, so the last
            ' position is always stored.
            Helper.SaveWindowStartupLocation(Me)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub
End Class
