' Represents one network domain as a node in the file-explorer tree, whose children are the
' computers NetworkHelper finds in that domain, sorted by name. Each child gets this node as its
' parent together with its file-loading, editing and filter settings, so those options flow down
' the tree.
Imports CynoDor.Wpf.ViewModel
Imports System.Collections.ObjectModel

Namespace FileExplorer.ViewModel
    Public Class NetworkDomainTreeViewItemModel
        Inherits FileExplorerTreeViewItemModelBase

#Region "Constructors"
        Public Sub New(
                      domain As String,
                      parent As FileExplorerTreeViewItemModelBase
                      )
            ' The short form chains to the full constructor with file loading off, editing on and
            ' no filter.
            Me.New(domain, parent, False, True, String.Empty)
            _name = domain
        End Sub

        Public Sub New(
                      domain As String,
                      parent As FileExplorerTreeViewItemModelBase,
                      loadFiles As Boolean,
                      isEditable As Boolean,
                      filter As String
                      )
            MyBase.New(parent, False, loadFiles, isEditable, filter)

            _name = domain

        End Sub
#End Region

#Region "Property"
        Public ReadOnly Property ImageSource As String
            Get
                Return "..\..\Images\network.png"
            End Get
        End Property
#End Region

#Region "Methods"
        Protected Overrides Sub LoadFilesAndDirectories()
            ' Replaces the Children collection instead of clearing it, so each load starts from an
            ' empty list.
            Children = New System.Collections.ObjectModel.ObservableCollection(Of CynoDor.Wpf.ViewModel.TreeViewItemViewModel)

            Dim computers = NetworkHelper.GetComputersInNetwork(Me.Name)

            For Each computer In From com In computers Order By com.Name Select com
                Children.Add(New NetworkComputerTreeViewItemModel(Me, computer.Name, computer.Description, DoLoadFiles, IsEditable, FileFilter))
            Next
        End Sub
#End Region

    End Class
End Namespace
