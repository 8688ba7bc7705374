' Tree node for one folder, which fills its Children when LoadFilesAndDirectories runs. Subfolders
' come first, sorted by name, with System folders left out. Files follow, sorted by name and
' filtered by FileFilter, but only when DoLoadFiles is set. Each subfolder node copies this node's
' FileFilter, DoLoadFiles and IsEditable, so these settings pass down as the tree grows. Errors
' become an error node in the tree rather than being thrown.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Windows.Threading
Imports CynoDor.Project.Management.Client.Windows.ViewModel
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.Commands

Namespace Controls.FileExplorer.ViewModel

    Public Class DirectoryTreeViewItemModel
        Inherits FileExplorerTreeViewItemModelBase

        ''' <summary>
        ''' The collection view is cached by the Children getter so that RefreshChildren can refresh
        ''' it later.
        ''' </summary>
        Private _childenView As CollectionView

        Public Sub New()
            ' DirectoryInfo stays Nothing here, so it must be set before Name, Path or Directory
            ' are read.
            MyBase.New(Nothing, False, False, True, String.Empty)
        End Sub

        Public Sub New(di As DirectoryInfo,
                       parent As FileExplorerTreeViewItemModelBase)
            ' The two-argument form loads no files and makes the node editable.
            Me.New(di, parent, False, True)
        End Sub


        Public Sub New(di As DirectoryInfo,
                       parent As FileExplorerTreeViewItemModelBase,
                       loadFiles As Boolean,
                       isEditable As Boolean)
            MyBase.New(parent, False, loadFiles, isEditable, String.Empty)
            Me.DirectoryInfo = di

        End Sub

        Public Property DirectoryInfo As DirectoryInfo

        Public ReadOnly Property ImageSource As String
            Get
                Return "..\..\Images\folder.png"
            End Get
        End Property

        ''' <summary>
        ''' The name of this directory.
        ''' </summary>
        Public Overrides ReadOnly Property Name As String
            Get
                Return Me.DirectoryInfo.Name
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return Me.DirectoryInfo.FullName
            End Get
        End Property

        Public Property Children As ObservableCollection(Of TreeViewItemViewModel)
            Get
                Try
                    ' If GetDefaultView throws, the error is ignored and the view from an earlier
                    ' read stays in place.
                    _childenView = CollectionViewSource.GetDefaultView(MyBase.Children)
                Catch
                End Try
                Return MyBase.Children
            End Get
            Set(value As ObservableCollection(Of TreeViewItemViewModel))
                MyBase.Children = value
                RaisePropertyChanged(Function() Children)
            End Set
        End Property

        Public Overrides ReadOnly Property Directory As DirectoryInfo
            Get
                Return Me.DirectoryInfo
            End Get
        End Property

        Protected Overrides Sub LoadFilesAndDirectories()
            Try
                ' Any earlier children are replaced with a new empty collection, which the
                ' Children getter then returns.
                MyBase.Children = New ObservableCollection(Of TreeViewItemViewModel)

                If Not Me.DirectoryInfo.Exists Then
                    ' A folder that has disappeared produces a single error node. The Finally
                    ' block still marks the children as loaded.
                    Me.Children.Add(New ErrorMessageTreeViewItemModel(New Exception($"Auf '{Me.DirectoryInfo.FullName}' konnte nicht zugegriffen werden."), Me))
                    Return

                End If

                ' The bitmask test drops any folder whose attributes include System.
                Dim directories = Me.DirectoryInfo.GetDirectories().
                                       Where(Function(di1) (di1.Attributes And FileAttributes.System) <> FileAttributes.System).
                                       OrderBy(Function(d) d.Name)

                If (directories.Count > 0) Then
                    For Each di As DirectoryInfo In directories
                        Dim directoryTreeViewItem As New DirectoryTreeViewItemModel(di, Me) With {
                             .FileFilter = Me.FileFilter,
                             .DoLoadFiles = Me.DoLoadFiles,
                             .IsEditable = Me.IsEditable
                                }

                        Me.Children.Add(directoryTreeViewItem)
                    Next
                End If

                If Me.DoLoadFiles Then

                    Dim files As IOrderedEnumerable(Of FileInfo)
                    ' An empty filter lists all files. Otherwise the filter is passed to GetFiles
                    ' as a search pattern.
                    If (Me.FileFilter.IsEmpty()) Then
                        files = Me.DirectoryInfo.GetFiles().OrderBy(Function(d) d.Name)
                    Else
                        files = Me.DirectoryInfo.GetFiles(Me.FileFilter).OrderBy(Function(d) d.Name)
                    End If

                    If (files.Count > 0) Then
                        For Each fi As FileInfo In files
                            Dim fileTreeViewItem As New FileTreeViewItemModel(fi, Me) With {
                        .IsEditable = Me.IsEditable
                                }

                            Me.Children.Add(fileTreeViewItem)
                        Next
                    End If

                    ' The view is refreshed only on the path that adds files.
                    Me.RefreshChildren()
                End If
            Catch ex As Exception
                ' A failure part-way through keeps the nodes already added and appends an error
                ' node after them.
                Me.Children.Add(New ErrorMessageTreeViewItemModel(ex, Me))
            Finally
                ' Setting ChildrenLoaded in Finally marks the load as done whether it succeeded,
                ' stopped early or failed.
                Me.ChildrenLoaded = True
            End Try
        End Sub

        Public Sub RefreshChildren()
            ' While the placeholder child is present, there is nothing real to refresh.
            If Me.HasDummyChild Then
                Return
            End If

            _childenView.Refresh()
            RaisePropertyChanged(Function() Children)
        End Sub

    End Class
End Namespace
