' Code-behind for the import dialog. Each constructor stores its inputs first: a group with either
' a local directory or a cloud tree item, or an importer, plus the import settings. It then
' assigns DataContext, which creates the view model from the stored settings and importer. OK and
' Close set DialogResult, call Confirm or Cancel on the view model, and close the window. When the
' view model raises OpenDialog, this dialog opens a file-path window or a database-path
' configuration window as its owner and returns that window's result by reference.
Imports System.IO
Imports System.Windows
Imports ProjectManagementData = CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.ImExport.BL
Imports CynoDor.Project.Management.Client.ImExport.ViewModel
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel
Imports CynoDor.Project.Management.Client.DatabaseManagement
Imports CynoDor.Project.Management.Client.PathManagement
Imports CynoDor.Project.Management.Client.Controls

Namespace ImExport
Public Class ImportDlg

    Private ExportPathLocal As DirectoryInfo
    Private ExportPathFtp As CloudTreeViewItemModelBase
    Private Property GroupImporter As Importer
    Private Property ImportSettings As ImportSettings

    Private Property GroupToExport As ProjectManagementData.Group
    Sub New()
        InitializeComponent()
        ' The help settings live in the parameterless constructor, so every overload picks them up
        ' through Me.New.
        btnHelp.HelpDirectory = ApplicationInfo.GetInfo.HelpDirectory
        btnHelp.Version = ApplicationInfo.GetInfo.HelpVersion

    End Sub

    Sub New(ByVal group As ProjectManagementData.Group, ByVal settings As ImportSettings, ByVal pathLocal As DirectoryInfo)
        Me.New()
        ExportPathLocal = pathLocal
        Me.ImportSettings = settings
        Me.GroupToExport = group
        ' This must come after the fields are set, because the ViewModel getter reads
        ' ImportSettings and GroupImporter when it first runs. In this overload GroupImporter is
        ' still Nothing at that point.
        DataContext = ViewModel
    End Sub

    Sub New(ByVal group As ProjectManagementData.Group, ByVal settings As ImportSettings, ByVal pathFtp As CloudTreeViewItemModelBase)
        Me.New()
        ExportPathFtp = pathFtp
        ImportSettings = settings
        GroupToExport = group
        DataContext = ViewModel
    End Sub

    Sub New(ByVal reader As Importer, ByVal settings As ImportSettings)
        Me.New()
        ImportSettings = settings
        GroupImporter = reader
        DataContext = ViewModel
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        DialogResult = True
        ViewModel.Confirm()
        Close()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        DialogResult = False
        ViewModel.Cancel()
        Close()
    End Sub

    Private _viewmodel As ImportDlgVM
    Public ReadOnly Property ViewModel As ImportDlgVM
        Get
            ' Created once, from ImportSettings and GroupImporter as they stand at the first read.
            ' Changing them later does not affect the view model.
            If _viewmodel.IsNull Then
                _viewmodel = New ImportDlgVM(ImportSettings, GroupImporter)
                AddHandler _viewmodel.OpenDialog, AddressOf viewModel_OpenDialog
            End If
            Return _viewmodel
        End Get
    End Property

    ''' <summary>
    ''' The model and result are passed by reference. The result is written only when a window is
    ''' actually opened; for any other model type the caller's value stays as it was.
    ''' </summary>
    Private Sub viewModel_OpenDialog(ByRef model As CynoDor.SharedUI.ViewModel.ViewModelBase, ByRef result As Boolean)
        Dim dlg As Window = Nothing
        If TypeOf model Is FilePathVI Then
            dlg = New FilePathWindow(model)
        End If

        If TypeOf CObj(model) Is DbLinkSourceFromDbPath Then
            Dim modelSource = CType(CObj(model), DbLinkSourceFromDbPath)
            ' Rebuilds a DatabasePath from the fields of the source model, so the configuration
            ' window gets a complete path object.
            Dim DbPath As ProjectManagementData.DatabasePath = ProjectManagementData.DatabasePath.CreateDatabasePath(modelSource.DatabasePathId, modelSource.Name, modelSource.ServerName, modelSource.DatabaseName)
            DbPath.DatabaseType = modelSource.DbType
            DbPath.DSN = modelSource.DSN
            DbPath.UserName = modelSource.UserName
            DbPath.Password = modelSource.UserPassword
            DbPath.MetaData = modelSource.MetaData
            Dim oldModelBase = PathManagementVM.GetDbPathModelBase(DbPath.DatabasePathID)
            ' If a model base is already registered under this path id, the window edits that one.
            ' Otherwise the newly built path is used.
            If IsNothing(oldModelBase) Then
                oldModelBase = DbPath
            End If
            dlg = New DbPathConfigWindow(oldModelBase, New DbLinkSourceFromDbPath(DbPath), modelSource.DbType)
        End If

        If dlg.IsNotNull Then
            ' Making this dialog the owner keeps the child window modal over it. ShowDialog's
            ' nullable result is read through Value.
            dlg.Owner = Me
            result = dlg.ShowDialog.Value
        End If
    End Sub

End Class
End Namespace
