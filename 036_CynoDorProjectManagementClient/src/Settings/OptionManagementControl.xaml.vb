' Code-behind for the options view: the constructor builds the XAML tree, then sets a lazily
' created OptionManagementControlVM as DataContext. That view model reads and writes the stored
' settings. An error while creating or binding it is shown through Fehler.Message instead of
' failing construction.
Imports Xceed.Wpf.Toolkit
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.Settings.ViewModel

Namespace Settings
Public Partial Class OptionManagementControl
    Inherits BaseManagementControl

    Private _viewModel As OptionManagementControlVM

    Private ReadOnly Property ViewModel As OptionManagementControlVM
        Get
            If _viewModel Is Nothing Then
                _viewModel = New OptionManagementControlVM()
            End If

            Return _viewModel
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        Try
            DataContext = ViewModel
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub
End Class
End Namespace
