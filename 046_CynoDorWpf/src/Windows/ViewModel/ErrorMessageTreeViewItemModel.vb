' Tree node that shows an exception's message as its Name. The node is created expanded and never
' loads children of its own. Its Children property hides the base one and adds a Name sort to the
' collection's default view on every read.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Windows.Data
Imports CynoDor.Wpf.Annotations
Imports CynoDor.Wpf.ViewModel

Namespace Windows.ViewModel
Public Class ErrorMessageTreeViewItemModel
Inherits TreeViewItemViewModel
	Public Sub New()
		MyBase.New(Nothing, True)
	End Sub

	Public Sub New(ex As Exception, parent As TreeViewItemViewModel)
		MyBase.New(parent, True)
		Exception = ex
		IsExpanded = True
	End Sub

	Public Property Exception As Exception

	''' <summary>
	''' Read-only in effect: the setter discards its value. Exception must be set before Name is
	''' read, and the parameterless constructor leaves it Nothing.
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

	Private _childenView As CollectionView

	''' <summary>
	''' Every read adds one more ascending Name sort to the shared default view. Any exception from
	''' that step is swallowed, so the base collection is still returned.
	''' </summary>
	Public Overloads Property Children As ObservableCollection(Of TreeViewItemViewModel)
		Get
			Try
				_childenView = CollectionViewSource.GetDefaultView(MyBase.Children)
				_childenView.SortDescriptions.Add(New SortDescription("Name", ListSortDirection.Ascending))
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
