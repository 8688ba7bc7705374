' Base view model for a WPF TreeView node: it keeps the parent link and child collection,
' expansion, check, selection, edit and visibility state, and brushes, raising PropertyChanged for
' bindings. Children can be lazy-loaded: the protected constructor can seed Children with a dummy
' node, and the first time IsExpanded becomes True the dummy is cleared and the overridable
' LoadChildren fills the list. Real changes to IsSelected or Background raise SaveChanges for
' subscribers. A Shared attached property, set on TreeViewItem elements, makes a TreeViewItem
' scroll itself into view when it becomes selected.
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls

Namespace ViewModel
    Public Class TreeViewItemViewModel
        Inherits ViewModelBase
        Implements ITreeViewNode

        ''' <summary>
        ''' Attached property owned by this class but set on TreeViewItem; it defaults to False, and
        ''' each change runs OnIsBroughtIntoViewWhenSelectedChanged to add or remove the Selected
        ''' handler.
        ''' </summary>
        Public Shared ReadOnly IsBroughtIntoViewWhenSelectedProperty _
            As DependencyProperty = DependencyProperty.RegisterAttached _
            (
                "IsBroughtIntoViewWhenSelected",
                GetType(Boolean),
                GetType(TreeViewItemViewModel),
                New UIPropertyMetadata(False, AddressOf OnIsBroughtIntoViewWhenSelectedChanged)
            )

        ''' <summary>
        ''' Raised after IsSelected or the Background brush actually changes; BaseTreeViewItem
        ''' subscribes Save to it.
        ''' </summary>
        Public Event SaveChanges()

        ''' <summary>
        ''' Used only for placeholder children: IsDummy marks it, and it has no parent and no child
        ''' collection.
        ''' </summary>
        Private Sub New()
            MyBase.New()
            IsDummy = True
            IsEnabled = True
        End Sub

        ''' <summary>
        ''' With lazyLoadChildren True, the list starts with one dummy, which makes HasDummyChild
        ''' True and gives the tree an item to show an expander for before any real children are
        ''' loaded.
        ''' </summary>
        Protected Sub New(ByVal pParent As TreeViewItemViewModel, ByVal lazyLoadChildren As Boolean)
            MyBase.New()
            IsDummy = False
            IsEnabled = True
            _Parent = pParent
            _Children = New ObservableCollection(Of TreeViewItemViewModel)
            If lazyLoadChildren Then
                _Children.Add(DummyChild)
            End If
        End Sub

        ''' <summary>
        ''' Each read creates a fresh placeholder instance.
        ''' </summary>
        Private ReadOnly Property DummyChild As TreeViewItemViewModel
            Get
                Return New TreeViewItemViewModel()
            End Get
        End Property

#Region "Code pro normalni viewmodel items"
        Public Property IsDummy As Boolean

        Dim _Children As ObservableCollection(Of TreeViewItemViewModel)

        Public Property Children As ObservableCollection(Of TreeViewItemViewModel)
            Get
                Return _Children
            End Get
            Set(ByVal value As ObservableCollection(Of TreeViewItemViewModel))
                _Children = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a new list snapshot on each call, including any dummy child; an unset Children
        ''' yields an empty list rather than Nothing.
        ''' </summary>
        Private ReadOnly Property ITreeViewNode_Children As List(Of ITreeViewNode) Implements ITreeViewNode.Children
            Get
                If Children Is Nothing Then Return New List(Of ITreeViewNode)
                Return (From c As ITreeViewNode In Children Select c).ToList()
            End Get
        End Property

        ''' <summary>
        ''' True when any child is a placeholder, meaning the children have not been loaded yet; a
        ''' Nothing or empty list gives False.
        ''' </summary>
        Public ReadOnly Property HasDummyChild() As Boolean
            Get
                If Children.IsNotNull AndAlso Children.Count > 0 Then
                    If Children.FirstOrDefault(Function(c) c.IsDummy) IsNot Nothing Then
                        Return True
                    End If
                End If
                Return False
            End Get
        End Property

        Private _isExpanded As Boolean

        ''' <summary>
        ''' PropertyChanged is raised only on a real change, but the parent walk and the lazy-load
        ''' check run on every set to True.
        ''' </summary>
        Public Overridable Property IsExpanded As Boolean Implements ITreeViewNode.IsExpanded
            Get
                Return _isExpanded
            End Get
            Set(ByVal Value As Boolean)

                If Value <> _isExpanded Then
                    _isExpanded = Value
                    RaisePropertyChanged("IsExpanded")
                End If
                ' Expanding a node expands each ancestor in turn up to the root, since each
                ' parent's setter repeats this step.
                If _isExpanded AndAlso Parent IsNot Nothing Then
                    Parent.IsExpanded = True
                End If

                ' Lazy load the child items, if necessary.
                If _isExpanded AndAlso HasDummyChild Then
                    ' Clearing first removes the dummy, so HasDummyChild becomes False and later
                    ' expansions do not load again.
                    Children.Clear()
                    LoadChildren()
                End If

            End Set
        End Property

        ''' <summary>
        ''' Nullable backing field; the getter maps Nothing to False, so bindings always see a plain
        ''' Boolean.
        ''' </summary>
        Protected _isChecked As Boolean? = False
        Public Overridable Property IsChecked As Boolean
            Get
                Return _isChecked.GetValueOrDefault()
            End Get
            Set(value As Boolean)
                ' Raised even when the value is unchanged, so assigning the same value still runs
                ' BaseTreeViewItem's selection handler.
                _isChecked = value
                RaisePropertyChanged("IsChecked")
            End Set
        End Property

        Private _isSelected As Boolean
        Public Overridable Property IsSelected As Boolean Implements ITreeViewNode.IsSelected
            Get
                Return _isSelected
            End Get
            Set(ByVal Value As Boolean)
                ' Only a real change stores the value, raises SaveChanges and then
                ' PropertyChanged, in that order.
                If Value <> _isSelected Then
                    If _isSelected <> Value Then
                        _isSelected = Value
                        RaiseEvent SaveChanges()
                    End If
                    RaisePropertyChanged("IsSelected")
                End If
            End Set
        End Property

        Private _isEditable As Boolean
        Public Property IsEditable As Boolean
            Get
                Return _isEditable
            End Get
            Set(ByVal Value As Boolean)
                _isEditable = Value
                RaisePropertyChanged("IsEditable")
            End Set
        End Property

        Private _isVisible As Boolean = True
        Public Property IsVisible As Boolean Implements ITreeViewNode.IsVisible
            Get
                Return _isVisible
            End Get
            Set(ByVal Value As Boolean)
                _isVisible = Value
                RaisePropertyChanged("IsVisible")
            End Set
        End Property

        Private _isEnabled As Boolean
        Public Property IsEnabled As Boolean
            Get
                Return _isEnabled
            End Get
            Set(ByVal Value As Boolean)
                _isEnabled = Value
                RaisePropertyChanged("IsEnabled")
            End Set
        End Property

        Private _isInEditMode As Boolean

        Public Property IsInEditMode() As Boolean
            Get
                Return _isInEditMode
            End Get
            Set(ByVal value As Boolean)
                _isInEditMode = value
                RaisePropertyChanged("IsInEditMode")

            End Set
        End Property

        ''' <summary>
        ''' Per-instance white brush used as the initial Background.
        ''' </summary>
        Private ReadOnly _myDefaultBrush As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        Private _background As System.Windows.Media.SolidColorBrush = _myDefaultBrush

        Public Property Background As System.Windows.Media.SolidColorBrush
            ' Unfortunately, this strange logic is absolutely requied to speed up selection in treeview
            ' when a trigger sets the background to lightblue on selection
            Get
                Return _background
            End Get
            Set(ByVal value As System.Windows.Media.SolidColorBrush)
                ' Compared by reference, so assigning a different brush object of the same colour
                ' still counts as a change and raises SaveChanges.
                If Not value Is _background Then
                    If _background IsNot value Then
                        _background = value
                        RaiseEvent SaveChanges()
                    End If
                    RaisePropertyChanged("Background")
                End If
            End Set
        End Property

        Private _borderBrush As System.Windows.Media.SolidColorBrush
        Public Property BorderBrush As System.Windows.Media.SolidColorBrush
            Get
                Return _borderBrush
            End Get
            Set(ByVal value As System.Windows.Media.SolidColorBrush)
                _borderBrush = value
                RaisePropertyChanged("BorderBrush")
            End Set
        End Property

        ''' <summary>
        ''' Called from the IsExpanded setter after the dummy is cleared; the base version adds
        ''' nothing, so a lazily loaded node of this class alone ends up with no children.
        ''' </summary>
        Protected Overridable Sub LoadChildren()
        End Sub

        Dim _Parent As TreeViewItemViewModel

        Public Property Parent As TreeViewItemViewModel
            Get
                Return _Parent
            End Get
            Set(ByVal value As TreeViewItemViewModel)
                _Parent = value
            End Set
        End Property

        ''' <summary>
        ''' Exposes Parent through ITreeViewNode; a root node gives Nothing.
        ''' </summary>
        Private ReadOnly Property ITreeViewNode_Parent As ITreeViewNode Implements ITreeViewNode.Parent
            Get
                Return Parent
            End Get
        End Property


        Private Sub TreeViewItemViewModel_PropertyChanged(ByVal sender As Object,
                                        ByVal e As System.ComponentModel.PropertyChangedEventArgs) _
    Handles Me.PropertyChanged
        End Sub
#End Region

#Region "Dependency procedures"
        ''' <summary>
        ''' Accessor pair following the Get/Set naming WPF uses so that XAML can set the attached
        ''' property on a TreeViewItem.
        ''' </summary>
        Public Shared Function GetIsBroughtIntoViewWhenSelected _
            (treeViewItem As TreeViewItem) As Boolean

            Return CBool(treeViewItem.GetValue(IsBroughtIntoViewWhenSelectedProperty))

        End Function

        Public Shared Sub SetIsBroughtIntoViewWhenSelected _
            (treeViewItem As TreeViewItem, value As Boolean)

            treeViewItem.SetValue _
              (IsBroughtIntoViewWhenSelectedProperty, value)

        End Sub

        Private Shared Sub OnIsBroughtIntoViewWhenSelectedChanged _
            (depObj As DependencyObject, e As DependencyPropertyChangedEventArgs)

            ' Ignores elements other than TreeViewItem, and values that are not Boolean.
            Dim item As TreeViewItem = TryCast(depObj, TreeViewItem)
            If item Is Nothing Then
                Return
            End If

            If Not TypeOf e.NewValue Is Boolean Then
                Return
            End If

            ' True subscribes OnTreeViewItemSelected to Selected and returns; False unsubscribes
            ' it.
            If CBool(e.NewValue) Then
                AddHandler item.Selected,
                    AddressOf OnTreeViewItemSelected
                Exit Sub
            End If

            RemoveHandler item.Selected,
                AddressOf OnTreeViewItemSelected
        End Sub

        Private Shared Sub OnTreeViewItemSelected _
            (sender As Object, e As RoutedEventArgs)

            ' Only react to the Selected event raised by the TreeViewItem 
            ' whose IsSelected property was modified.  Ignore all ancestors 
            ' who are merely reporting that a descendant's Selected fired. 
            If Not Object.ReferenceEquals(sender, e.OriginalSource) Then
                Return
            End If

            ' BringIntoView asks the enclosing scrolling container to scroll the item into view.
            Dim item As TreeViewItem = TryCast(e.OriginalSource, TreeViewItem)
            If item IsNot Nothing Then
                item.BringIntoView()
            End If
        End Sub

#End Region

    End Class
End Namespace
