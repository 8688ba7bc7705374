' Common base for the file explorer's tree nodes, adding lazy loading on top of
' TreeViewItemViewModel. Children loads on demand: while the inherited collection is Nothing,
' reading it calls the subclass's LoadFilesAndDirectories, which assigns and fills a new
' collection. LoadChildren and Reload throw the collection away and raise a change for Children,
' so the next read rebuilds it. Expanding a node also expands its parent. DoLoadFiles, FileFilter
' and IsEditable are the settings that loaders copy onto the children they create.
Imports CynoDor.Project.Management.Client.Windows.ViewModel
Imports CynoDor.SharedUI.ViewModel
Imports System.Collections.ObjectModel
Imports System.IO

Namespace Controls.FileExplorer.ViewModel
Public MustInherit Class FileExplorerTreeViewItemModelBase : inherits TreeViewItemViewModel

#Region "Constructors"

    ''' <summary>
    ''' isExpandedInitialy is applied, but IsExpanded is then set to False. The base part of
    ''' construction therefore always ends with the node collapsed.
    ''' </summary>
    Public Sub New(parent As FileExplorerTreeViewItemModelBase, isExpandedInitialy As Boolean, loadFiles As Boolean, isNameEditable As Boolean, filter As String)
        MyBase.New(parent, True)
        Me.IsEditable = isNameEditable
        Me.DoLoadFiles = loadFiles
        Me.IsExpanded = isExpandedInitialy
        Me.ChildrenLoaded = False
        Me.FileFilter = filter

        Me.IsExpanded = False
    End Sub

#End Region

#Region "Properties"

    Public Property FileFilter As String
    Public Property DoLoadFiles As Boolean
    Private _childrenLoaded As Boolean
    Private _isExpanded As Boolean

    Public Property ChildrenLoaded As Boolean
        Get
            Return Me._childrenLoaded
        End Get
        Set(value As Boolean)
            Me._childrenLoaded = value
        End Set
    End Property


#Region "Properties for the TreeView"

    ''' <summary>
    ''' A change notification is raised only when the value actually changes. Every assignment of
    ''' True still expands the parent and can trigger a reload.
    ''' </summary>
    Public Overrides Property IsExpanded As Boolean
        Get
            Return Me._isExpanded
        End Get
        Set(value As Boolean)
            If Not value = Me._isExpanded Then
                Me._isExpanded = value
                Me.RaisePropertyChanged("IsExpanded")
            End If

            'Expand all the way up to the root.
            If Me._isExpanded = True AndAlso Not Me.Parent Is Nothing Then
                Me.Parent.IsExpanded = True
            End If


            'Lazy load the child items, if necessary.
            If (Me._isExpanded = True) Then

                ' Children are rebuilt only while the inherited HasDummyChild is True. When
                ' ChildrenLoaded is True, the existing list is cleared first.
                If Me.HasDummyChild Then
                    If Me._childrenLoaded = False Then
                    Else
                        Me.Children.Clear()
                    End If
                    Me.LoadChildren()
                End If
            End If
        End Set
    End Property

    Private _loadingItem As List(Of MessageTreeViewItemModel)
    ''' <summary>
    ''' Built on first read and reused afterwards: a one-element list holding a message item whose
    ''' parent is this node's parent.
    ''' </summary>
    Public ReadOnly Property LoadingItem As List(Of MessageTreeViewItemModel)
        Get
            If _loadingItem.IsNull = True Then
                _loadingItem = New List(Of MessageTreeViewItemModel)
                _loadingItem.Add(New MessageTreeViewItemModel("  Verbindung wird hergestellt...", Me.Parent))
            End If
            Return _loadingItem
        End Get
    End Property

#End Region

#End Region

#Region "Methods"

    ''' <summary>
    ''' Nothing is loaded here. Setting the collection to Nothing and raising the change means the
    ''' next reader of Children, whether a binding or code, calls LoadFilesAndDirectories again.
    ''' </summary>
    Protected Overrides Sub LoadChildren()
        Me._childrenLoaded = False
        MyBase.Children = Nothing
        Me.RaisePropertyChanged(Function() Me.Children)
    End Sub

    Public Overridable Sub Reload()
        ' Acts only when HasDummyChild is False; otherwise this call does nothing.
        If Me.HasDummyChild = False Then LoadChildren()
    End Sub

#End Region

#Region "MustOverrides"

    ''' <summary>
    ''' The Children getter calls this whenever the stored collection is Nothing. Implementations
    ''' must assign a new collection to Children before reading it.
    ''' </summary>
    Protected MustOverride Sub LoadFilesAndDirectories()

#End Region


    ''' <summary>
    ''' Declared without Overrides, so it hides the inherited Children and uses MyBase.Children as
    ''' its storage.
    ''' </summary>
    Public Property Children As ObservableCollection(Of TreeViewItemViewModel)
        Get
            If MyBase.Children.IsNull Then
                LoadFilesAndDirectories()
            End If

            Return MyBase.Children
        End Get

        Protected Set(value As ObservableCollection(Of TreeViewItemViewModel))
            MyBase.Children = value
        End Set
    End Property


    ''' <summary>
    ''' Nodes without a file-system location keep this default of Nothing.
    ''' </summary>
    Public Overridable ReadOnly Property Directory As DirectoryInfo
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Backing value for the default Name. Subclasses either fill it or override Name.
    ''' </summary>
    Protected _name As String

End Class
End Namespace
