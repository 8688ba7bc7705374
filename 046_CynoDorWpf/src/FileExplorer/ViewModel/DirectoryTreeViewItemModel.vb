' Represents one folder as a tree node whose children are loaded by LoadFilesAndDirectories.
' Non-system subfolders come first, and each one becomes a new node that inherits this node's
' filter, file-loading and editing flags. When file loading is on, the folder's files follow, and
' both groups are sorted by name. A missing folder or a failure while loading becomes an error
' node. The Children getter captures the WPF default collection view of the base collection, and
' RefreshChildren refreshes that captured view and raises a change notification.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows.Data
Imports CynoDor.Wpf.ViewModel

Namespace FileExplorer.ViewModel
    Public Class DirectoryTreeViewItemModel
        Inherits FileExplorerTreeViewItemModelBase

        Private _DirectoryInfo As DirectoryInfo
        Private _childenView As CollectionView

        ''' <summary>
        ''' This form has no parent, no file loading and no DirectoryInfo, so Name, Path and
        ''' Directory throw until DirectoryInfo is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New(Nothing, False, False, True, String.Empty)
        End Sub

        Public Sub New(ByVal di As DirectoryInfo, ByVal parent As FileExplorerTreeViewItemModelBase)
            Me.New(di, parent, False, True)
        End Sub

        ''' <summary>
        ''' Neue Instanz erzeugen.
        ''' </summary>
        ''' <param name="di">Verzeichnisinformation</param>
        Public Sub New(ByVal di As DirectoryInfo, ByVal parent As FileExplorerTreeViewItemModelBase, ByVal loadFiles As Boolean, ByVal isEditable As Boolean)
            MyBase.New(parent, False, loadFiles, isEditable, String.Empty)
            Me.DirectoryInfo = di
        End Sub

        Public Property DirectoryInfo() As DirectoryInfo
            Get
                Return Me._DirectoryInfo
            End Get
            Set(ByVal value As DirectoryInfo)
                Me._DirectoryInfo = value
            End Set
        End Property

        Public ReadOnly Property ImageSource() As String
            Get
                Return "..\..\Images\folder.png"
            End Get
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                Return Me.DirectoryInfo.Name
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Return Me.DirectoryInfo.FullName
            End Get
        End Property

        ''' <summary>
        ''' Each read captures the default view of the current base collection again and ignores any
        ''' failure, so RefreshChildren acts on the view captured most recently.
        ''' </summary>
        Public Overloads Property Children() As ObservableCollection(Of TreeViewItemViewModel)
            Get
                Try
                    _childenView = CollectionViewSource.GetDefaultView(MyBase.Children)
                Catch
                End Try

                Return MyBase.Children
            End Get
            Set(ByVal value As ObservableCollection(Of TreeViewItemViewModel))
                MyBase.Children = value
                RaisePropertyChanged(Function() Children)
            End Set
        End Property

        Public Overrides ReadOnly Property Directory() As System.IO.DirectoryInfo
            Get
                Return Me.DirectoryInfo
            End Get
        End Property

        Protected Overrides Sub LoadFilesAndDirectories()
            Dim subdirectories As IOrderedEnumerable(Of DirectoryInfo) = Nothing
            Dim files As IOrderedEnumerable(Of FileInfo) = Nothing

            ' The base collection is replaced without going through the Children setter, so the
            ' swap itself raises no notification.
            Try
                ' Tree erzeugen.
                MyBase.Children = New ObservableCollection(Of TreeViewItemViewModel)()

                If (Not Me.DirectoryInfo.Exists) Then
                    ' Laufwerk existiert nicht.
                    Children.Add(New CynoDor.Wpf.Windows.ViewModel.ErrorMessageTreeViewItemModel(New Exception($"Auf '{Me.DirectoryInfo.FullName}' konnte nicht zugegriffen werden."), Me))
                Else
                    ' Verzeichnisse ermitteln (Systemverzeichnisse ignorieren).
                    Dim di As DirectoryInfo() = Me.DirectoryInfo.GetDirectories()
                    ' A folder is skipped when its attributes include System.
                    ' Directory|Hidden|System masked with System gives System, so it is dropped,
                    ' while Directory|Hidden gives zero, so it is kept.
                    subdirectories = di.Where(Function(di1 As DirectoryInfo) (di1.Attributes And FileAttributes.System) <> FileAttributes.System).OrderBy(Function(d As DirectoryInfo) d.Name)
                    If (subdirectories.Count() > 0) Then
                        For Each s As DirectoryInfo In subdirectories
                            Me.Children.Add(New DirectoryTreeViewItemModel(s, Me) With {
                                    .FileFilter = Me.FileFilter,
                                    .DoLoadFiles = Me.DoLoadFiles,
                                    .IsEditable = Me.IsEditable
                                })
                        Next
                    End If

                    ' An empty filter lists every file; otherwise the filter is passed to GetFiles
                    ' as a search pattern.
                    If (Me.DoLoadFiles) Then
                        ' Dateien ermitteln.
                        If (Me.FileFilter.IsEmpty()) Then
                            files = Me.DirectoryInfo.GetFiles().OrderBy(Function(d As FileInfo) d.Name)
                        Else
                            files = Me.DirectoryInfo.GetFiles(Me.FileFilter).OrderBy(Function(d As FileInfo) d.Name)
                        End If
                        If (files.Count() > 0) Then
                            For Each f As FileInfo In files
                                Me.Children.Add(New FileTreeViewItemModel(f, Me) With {.IsEditable = Me.IsEditable})
                            Next
                        End If

                        ' RefreshChildren is reached only when files are loaded.
                        Me.RefreshChildren()
                    End If
                End If
            Catch ex As Exception
                ' Nodes added before the exception stay in place, with the error node appended
                ' after them, as when GetDirectories succeeds and a later step throws.
                Children.Add(New CynoDor.Wpf.Windows.ViewModel.ErrorMessageTreeViewItemModel(ex, Me))
            Finally
                ' ChildrenLoaded is set whether loading succeeded or failed.
                MyBase.ChildrenLoaded = True
            End Try
        End Sub

        ''' <summary>
        ''' Skipped while HasDummyChild is true; otherwise it refreshes the captured view and
        ''' notifies bindings of Children.
        ''' </summary>
        Public Sub RefreshChildren()
            ' Baum aktualisieren.
            If (Not HasDummyChild) Then
                Me._childenView.Refresh()
                RaisePropertyChanged(Function() Children)
            End If
        End Sub
    End Class
End Namespace
