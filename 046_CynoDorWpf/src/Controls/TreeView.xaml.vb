' A TreeView that copies its items into BaseTreeViewItem.Items on the first mouse move, then skips
' that copy until focus is lost; _itemsLoaded is the flag the two handlers share.
Imports System.Windows
Imports CynoDor.Wpf.ViewModel
Imports CynoDor.Wpf.Fehler

Namespace Controls
	Public Class TreeView
		Inherits System.Windows.Controls.TreeView


		Private _itemsLoaded As Boolean = False
		Public Sub New()
			Try
				InitializeComponent()
			Catch ex As Exception
				Message.Show(ex)
			End Try
		End Sub

		Private Sub TreeView_MouseMove(sender As Object, e As Input.MouseEventArgs)
			If _itemsLoaded Then Return

			Dim tree = CType(sender, TreeView)
			' ReturnTrue matches every element, so RemoveAll empties the list before it is
			' refilled.
			Call BaseTreeViewItem.Items.RemoveAll(AddressOf ReturnTrue)
			For i = 0 To tree.Items.Count - 1
				' Every item must be a TreeViewItemViewModel, or CType throws.
				BaseTreeViewItem.Items.Add(CType(tree.Items(i), TreeViewItemViewModel))
			Next


			_itemsLoaded = True
		End Sub

		Private Sub TreeView_LostFocus(sender As Object, e As RoutedEventArgs)
			' Clearing the flag makes the next mouse move rebuild the list.
			_itemsLoaded = False
		End Sub

		Private Sub TreeView_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles Me.SelectedItemChanged

		End Sub

		Private Shared Function ReturnTrue(s As TreeViewItemViewModel) As Boolean
			Return True
		End Function
	End Class
End Namespace
