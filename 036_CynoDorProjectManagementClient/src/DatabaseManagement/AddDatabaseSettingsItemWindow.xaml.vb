' Window for adding a database settings entry: it lazily builds its own view model around itself
' and forwards settings to the embedded database management control. Setting SelectedConfiguration
' pushes the same item into both the window view model and the control's view model as its
' DbPathModel. CreateNewDatabase switches how the control checks the chosen database path.
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Project.ManagementData

Namespace DatabaseManagement
Public Class AddDatabaseSettingsItemWindow
    Private WithEvents _viewModel As AddDatabaseSettingsItemWindowVM
    Private ReadOnly Property ViewModel As AddDatabaseSettingsItemWindowVM
        Get
            ' Created on first access, so the constructor's DataContext assignment is what
            ' normally builds it, passing the window itself in.
            If (_viewModel.IsNull) Then _viewModel = New AddDatabaseSettingsItemWindowVM(Me)

            Return _viewModel
        End Get
    End Property

    Private _selectedConfiguration As DatabaseSettingsViewItem
    Public Property SelectedConfiguration As DatabaseSettingsViewItem
        Get
            Return _selectedConfiguration
        End Get

        Set(value As DatabaseSettingsViewItem)
            _selectedConfiguration = value
            ViewModel.SelectedConfiguration = value
            dbManagementcontrol.ViewModel.DbPathModel = value
        End Set
    End Property

    Public WriteOnly Property CreateNewDatabase As Boolean
        Set(value As Boolean)
            ViewModel.CreateNewDatabase = value

            ' True maps to SelectOrDirectory and false to Select; the control forwards this to its
            ' inner link element.
            dbManagementcontrol.CheckType = If(value, CheckButtonMode.SelectOrDirectory, CheckButtonMode.Select)
        End Set
    End Property

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        btnHelp.HelpDirectory = ApplicationInfo.GetInfo().HelpDirectory
        btnHelp.Version = ApplicationInfo.GetInfo().HelpVersion

        dbManagementcontrol.ViewModel.CheckDbMode = CheckButtonMode.SelectOrDirectory

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        DataContext = ViewModel
    End Sub

End Class
End Namespace
