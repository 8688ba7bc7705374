Imports System.Collections.ObjectModel
Imports System.IO
Imports CynoDor.Wpf.Windows.ViewModel
Imports CynoDor.Wpf.ViewModel

Namespace FileExplorer.ViewModel
    ''' <summary>
    ''' Base ViewModel for all Filesystem related nodes in the Explorer
    ''' </summary>
    Public MustInherit Class FileExplorerTreeViewItemModelBase
        Inherits TreeViewItemViewModel

#Region "Fields"

        Dim _FileFilter As String
        Dim _DoLoadFiles As Boolean
        Dim _childrenLoaded As Boolean
        Dim _isExpanded As Boolean
        Dim _loadingItem As List(Of MessageTreeViewItemModel)
        Protected _name As String

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="FileExplorerTreeViewItemModelBase"/> class.
        ''' </summary>
        ''' <param name="parent">The parent of this item.</param>
        ''' <param name="isExpandedInitialy">Defines if the item is expanded initially.</param>
        ''' <param name="loadFiles">Defines if the files are loaded or if only a dummyitem is creadted.</param>
        Public Sub New(parent As FileExplorerTreeViewItemModelBase, isExpandedInitialy As Boolean, loadFiles As Boolean, isNameEditable As Boolean, filter As String)
            ' The default constructor leaves _name empty, and derived constructors set it after
            ' this call.
            MyBase.New(parent, True)
            Me.IsEditable = isNameEditable
            DoLoadFiles = loadFiles
            ' The requested value goes through the setter first so that its parent-expansion and
            ' load steps run. The line below then leaves the item collapsed, and derived
            ' constructors set the final state.
            Me.IsExpanded = isExpandedInitialy
            Me.ChildrenLoaded = False
            FileFilter = filter
            Me.IsExpanded = False
        End Sub

#End Region

#Region "Properties"

        Protected MustOverride Sub LoadFilesAndDirectories()

        ''' <summary>
        ''' Gets or sets the file filter
        ''' </summary>
        Public Property FileFilter() As String
            Get
                Return _FileFilter
            End Get
            Set(value As String)
                _FileFilter = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether [do load files].
        ''' </summary>
        ''' <value><c>true</c> if [do load files]; otherwise, <c>false</c>.</value>
        Public Property DoLoadFiles() As Boolean
            Get
                Return _DoLoadFiles
            End Get
            Set(value As Boolean)
                _DoLoadFiles = value
            End Set
        End Property

        ''' <summary>
        ''' Returns if the Children have been loaded before
        ''' </summary>
        Public Property ChildrenLoaded() As Boolean
            Get
                Return _childrenLoaded
            End Get
            Set(value As Boolean)
                _childrenLoaded = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether this item is expanded.
        ''' </summary>
        ''' <value><c>true</c> if expanded; otherwise, <c>false</c>.</value>
        Public Overrides Property IsExpanded() As Boolean
            Get
                Return _isExpanded
            End Get
            Set(value As Boolean)

                ' PropertyChanged is raised only on a real change. The parent expansion and the
                ' reload below run on every assignment of True.
                If value <> _isExpanded Then
                    _isExpanded = value
                    MyBase.RaisePropertyChanged("IsExpanded")
                End If

                'Ein Directory kann nur expanded werden, wenn der Parent expanded ist.
                If _isExpanded AndAlso Parent IsNot Nothing Then Parent.IsExpanded = True

                If _isExpanded AndAlso HasDummyChild Then
                    ' Clear only once children have loaded. Before that, reading Children would
                    ' start a load that LoadChildren throws away right after. Clearing first also
                    ' removes the old items from any bound view.
                    If _childrenLoaded = True Then Children.Clear()
                    LoadChildren()
                End If

            End Set
        End Property

        ''' <summary>
        ''' Gibt das Ladeelement zurück.
        ''' </summary>
        Public ReadOnly Property LoadingItem() As List(Of MessageTreeViewItemModel)
            Get
                If ObjectExtensions.IsNull(_loadingItem) Then
                    _loadingItem = New List(Of MessageTreeViewItemModel)
                    ' The list is built once and reused, and it holds a single message item. That
                    ' item's parent is this item's Parent, not this item.
                    _loadingItem.Add(New MessageTreeViewItemModel("  Verbindung wird hergestellt...", Me.Parent))
                End If
                Return _loadingItem
            End Get
        End Property

        ''' <summary>
        ''' Gets the children.
        ''' </summary>
        ''' <value>The children.</value>
        Public Overloads Property Children() As ObservableCollection(Of TreeViewItemViewModel)
            Get
                ' Children loads lazily. The first read after LoadChildren runs
                ' LoadFilesAndDirectories. Overrides must set Children before reading it, or this
                ' getter calls them again.
                If ObjectExtensions.IsNull(MyBase.Children) Then
                    LoadFilesAndDirectories()
                End If
                ' This is still Nothing if the override did not set a collection.
                Return MyBase.Children
            End Get

            Protected Set(value As ObservableCollection(Of TreeViewItemViewModel))
                MyBase.Children = value
            End Set
        End Property

        Protected Overrides Sub LoadChildren()
            ' The flag is reset and the collection dropped. Bindings then re-read Children, and
            ' that read starts the actual load.
            _childrenLoaded = False
            MyBase.Children = Nothing
            MyBase.RaisePropertyChanged(Function() Me.Children)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' For Lazy Loading is needed.
        ''' That the lazy item will be overwriten to reload.
        ''' with all lazy inits
        ''' </summary>
        Public Overridable Sub Reload()
            ' While the dummy child is present nothing has been loaded yet, and expanding the item
            ' will load it, so no reset is needed.
            If HasDummyChild = False Then
                Me.LoadChildren()
            End If
        End Sub

#End Region

#Region "Accessors"

        ''' <summary>
        ''' Gets the Directory
        ''' </summary>
        Public Overridable ReadOnly Property Directory As DirectoryInfo
            Get
                ' Items that are not tied to a folder, such as the computer root, return Nothing.
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property
#End Region
    End Class
End Namespace
