' Leaf node for a single file. It exposes the file's name, full path and containing directory,
' plus commands to delete the file or open its folder in Windows Explorer. It never has children,
' because loading only produces an empty collection. Its own IsExpanded is set to True in the
' constructor, which expands the parent and, through the base setter, the chain above it. After a
' successful delete the parent is reloaded so its listing is rebuilt without the file.
Imports CynoDor.SharedUI.ViewModel
Imports System.IO
Imports CynoDor.SharedUI.Commands
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.Fehler

Namespace Controls.FileExplorer.ViewModel

Public Class FileTreeViewItemModel
    Inherits FileExplorerTreeViewItemModelBase

#Region "Constructors"

    Public Sub New(file As FileInfo, parent As FileExplorerTreeViewItemModelBase)
        Me.New(file, parent, False, True)
    End Sub

    Public Sub New(file As FileInfo, parent As FileExplorerTreeViewItemModelBase, loadFiles As Boolean, isEditable As Boolean)
        ' The True for isExpandedInitialy is overridden by the base constructor. The expansion
        ' actually comes from the assignment below, which runs this class's own setter.
        MyBase.New(parent, True, loadFiles, isEditable, String.Empty)
        Me.FileInfo = file
        Me.IsExpanded = True 'Issynchrom wegen Textbox
    End Sub

#End Region

#Region "Properties"

    Public Property FileInfo As FileInfo

    Public ReadOnly Property ImageSource() As String
        Get
            Return "..\..\Images\file.png"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return Me.FileInfo.Name
        End Get
    End Property

    Public ReadOnly Property Path() As String
        Get
            Return Me.FileInfo.FullName
        End Get
    End Property

    Public Overrides ReadOnly Property Directory As DirectoryInfo
        Get
            Return FileInfo.Directory
        End Get
    End Property

#Region "Properties for the TreeView"

    Private _isExpanded As Boolean
    ''' <summary>
    ''' Declared without Overrides, so it hides the base property. Code holding a
    ''' FileExplorerTreeViewItemModelBase reference uses the base setter and the base field instead.
    ''' </summary>
    Public Property IsExpanded As Boolean
        Get
            Return Me._isExpanded
        End Get
        Set(ByVal value As Boolean)
            If Not value = Me._isExpanded Then
                Me._isExpanded = value
                Me.RaisePropertyChanged("IsExpanded")
            End If

            'Expand all the way up to the root.
            If Me._isExpanded = True AndAlso Me.Parent IsNot Nothing Then
                ' DirectCast requires the parent to be a FileExplorerTreeViewItemModelBase; any
                ' other parent type throws InvalidCastException.
                DirectCast(Me.Parent, FileExplorerTreeViewItemModelBase).IsExpanded = True
            End If

            If (Me._isExpanded = True) Then

                If Me.HasDummyChild Then
                    If Me.ChildrenLoaded = False Then
                    Else
                        Me.Children.Clear()
                    End If
                    ' This calls the override below, so the result is an empty child list.
                    Me.LoadChildren()
                End If

            End If
        End Set
    End Property
#End Region

#End Region

#Region "Methods"

    ''' <summary>
    ''' Overrides the base version: the collection is emptied in place rather than set to Nothing.
    ''' Because of that, the base IsExpanded and Reload paths also leave a file node with an empty
    ''' list. Reading Children here creates the collection first if it is still Nothing.
    ''' </summary>
    Protected Overrides Sub LoadChildren()
        Me.Children.Clear()
    End Sub

    Public Sub RefreshChildren()
    End Sub

#Region "MustOverrides"

    Protected Overrides Sub LoadFilesAndDirectories()
        ' A file node's Children is therefore always an empty collection.
        Me.Children = New System.Collections.ObjectModel.ObservableCollection(Of TreeViewItemViewModel)()
    End Sub

#End Region

#End Region

#Region "Commands"

    Private _deleteFileCommand As System.Windows.Input.ICommand
    Public ReadOnly Property DeleteFileCommand As ICommand
        Get
            ' Created on first read and then cached. Its can-execute function always returns True,
            ' and executing it runs ExecuteDeleteFileCommand.
            If _deleteFileCommand.IsNull Then
                _deleteFileCommand = New ViewModelCommand(Of FileTreeViewItemModel)(Me, Function() True, Sub() Me.ExecuteDeleteFileCommand)
            End If

            Return _deleteFileCommand
        End Get
    End Property

    ''' <summary>
    ''' Deletes the file on disk and then asks the parent to Reload. Reload rebuilds only a parent
    ''' whose listing was already loaded. Any failure, in the delete or in the reload, is wrapped in
    ''' a new exception with a user message and handed to Message.Show instead of propagating.
    ''' </summary>
    Public Sub ExecuteDeleteFileCommand()
        Try
            Me.FileInfo.Delete()
            If TypeOf Me.Parent Is FileExplorerTreeViewItemModelBase Then
                DirectCast(Me.Parent, FileExplorerTreeViewItemModelBase).Reload()
            End If
        Catch ex As Exception
            Message.Show(New Exception("Beim Löschen ist ein Fehler aufgetreten.", ex))
        End Try
    End Sub

    Private _displayInWinExplorerCommand As System.Windows.Input.ICommand
    Public ReadOnly Property DisplayInWinExplorerCommand As ICommand
        Get
            ' Built lazily and cached, the same way as DeleteFileCommand.
            If _displayInWinExplorerCommand.IsNull Then
                _displayInWinExplorerCommand = New ViewModelCommand(Of FileTreeViewItemModel)(Me, Function() True, Sub() Me.ExecuteDisplayInWinExplorerCommand)
            End If

            Return _displayInWinExplorerCommand
        End Get
    End Property

    ''' <summary>
    ''' Starts explorer.exe with the file's directory as its argument, so Explorer opens the
    ''' containing folder. Disposing the Process object only releases the local handle; the started
    ''' Explorer keeps running.
    ''' </summary>
    Public Sub ExecuteDisplayInWinExplorerCommand()
        Try
            Using p As New System.Diagnostics.Process()
                With p.StartInfo
                    .FileName = "explorer.exe"
                    .Arguments = Me.FileInfo.DirectoryName
                End With
                p.Start()
            End Using
        Catch ex As Exception
            Message.Show(New Exception("Beim Öffnen des Explorers ist ein Fehler aufgetreten.", ex))
        End Try
    End Sub

#End Region

End Class
End Namespace
