' Code-behind for a two-list column chooser. It mirrors the selections of the source and
' destination lists into the view model's SelectedSourceColumns and SelectedDestinationColumns
' collections. A double-click on either list runs the command that moves columns toward the other
' list. The view model is read from the DataContext on each access. Selection changes raised while
' ViewModelInProgress is set are ignored.
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.Fehler

Namespace Manager
Public Class MemoFieldChooser

    Private _viewModel As ViewModel.MemoFieldChooserVM

    Public ReadOnly Property ViewModel As ViewModel.MemoFieldChooserVM
        Get
            ' Re-reads the DataContext on every call. If the cast throws, the error is logged and
            ' the last cached view model is returned, which is Nothing before any successful cast.
            Try
                _viewModel = CType(DataContext, ViewModel.MemoFieldChooserVM)
            Catch ex As Exception
                Protocol.Write(ex)
            End Try
            Return _viewModel
        End Get
    End Property

    Private Sub SourceSelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        If Not Me.ViewModel.ViewModelInProgress Then
            ' Removals are applied before additions, and the Contains checks keep each column in
            ' the collection at most once.
            For Each itm In e.RemovedItems
                ' Every list item must be a ColumnInfo, because any other type makes CType throw.
                Dim ColInfo As ColumnInfo = CType(itm, ColumnInfo)
                If Me.ViewModel.SelectedSourceColumns.Contains(ColInfo) Then
                    Me.ViewModel.SelectedSourceColumns.Remove(ColInfo)
                End If
            Next
            For Each itm In e.AddedItems
                Dim ColInfo As ColumnInfo = CType(itm, ColumnInfo)
                If Not Me.ViewModel.SelectedSourceColumns.Contains(ColInfo) Then
                    Me.ViewModel.SelectedSourceColumns.Add(ColInfo)
                End If
            Next
        End If
    End Sub

    Private Sub DestinationSelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        ' Same mirroring as the source list, applied to SelectedDestinationColumns.
        If Not Me.ViewModel.ViewModelInProgress Then
            For Each itm In e.RemovedItems
                Dim ColInfo As ColumnInfo = CType(itm, ColumnInfo)
                If Me.ViewModel.SelectedDestinationColumns.Contains(ColInfo) Then
                    Me.ViewModel.SelectedDestinationColumns.Remove(ColInfo)
                End If
            Next
            For Each itm In e.AddedItems
                Dim ColInfo As ColumnInfo = CType(itm, ColumnInfo)
                If Not Me.ViewModel.SelectedDestinationColumns.Contains(ColInfo) Then
                    Me.ViewModel.SelectedDestinationColumns.Add(ColInfo)
                End If
            Next
        End If
    End Sub

    Private Sub SourceMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' The command runs with no parameter and without a CanExecute check.
        Me.ViewModel.MoveToDestinationCommand.Execute(Nothing)
    End Sub

    Private Sub DestinationMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.ViewModel.MoveToSourceCommand.Execute(Nothing)
    End Sub

End Class
End Namespace
