' Code-behind for the archiving dialog: it hands the group collection to a lazily created view
' model and binds the window to it. It relays the view model's events back to the window: opening
' a file-path window, and closing with a positive result. It keeps the selected group folder in
' sync in both directions between the view model and the embedded folder control. OK starts
' asynchronous archiving, and both buttons are ignored while the view model reports work in
' progress.
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel
Imports CynoDor.Project.Management.Client.ViewModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Namespace Archiving
Public Class ArchivingDlg


#Region "Constructor"
    Public Sub New(ByVal groupCollection As GroupCollection)
        ' The view model is touched before InitializeComponent, so the getter creates it and
        ' attaches its handlers before any binding exists.
        Me.ViewModel.GroupCollection = groupCollection

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Me.DataContext = Me.ViewModel
        btnHelp.HelpDirectory = ApplicationInfo.GetInfo().HelpDirectory
        btnHelp.Version = ApplicationInfo.GetInfo().HelpVersion

        ' cntGroupFolder exists only after InitializeComponent, so this subscription must come
        ' after it.
        AddHandler cntGroupFolder.ViewModel.PropertyChanged, AddressOf cntGroupFolder_PropertyChanged
    End Sub

#End Region

#Region "Properties"
    Private _viewmodel As ArchivingDlgVM
    Public ReadOnly Property ViewModel As ArchivingDlgVM
        Get
            ' The handlers are attached once, on first access, because later calls find the field
            ' already set.
            If _viewmodel.IsNull Then
                _viewmodel = New ArchivingDlgVM() With {.Owner = Me}
                AddHandler _viewmodel.OpenDialog, AddressOf viewModel_OpenDialog
                AddHandler _viewmodel.CloseCallingDialog, AddressOf ViewModel_CloseCallingDialog
                AddHandler _viewmodel.PropertyChanged, AddressOf ViewModel_PropertyChanged
            End If
            Return _viewmodel
        End Get
    End Property

#End Region

#Region "Button-Clicks"

    Private Sub btnOK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        If Me.ViewModel.IsWorking Then Return
        ' The call is not awaited; the window closes with a True result only when the view model
        ' raises CloseCallingDialog.
        Me.ViewModel.ArchiveAsync()
    End Sub


    Private Sub btnClose_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnClose.Click
        If Me.ViewModel.IsWorking Then Return
        Me.DialogResult = False
        Me.Close()
    End Sub

#End Region

#Region "ViewModel"

    Private Sub viewModel_OpenDialog(ByRef path As FilePathVI, ByRef result As Boolean)
        Dim pathHandlerWindow As New PathManagement.FilePathWindow(path)
        pathHandlerWindow.Owner = Me
        ' result is passed ByRef, so the view model reads back whether the path window returned
        ' True.
        result = pathHandlerWindow.ShowDialog.Value
    End Sub

    Private Sub ViewModel_CloseCallingDialog()
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub ViewModel_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "GroupFolder"
                ' The equality check stops the write-back from cntGroupFolder_PropertyChanged from
                ' looping between the two handlers.
                If Not Me.ViewModel.GroupFolder.Equals(cntGroupFolder.ViewModel.SelectedItem) Then
                    cntGroupFolder.ViewModel.SelectedItem = Me.ViewModel.GroupFolder
                End If
        End Select
    End Sub

    Private Sub cntGroupFolder_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "SelectedItem"
                Me.ViewModel.GroupFolder.SetIfNotEqual(cntGroupFolder.ViewModel.SelectedItem)
        End Select
    End Sub

#End Region

#Region "Treeview"

    Private Sub TreeView_SelectedItemChanged(ByVal sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
        Try
            Dim tree As TreeView = CType(sender, TreeView)
            ' TryCast gives Nothing for any other item type, and such selections are ignored.
            Dim directoryItem As Controls.FileExplorer.ViewModel.DirectoryTreeViewItemModel = TryCast(tree.SelectedItem, Controls.FileExplorer.ViewModel.DirectoryTreeViewItemModel)

            If directoryItem.IsNotNull Then
                Me.ViewModel.DataDirectory = directoryItem.Directory
            End If
        Catch ex As Exception
            ' Errors are shown to the user instead of escaping the event handler.
            Fehler.Message.Show(ex)
        End Try
    End Sub

#End Region

End Class
End Namespace
