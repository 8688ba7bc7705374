' Code-behind for a manager control that lists table relations in LinkGrid and delegates state and
' commands to a LinkManagerControlVM. The BaseManagerControl overrides forward settings and
' refreshes to that view model. The view model's "Count" change is copied back into the inherited
' Count. Grid selection and Delete presses push a multi-row selection into SelectedTableRelations
' before any deletion. Unloading the grid calls EndEdit on the selected row.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.ComponentModel


Imports CynoDor.Project.Management.Shared.Types
Imports CynoDor.Project.Management.Client.Manager.ViewModel
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.ManagementData
Imports System.Windows

Namespace Manager
Partial Public Class LinkManagerControl
    Inherits BaseManagerControl

    Private WithEvents _viewmodel As LinkManagerControlVM
    Public ReadOnly Property ViewModel As LinkManagerControlVM
        Get
            ' On first access the view model is created and given this control as Owner.
            If _viewmodel.IsNull Then
                _viewmodel = New LinkManagerControlVM()
                _viewmodel.Owner = Me
            End If
            Return _viewmodel
        End Get
    End Property


    Public Sub New()
        InitializeComponent()
        Try
            DataContext = ViewModel
            ' Attached after DataContext is set, so the initial assignment does not trigger
            ' Me_DataContextChanged.
            AddHandler DataContextChanged, AddressOf Me_DataContextChanged
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub


    Public Overrides WriteOnly Property ContextType As ContextType
        Set(value As ContextType)
            ViewModel.ContextType = value
        End Set
    End Property


    Public Overrides WriteOnly Property Groups As List(Of Group)
        Set(value As List(Of Group))
            ViewModel.Groups = value
        End Set
    End Property


    Public Overrides WriteOnly Property IsReadonlyControl As Boolean
        Set(value As Boolean)
            ViewModel.IsReadonlyControl = value
        End Set
    End Property


    Public Overrides Sub Refresh()
        ViewModel.Refresh()
    End Sub

    Public Overrides Sub RefreshAsync()
        ViewModel.RefreshAsync()
    End Sub

#Region "Datengrid"

    Private Sub ViewmodelPropertyChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _viewmodel.PropertyChanged
        Try
            Select Case e.PropertyName
                Case "Count"
                    ' Only "Count" is mirrored; the inherited Count dependency property lets outer
                    ' bindings show the number of relations.
                    Count = ViewModel.Count
                Case Else
            End Select
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub


    Private Sub LinkGridSelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles LinkGrid.SelectionChanged
        ' Selection changes before the control has loaded are ignored, so neither scrolling nor
        ' the view model update happens then.
        If Not IsLoaded Then
            Exit Sub
        End If

        For Each o In e.AddedItems
            ' UpdateLayout runs before ScrollIntoView so the grid has laid out its rows; with
            ' several added rows, the last one ends up in view.
            LinkGrid.UpdateLayout()
            LinkGrid.ScrollIntoView(o)
        Next

        Dim selectedItems = LinkGrid.SelectedItems.Cast(Of Object)().
                Select(Of TableRelationVM)(Function(data) CType(data, TableRelationVM)).ToList()

        ' SelectedTableRelations only holds a list for real multi-selection: selecting 3 rows
        ' passes those 3, selecting 1 or none passes Nothing.
        If selectedItems.Count > 1 Then
            ViewModel.SelectedTableRelations = selectedItems
        Else
            ViewModel.SelectedTableRelations = Nothing
        End If

    End Sub


    Private Sub LinkGridUnloaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles LinkGrid.Unloaded
        ' The selected row gets EndEdit when the grid unloads, so an open edit on it is not left
        ' pending.
        If LinkGrid.SelectedIndex >= 0 Then
            If LinkGrid.SelectedItem IsNot Nothing Then
                Dim tr = DirectCast(LinkGrid.SelectedItem, TableRelationVM)
                If tr.IsNotNull Then
                    tr.EndEdit()
                End If
            End If
        End If
    End Sub

    Private Sub LinkGridKeydown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles LinkGrid.PreviewKeyDown
        Try

            ' In read-only mode keys go straight to the grid, so Delete never reaches
            ' ExecuteDeleteCommand.
            If ViewModel.IsReadonlyControl Then
                Return
            End If

            If e.Key = System.Windows.Input.Key.Delete Then

                ' A Delete pressed inside a ComboBox or TextBox editor belongs to that editor and
                ' must not remove rows.
                If (e.OriginalSource.GetType() Is GetType(System.Windows.Controls.ComboBox)) Then Return
                If (e.OriginalSource.GetType() Is GetType(System.Windows.Controls.TextBox)) Then Return

                'für mehrfachauswahl
                Dim selectedItems = LinkGrid.SelectedItems.Cast(Of Object)().
                Select(Of TableRelationVM)(Function(data) CType(data, TableRelationVM)).ToList()

                If selectedItems.Count > 1 Then
                    ViewModel.SelectedTableRelations = selectedItems
                Else
                    ViewModel.SelectedTableRelations = Nothing
                End If


                ' e.Handled is set only when the view model deleted, so otherwise the DataGrid's
                ' own Delete handling still runs.
                If ViewModel.CanDelete Then
                    ViewModel.ExecuteDeleteCommand()
                    e.Handled = True
                End If

            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub

#End Region

    Private Sub SourceTable_Changed(ByVal tableItem As TableTreeViewItem)
        ' These assign onto the single SelectedTableRelation, so a relation must be selected when
        ' they fire.
        ViewModel.SelectedTableRelation.SourceTable = tableItem
    End Sub

    Private Sub DestinationTable_Changed(ByVal tableItem As TableTreeViewItem)
        ViewModel.SelectedTableRelation.DestinationTable = tableItem
    End Sub

    Private Sub Me_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Reassigning a WithEvents field moves the PropertyChanged handler to the new object; a
        ' non-matching DataContext yields Nothing, and the next ViewModel access creates a fresh
        ' view model.
        _viewmodel = TryCast(DataContext, LinkManagerControlVM)
    End Sub

End Class
End Namespace
