' Management control that lists file paths in a grid. It binds a lazily created PathManagementVM
' owned by this control, selects and scrolls to a path that the view model reports as new, and
' starts editing when a selected row is double-clicked.
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace PathManagement
''' <summary>
''' Interaction logic for PathMangementControl.xaml
''' </summary>
Partial Public Class PathManagementControl : Inherits BaseManagementControl

    Public Sub New()
        Me.InitializeComponent()

        ' If the view model cannot be created, the error is shown and the control is left without
        ' a data context.
        Try
            Me.DataContext = Me.ViewModel
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub

    Private WithEvents _viewModel As ViewModel.PathManagementVM
    Public ReadOnly Property ViewModel() As ViewModel.PathManagementVM
        Get
            If _viewModel Is Nothing Then _viewModel = New ViewModel.PathManagementVM With {
                .Owner = Me
            }
            Return _viewModel
        End Get
    End Property

    Private Sub mViewModel_ViewNewFilePath(pathrow As CynoDor.Project.ManagementData.FilePath) Handles _viewModel.ViewNewFilePath

        ' suche Item
        Dim item = (From t In Me.grdTablePath.Items.Cast(Of Object) Where CType(t, ViewModel.FilePathItem).FilePath.FilePathID = pathrow.FilePathID).First
        ' The layout is updated first so the grid includes the new row before it is selected and
        ' scrolled into view.
        Me.grdTablePath.UpdateLayout()
        Me.grdTablePath.SelectedItem = item
        Me.grdTablePath.ScrollIntoView(Me.grdTablePath.SelectedItem)

    End Sub

    Private Sub Viewitem_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Dim row = TryCast(sender, DataGridRow)
        ' Only a selected row starts editing, so the edit command acts on the current selection.
        If (row IsNot Nothing) AndAlso row.IsSelected Then
            Me.ViewModel.ExecuteEditDatabasePathCommand()
        End If
    End Sub

End Class

End Namespace
