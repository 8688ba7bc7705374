' Wraps an exception as a node in the shared tree view-model. The node's Name is its exception's
' Message, and it has no lazily loaded children. The node opens expanded when built from an
' exception. Reading Children sorts the base collection's default view by Name.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Windows.Data
Imports CynoDor.SharedUI.ViewModel

Namespace Windows.ViewModel
Public Class ErrorMessageTreeViewItemModel
    Inherits TreeViewItemViewModel

    Public Sub New()
        MyBase.New(Nothing, True)

    End Sub

    Public Sub New(ByVal ex As Exception, ByVal parent As TreeViewItemViewModel)
        MyBase.New(parent, True)
        Exception = ex
        IsExpanded = True
    End Sub

    Public Property Exception As Exception

    ''' <summary>
    ''' Derived from Exception, so Exception must be set before Name is read; assigned values are
    ''' discarded.
    ''' </summary>
    Public Property Name As String
        Get
            Return Exception.Message
        End Get
        Set(value As String)

        End Set
    End Property

    Protected Overrides Sub LoadChildren()

    End Sub

    Private _childrenView As CollectionView
    Public Overloads Property Children As ObservableCollection(Of TreeViewItemViewModel)
        Get
            ' Any failure while getting or sorting the default view is swallowed, so the getter
            ' still returns the base collection.
            Try
                _childrenView = CollectionViewSource.GetDefaultView(MyBase.Children)
                _childrenView.SortDescriptions.Add(New SortDescription("Name", ListSortDirection.Ascending))
            Catch
            End Try
            Return MyBase.Children

        End Get

        Set(value As ObservableCollection(Of TreeViewItemViewModel))
            MyBase.Children = value
            RaisePropertyChanged(Function() Children)
        End Set
    End Property


    Public Sub RefreshChildren()

    End Sub

End Class
End Namespace
