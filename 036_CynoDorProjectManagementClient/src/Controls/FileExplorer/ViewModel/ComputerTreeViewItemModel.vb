Imports System.IO
Imports CynoDor.Project.Management.Client.Controls.FileExplorer.ViewModel
Imports CynoDor.SharedUI.ViewModel

Namespace Controls.FileExplorer.ViewModel
	Public Class ComputerTreeViewItemModel
		Inherits FileExplorerTreeViewItemModelBase
		''' <summary>
		''' Konstrukor, der die Laufwerke lädt.
		''' </summary>
		Sub New()
			' Default root: directories only, renaming allowed, no file filter.
			Me.New(False, True, String.Empty)
		End Sub

		Sub New(loadFiles As Boolean, isEditable As Boolean, filter As String)
			' The root node has no parent and starts expanded so the drives show at once.
			Me.New(Nothing, True, loadFiles, isEditable, filter)

		End Sub

		''' <summary>
		''' Konstruktor, wenn das Element als Kind eines anderen TreeViewItems geladen wird. Z.B. Als Kind eines Laufwerks.
		''' </summary>
		''' <param name="parent">Das Eltern Element.</param>
		''' <param name="isExpandedInitialy">Gibt an, ob das Element initial geöffnet ist.</param>
		Sub New(parent As FileExplorerTreeViewItemModelBase, isExpandedInitialy As Boolean, loadFiles As Boolean, isEditable As Boolean, filter As String)
			MyBase.New(parent, isExpandedInitialy, loadFiles, isEditable, filter)
			Me.IsExpanded = isExpandedInitialy
			Me._name = "Computer"

		End Sub

		Public ReadOnly Property ImageSource As String
			Get
				Return "..\..\Images\computer.png"
			End Get
		End Property

		Protected Overrides Sub LoadFilesAndDirectories()
			Try
				' Replaced rather than cleared so that a reload never keeps stale drive nodes.
				Me.Children = New System.Collections.ObjectModel.ObservableCollection(Of TreeViewItemViewModel)()

				' Drives that are not ready, such as an empty optical drive, are skipped. The rest
				' are sorted by name, e.g. C:\ before D:\.
				For Each dInfo As DriveInfo In (From d In DriveInfo.GetDrives()
					Where d.IsReady = True
					Order By d.Name
					Select d)
					Children.Add(New DriveTreeViewItemModel(dInfo, Me, Me.DoLoadFiles, Me.IsEditable, Me.FileFilter))
				Next
			Catch ex As Exception
				' Drives added before the failure stay, followed by an error node.
				Me.Children.Add(New Windows.ViewModel.ErrorMessageTreeViewItemModel(ex, Me))
				Fehler.Message.Show(ex)
			Finally
				' Set in Finally so the flag holds after a failed load too.
				Me.ChildrenLoaded = True
			End Try
		End Sub

	End Class
End Namespace
