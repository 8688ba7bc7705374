Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.Settings.ViewModel
Imports CynoDor.Project.Management.Client.Fehler

Namespace Settings
''' <summary>
''' Interaction logic for ProxyControl.xaml
''' </summary>
Partial Public Class ProxyControl
    Inherits UserControl

    ''' <summary>
    ''' Created on first use by ViewModel; the same instance then backs all bindings.
    ''' </summary>
    Private _viewModel As ProxyControlVM

    Public Sub New()
        InitializeComponent()
        ' A failure while building the view model is shown to the user, and the control is left
        ' without a DataContext.
        Try
            Me.DataContext = ViewModel
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private ReadOnly Property ViewModel As ProxyControlVM
        Get
            If _viewModel Is Nothing Then
                _viewModel = New ProxyControlVM()
            End If
            Return _viewModel
        End Get
    End Property

End Class
End Namespace
