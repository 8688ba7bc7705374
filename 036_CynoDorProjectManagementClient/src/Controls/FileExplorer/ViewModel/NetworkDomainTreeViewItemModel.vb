' Tree node for one network domain. Its children are the domain's computers, sorted by name, and
' each one gets this node's DoLoadFiles, IsEditable and FileFilter.
Imports System.Collections.ObjectModel
Imports CynoDor.SharedUI.ViewModel

Namespace Controls.FileExplorer.ViewModel
Public Class NetworkDomainTreeViewItemModel : inherits FileExplorerTreeViewItemModelBase

#Region "Constructors"

    ''' <summary>
    ''' Delegates with default settings: no files, editable names and no filter.
    ''' </summary>
    Public Sub New(domain As String, parent As FileExplorerTreeViewItemModelBase)
        Me.New(domain, parent, False, True, String.Empty)
        Me._name = domain
    End Sub

    Public Sub New(domain As String, parent As FileExplorerTreeViewItemModelBase, loadFiles As Boolean, isEditable As Boolean, filter As String)
        MyBase.New(parent, False, loadFiles, isEditable, filter)
        Me._name = domain
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property ImageSource() As String
        Get
            Return "..\..\Images\network.png"
        End Get
    End Property

#End Region

#Region "Methods"

    Protected Overrides Sub LoadFilesAndDirectories()
        Me.Children = New ObservableCollection(Of TreeViewItemViewModel)()

        ' Name returns the domain string stored in _name. There is no catch here, so a lookup
        ' failure reaches whoever read Children.
        Dim computers = Controls.FileExplorer.BL.NetworkHelper.GetComputersInNetwork(Me.Name)

        Dim computersSorted = computers.OrderBy(Function(d) d.Name)

        For Each computer In computersSorted
            Me.Children.Add(New NetworkComputerTreeViewItemModel(Me, computer.Name, computer.Description, Me.DoLoadFiles, MyBase.IsEditable, Me.FileFilter))
        Next
    End Sub

#End Region

End Class
End Namespace
