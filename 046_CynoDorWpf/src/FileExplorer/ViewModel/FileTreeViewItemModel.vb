Imports System.IO
Imports System.Windows.Input
Imports CynoDor.Wpf.ViewModel

Namespace FileExplorer.ViewModel

    ''' <summary>
    ''' Represents a single File.
    ''' </summary>
    Public Class FileTreeViewItemModel
        Inherits FileExplorerTreeViewItemModelBase

#Region "Fields"

        Dim _FileInfo As FileInfo
        ''' <summary>
        ''' This field is separate from the base field. The base constructor's IsExpanded
        ''' assignments set the base field, not this one.
        ''' </summary>
        Dim _isExpanded As Boolean
        Dim _deleteFileCommand As ICommand
        Dim _displayInWinExplorerCommand As ICommand

        Public Sub New(file As FileInfo, parent As FileExplorerTreeViewItemModelBase)
            ' Defaults: no child loading, and the name is editable.
            Me.New(file, parent, False, True)
        End Sub

#End Region
        ''' <summary>
        ''' Initializes a new instance of the <see cref="FileTreeViewItemModel"/> class.
        ''' </summary>
        ''' <param name="file">The fileinfo that represents the file.</param>
        ''' <param name="parent">The parent of this file.</param>
        Public Sub New(file As FileInfo, parent As FileExplorerTreeViewItemModelBase, loadFiles As Boolean, isEditable As Boolean)
            ' File items never get a filter and always start with isExpandedInitialy True.
            MyBase.New(parent, True, loadFiles, isEditable, String.Empty)
            Me.FileInfo = file
            ' Declared as FileTreeViewItemModel, this runs the setter below. Setting it to True
            ' also asks the parent to expand.
            Me.IsExpanded = True
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the file.
        ''' </summary>
        ''' <value>The file.</value>
        Public Property FileInfo() As FileInfo
            Get
                Return Me._FileInfo
            End Get
            Set(value As FileInfo)
                Me._FileInfo = value
            End Set
        End Property

        Public ReadOnly Property ImageSource As String
            Get
                Return "..\..\Images\file.png"
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the file.
        ''' </summary>
        ''' <value>The name.</value>
        Public Overrides ReadOnly Property Name As String
            Get
                ' Name, Path and Directory all require FileInfo to be set, so they cannot be used
                ' while the base constructor runs.
                Return Me.FileInfo.Name
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return Me.FileInfo.FullName
            End Get
        End Property

        ''' <summary>
        ''' Gets the Directory
        ''' </summary>
        Public Overrides ReadOnly Property Directory As DirectoryInfo
            Get
                ' This is the folder that contains the file, not a folder the file represents.
                Return FileInfo.Directory
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether this <see cref="FileTreeViewItemModel"/> is expanded.
        ''' </summary>
        ''' <value><c>true</c> if expanded; otherwise, <c>false</c>.</value>
        Overloads Property IsExpanded() As Boolean
            Get
                Return _isExpanded
            End Get
            Set(value As Boolean)

                ' Calls through a base-typed reference use the base IsExpanded, because this
                ' property is declared Overloads rather than Overrides.
                If value <> _isExpanded Then
                    _isExpanded = value
                    MyBase.RaisePropertyChanged("IsExpanded")
                End If

                If _isExpanded AndAlso MyBase.Parent IsNot Nothing Then MyBase.Parent.IsExpanded = True
                If _isExpanded AndAlso HasDummyChild Then
                    ' This calls the base reset explicitly, which drops the collection, instead of
                    ' this class's override, which only clears it.
                    MyBase.LoadChildren()
                End If

            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' The base IsExpanded setter and Reload dispatch here, so for files they clear the list
        ''' instead of resetting it.
        ''' </summary>
        Protected Overrides Sub LoadChildren()
            Children.Clear()
        End Sub

        ''' <summary>
        ''' Use to refresh the children in the explorer and rename it.
        ''' </summary>
        Public Sub RefreshChildren()
        End Sub

        ''' <summary>
        ''' Loads the files and directories.
        ''' </summary>
        Protected Overrides Sub LoadFilesAndDirectories()
            Children = New System.Collections.ObjectModel.ObservableCollection(Of TreeViewItemViewModel)()
        End Sub

#Region "Commands"

        ''' <summary>
        ''' Gets the delete file command.
        ''' </summary>
        ''' <value>The delete file command.</value>
        Public ReadOnly Property DeleteFileCommand As ICommand
            Get
                ' The command is created on first read and then cached. It can always execute.
                If ObjectExtensions.IsNull(_deleteFileCommand) Then _deleteFileCommand = New ViewModelCommand(Of FileTreeViewItemModel)(Me, Function() True, Sub() ExecuteDeleteFileCommand())
                Return _deleteFileCommand
            End Get
        End Property

        ''' <summary>
        ''' Executes the delete file command.
        ''' </summary>
        Public Sub ExecuteDeleteFileCommand()
            Try
                ' FileInfo.Delete does not throw when the file is already gone. The parent reload
                ' still runs and removes the node.
                Me.FileInfo.Delete()
                ' Only a parent of the explorer base type is reloaded. If the delete throws, the
                ' tree is left unchanged.
                If Me.Parent IsNot Nothing AndAlso TypeOf Me.Parent Is FileExplorerTreeViewItemModelBase Then DirectCast(Me.Parent, FileExplorerTreeViewItemModelBase).Reload()
            Catch ex As Exception
                ' The original exception is kept as the inner exception.
                Fehler.Message.Show(New Exception("Beim Löschen ist ein Fehler aufgetreten.", ex))
            End Try
        End Sub

        ''' <summary>
        ''' Gets the display in win explorer command.
        ''' </summary>
        ''' <value>The display in win explorer command.</value>
        Public ReadOnly Property DisplayInWinExplorerCommand As ICommand
            Get
                If ObjectExtensions.IsNull(_displayInWinExplorerCommand) Then _displayInWinExplorerCommand = New ViewModelCommand(Of FileTreeViewItemModel)(Me, Function() True, Sub() ExecuteDisplayInWinExplorerCommand())
                Return _displayInWinExplorerCommand
            End Get
        End Property

        ''' <summary>
        ''' Executes the display in win explorer command.
        ''' </summary>
        Public Sub ExecuteDisplayInWinExplorerCommand()
            Try
                Using proc As New System.Diagnostics.Process
                With proc
                    With .StartInfo
                        .FileName = "explorer.exe"
                        ' The quotes keep a folder path with spaces as a single argument. Explorer
                        ' opens the containing folder.
                        .Arguments = ControlChars.Quote & Me.FileInfo.DirectoryName & ControlChars.Quote
                    End With
                    ' Start returns at once and does not wait for Explorer.
                    .Start()
                End With
                End Using
            Catch ex As Exception
                Fehler.Message.Show(New Exception("Beim Öffnen des Explorers ist ein Fehler aufgetreten.", ex))
            End Try
        End Sub


#End Region

#End Region
    End Class
End Namespace
