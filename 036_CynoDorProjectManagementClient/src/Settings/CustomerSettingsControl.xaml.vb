Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.Settings.ViewModel
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Shared

Namespace Settings
''' <summary>
''' Interaction logic for CustomerSettingsControl.xaml
''' </summary>
Partial Public Class CustomerSettingsControl
    Inherits UserControl

    ''' <summary>
    ''' Created on first use by ViewModel and then reused for the control's lifetime.
    ''' </summary>
    Private _viewModel As CustomerSettingsControlVM

    Public Sub New()
        InitializeComponent()
        ' If creating the view model throws, the error is shown and the control stays without a
        ' DataContext, so its bindings stay empty.
        Try
            Me.DataContext = ViewModel
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private ReadOnly Property ViewModel As CustomerSettingsControlVM
        Get
            If _viewModel Is Nothing Then
                _viewModel = New CustomerSettingsControlVM()
            End If
            Return _viewModel
        End Get
    End Property

End Class
End Namespace
