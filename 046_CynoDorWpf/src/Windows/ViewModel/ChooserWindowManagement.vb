' Holds the list of strings that a chooser window offers and the one the user picked. Each setter
' raises change notification so bindings can follow.
Imports System.Collections.Generic
Imports CynoDor.Wpf.Annotations
Imports CynoDor.Wpf.ViewModel
Namespace Windows.ViewModel
Public Class ChooserWindowManagement
	Inherits ViewModelBase
	Private _listViewItems As IEnumerable(Of String)

	Public Property ListViewItems As IEnumerable(Of String)
		Get
			Return _listViewItems
		End Get
		Set(value As IEnumerable(Of String))
			' Bindings are notified only when the whole sequence is replaced, not when its
			' contents change.
			_listViewItems = value
			RaisePropertyChanged("ListViewItems")
		End Set
	End Property

	Private _selectedItem As String

	Public Property SelectedItem As String
		Get
			Return _selectedItem
		End Get
		Set(value As String)
			_selectedItem = value
			RaisePropertyChanged("SelectedItem")
		End Set
	End Property
End Class
End Namespace
