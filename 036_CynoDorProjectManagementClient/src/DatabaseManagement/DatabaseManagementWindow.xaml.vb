' Hosts the database management control in a window and ties it to a window view model that is
' created on first use. A database created in the control runs the view model's OK command, and
' when the view model collapses its visibility the window raises LoginSuccessful. Selecting a
' configuration in the list feeds the control's path model, and closing may show a restart warning
' when the active connection was changed.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Client.DatabaseManagement

Namespace DatabaseManagement

   ''' <summary>
   ''' Interaction logic for DatabaseManagementWindow.xaml
   ''' </summary>
   Public Class DatabaseManagementWindow
      Public Event LoginSuccessful(sender As Object)

#Region "Fields"
      Private WithEvents _viewModel As DatabaseManagementWindowVM
      Public Property ShowWarningOnExit As Boolean

#End Region

      Public Sub New()
         MyBase.New()
         InitializeComponent()

         ' Any failure while setting up help, data context or the handler is shown to the user
         ' instead of ending construction, so the window can open only partly set up.
         Try
            btnHelp.HelpDirectory = ApplicationInfo.GetInfo().HelpDirectory
            btnHelp.Version = ApplicationInfo.GetInfo().HelpVersion

            ' Reading ViewModel here creates the view model on first access, so _viewModel exists
            ' before the AllowDbCreation setter uses it directly.
            Me.DataContext = Me.ViewModel

            AddHandler dbManCtrl.DatabaseCreated, AddressOf dbManCtrl_DatabaseCreated
         Catch ex As Exception
            Message.Show(ex)
         End Try
      End Sub

      Public Property AllowDbCreation As Boolean
         Get
            Return Not dbManCtrl.IsNull() AndAlso dbManCtrl.AllowDbCreation
         End Get
         Set(value As Boolean)
            If dbManCtrl.IsNotNull() Then
               dbManCtrl.AllowDbCreation = value
            End If

            ' Reads the property back instead of using value, so when dbManCtrl is Nothing the
            ' view model gets False.
            Me._viewModel.IsInitialInstallation = Me.AllowDbCreation

         End Set
      End Property

      Private ReadOnly Property ViewModel As DatabaseManagementWindowVM
         Get
            ' Lazy creation passes this window to the view model and copies the current
            ' AllowDbCreation into IsInitialInstallation.
            If _viewModel.IsNull() Then
               _viewModel = New DatabaseManagementWindowVM(Me)
               _viewModel.IsInitialInstallation = Me.AllowDbCreation
            End If

            Return _viewModel
         End Get
      End Property

      Private Sub ViewmodelPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _viewModel.PropertyChanged
         Select Case e.PropertyName
            Case "MyVisibility"
               ' A Collapsed view model is the success signal; other MyVisibility values raise
               ' nothing.
               If ViewModel.MyVisibility = Visibility.Collapsed Then
                  RaiseEvent LoginSuccessful(Me)
               End If
            Case Else
               'nada macchen
         End Select
      End Sub

      Private Sub dbManCtrl_DatabaseCreated()
         ' A newly created database is handled like pressing OK, with no command parameter.
         ViewModel.OkCommand.Execute(Nothing)
      End Sub

      Private Sub LbxConfigurationsSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles LbxConfigurations.SelectionChanged
         Dim listbox = TryCast(sender, ListBox)
         If listbox.IsNotNull Then
            Dim dbSettings = TryCast(listbox.SelectedItem, DatabaseSettingsViewItem)
            ' Only a DatabaseSettingsViewItem selection is forwarded; a cleared selection gives
            ' Nothing and leaves the control's path model unchanged.
            If dbSettings.IsNotNull AndAlso dbManCtrl.IsNotNull Then
               dbManCtrl.ViewModel.DbPathModel = dbSettings
            End If
         End If
      End Sub

      Private Sub DatabaseManagementWindowClosing(sender As Object, e As CancelEventArgs) Handles Me.Closing
         ' FirstOrDefault yields the matching management configuration name or Nothing, and
         ' IsNotEmpty decides whether a match counts.
         Dim showWarning = Me.ShowWarningOnExit AndAlso ViewModel.IsNotNull() AndAlso
            ViewModel.ChangedConfigNames.FirstOrDefault(Function(n) n = ApplicationInfo.GetInfo().CynoDorManagementName).IsNotEmpty()

         ' The close is never cancelled; the message only asks for a restart.
         If showWarning Then
            Helper.MessageBoxOk("Sie haben die aktuelle Datenbankverbindung geändert" & Environment.NewLine & "Bitte starten Sie CynoDor neu!", "Warnung", CynoDor.SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning)
         End If
      End Sub

   End Class

End Namespace
