' Code-behind for the dialog that configures a database link. It lazily builds a
' DbPathConfigWindowVM, links it to the embedded link control's view model, and closes with the
' result the view model signals. The overloaded constructors chain down to the parameterless one,
' which loads the XAML and sets the owner and data context. The others then load a working copy
' and the original link source, and one of them also preselects a database type.
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Project.ManagementData
Imports System.Windows

Public Class DbPathConfigWindow

    Private _viewModel As DbPathConfigWindowVM

    Public Sub New()
        Me.InitializeComponent()

        If Application.Current.IsNotNull Then
            Me.Owner = Application.Current.MainWindow
        End If
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub New(copyDbPath As DatabasePath, originalDbPath As CynoDor.Contracts.Management.IDbLinkSource, tableType As CynoDor.Contracts.Gis.IGis.TableType)
        Me.New(copyDbPath, originalDbPath)

        Me.cntLinkControl.PreselectedDbType = tableType

    End Sub

    Public Sub New(copyDbPath As DatabasePath, originalDbPath As CynoDor.Contracts.Management.IDbLinkSource)
        Me.New()

        Me.ViewModel.DisplayedDbLink = New DbLinkSourceFromDbPath(copyDbPath)
        Me.ViewModel.OriginalDbPath = originalDbPath

    End Sub

    Public ReadOnly Property ViewModel() As DbPathConfigWindowVM
        Get
            ' The view model is created on first access only, so the CloseDialog handler is
            ' attached once. cntLinkControl must already exist, which holds after
            ' InitializeComponent.
            If _viewModel.IsNull Then
                _viewModel = New DbPathConfigWindowVM
                _viewModel.DbLinkContolVM = Me.cntLinkControl.ViewModel
                AddHandler _viewModel.CloseDialog, AddressOf Me.MyModel_CloseDialog
            End If
            Return _viewModel
        End Get
    End Property

    Private Sub MyModel_CloseDialog(dlgOK As Boolean)
        ' Setting DialogResult closes the modal dialog and hands dlgOK back to the caller of
        ' ShowDialog.
        Me.DialogResult = dlgOK
    End Sub

End Class
