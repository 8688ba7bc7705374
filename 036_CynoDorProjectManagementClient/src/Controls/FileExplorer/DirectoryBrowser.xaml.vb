' A directory-picker window whose data context is a lazily created DirectoryBrowserManagement, to
' which InitialDirectory and DirectoryName pass straight through. Selecting a tree item writes
' that item's name or path into DirectoryName. Only directory items are remembered, so that F2 can
' put them into edit mode. OK and Cancel set DialogResult and then close the window; WPF allows
' setting DialogResult only when the window was opened with ShowDialog.
Imports CynoDor.Project.Management.Client.Controls.FileExplorer.ViewModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace Controls.FileExplorer
Public Class DirectoryBrowser

	Sub New()
		'Implementierung nötig, da die Windows aus dem loader gestartet wird.
		InitializeComponent()
		Try
			' Reading the property creates the management object on first access, so the bindings
			' and both pass-through properties share this one instance.
			Me.DataContext = DirectoryBrowserManagement
		Catch ex As Exception
			Fehler.Message.Show(ex)
		End Try
	End Sub

	Private _directoryBrowserManagement As DirectoryBrowserManagement
	Private ReadOnly Property DirectoryBrowserManagement As DirectoryBrowserManagement
		Get
			If _directoryBrowserManagement Is Nothing Then
				_directoryBrowserManagement = New DirectoryBrowserManagement()
			End If
			Return _directoryBrowserManagement
		End Get
	End Property

	Public Property InitialDirectory() As String
		Get
			Return DirectoryBrowserManagement.InitialDirectory
		End Get
		Set(value As String)
			DirectoryBrowserManagement.InitialDirectory = value
		End Set
	End Property

	Public Property DirectoryName() As String
		Get
			Return DirectoryBrowserManagement.DirectoryName
		End Get
		Set(value As String)
			DirectoryBrowserManagement.DirectoryName = value
		End Set
	End Property

	Private _selectedDirectory As DirectoryTreeViewItemModel
	Private Property SelectedDirectory As DirectoryTreeViewItemModel
		Get
			Return _selectedDirectory
		End Get
		Set(value As DirectoryTreeViewItemModel)
			_selectedDirectory = value
		End Set
	End Property


	Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs)
		Try
			Me.DialogResult = True
			Me.Close()
		Catch ex As Exception
			Fehler.Message.Show(ex)
		End Try

	End Sub

	Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs)
		Try
			Me.DialogResult = False
			Me.Close()
		Catch ex As Exception
			Fehler.Message.Show(ex)
		End Try

	End Sub
	Private Sub TreeView_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
		Try
			' Cleared first so that a drive or network selection leaves no stale directory for F2
			' editing.
			SelectedDirectory = Nothing

			Dim treeView As TreeView = sender
			If treeView.SelectedItem IsNot Nothing AndAlso TypeOf treeView.SelectedItem Is DriveTreeViewItemModel Then
				' A drive yields its root name, a directory its full path, and a network domain
				' its name. Any other item type leaves DirectoryName unchanged.
				DirectoryName = CType(treeView.SelectedItem, DriveTreeViewItemModel).DriveInfo.Name
			ElseIf treeView.SelectedItem IsNot Nothing AndAlso TypeOf treeView.SelectedItem Is DirectoryTreeViewItemModel Then
				DirectoryName = CType(treeView.SelectedItem, DirectoryTreeViewItemModel).Directory.FullName
				SelectedDirectory = treeView.SelectedItem
			ElseIf treeView.SelectedItem IsNot Nothing AndAlso TypeOf treeView.SelectedItem Is NetworkDomainTreeViewItemModel Then
				DirectoryName = CType(treeView.SelectedItem, NetworkDomainTreeViewItemModel).Name
			End If
		Catch ex As Exception
			Fehler.Message.Show(ex)
		End Try
	End Sub

	Private Sub TreeView_KeyDown(sender As Object, e As KeyEventArgs)
		Try
			Select Case e.Key
				Case Key.F2
					SetCurrentItemInEditMode(True)
			End Select

		Catch ex As Exception
			Fehler.Message.Show(ex)
		End Try
	End Sub

	''' <summary>
	''' Acts only on a remembered directory that reports IsEditable; otherwise nothing happens.
	''' </summary>
	Private Sub SetCurrentItemInEditMode(editMode As Boolean)
		If Me.SelectedDirectory IsNot Nothing Then
			If SelectedDirectory.IsEditable Then
				SelectedDirectory.IsInEditMode = editMode
			End If
		End If
	End Sub
End Class
End Namespace
