' Window that shows group information. Its constructor loads the XAML and binds a
' GroupInfoWindowVM built from the given group IDs.
Imports System.Windows
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Client.ViewModel
Imports System.Collections.Generic

''' <summary>
''' Interaction logic for GroupInfoWindow.xaml
''' </summary>
Partial Public Class GroupInfoWindow : Inherits Window

    Public Sub New(openGroups As List(Of Guid))

        Me.InitializeComponent()
        Try
            ' openGroups is used only when the view model is first created.
            Me.DataContext = ViewModel(openGroups)
        Catch ex As Exception
            ' If building the view model fails, the error is shown and the window closes.
            Message.Show(ex)
            Me.Close()
        End Try

    End Sub

    Private _viewModel As GroupInfoWindowVM
    Private ReadOnly Property ViewModel(openGroups As List(Of Guid)) As GroupInfoWindowVM
        Get
            ' The list argument counts only on the first read. Later reads return the cached
            ' instance, whatever list is passed.
            If _viewModel.IsNull Then
                _viewModel = New GroupInfoWindowVM(openGroups)
            End If
            Return _viewModel
        End Get
    End Property
End Class
