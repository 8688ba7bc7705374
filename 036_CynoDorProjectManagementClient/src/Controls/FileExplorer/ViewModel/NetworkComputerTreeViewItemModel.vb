' Tree node for one computer on the network, whose children are that computer's shares shown as
' directory nodes. The display name joins the computer name with its optional description. Loading
' asks NetworkHelper for the shares, turns each share into a UNC path and wraps it in a
' DirectoryTreeViewItemModel carrying this node's settings. A failure during loading becomes an
' error node in the list.
Imports System.Collections.ObjectModel
Imports System.IO
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Client.Windows.ViewModel

Namespace Controls.FileExplorer.ViewModel
Public Class NetworkComputerTreeViewItemModel : inherits ComputerTreeViewItemModel

#Region "Constructors"

    Public Sub New(parent As FileExplorerTreeViewItemModelBase, name As String, description As String)
        Me.New(parent, name, description, False, True, String.Empty)
    End Sub

    Public Sub New(parent As FileExplorerTreeViewItemModelBase, name As String, description As String, loadFiles As Boolean, isEditable As Boolean, filter As String)
        MyBase.New(parent, False, loadFiles, isEditable, filter)
        ' Ensures this node starts collapsed, whatever the base class did.
        Me.IsExpanded = False
        Me.Computername = name
        Me._description = description
    End Sub

#End Region

#Region "Properties"

    Private _description As String

    Private _computername As String
    Public Property Computername As String
        Get
            Return Me._computername
        End Get
        Private Set(value As String)
            Me._computername = value
        End Set
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            ' For example, "SRV01" with description "Files" shows as "SRV01 (Files)". An empty or
            ' missing description shows the name alone.
            If String.IsNullOrEmpty(Me._description) = False Then
                Return String.Format("{0} ({1})", Me._computername, Me._description)
            Else
                Return Me._computername
            End If
        End Get
    End Property

#End Region

#Region "Methods"

    Protected Overrides Sub LoadFilesAndDirectories()
        Try
            Children = New ObservableCollection(Of TreeViewItemViewModel)()


            Dim dic = Controls.FileExplorer.BL.NetworkHelper.GetComputerSharesFromNetwork(Me._computername)


            ' Shares are sorted by name. Only the values of the returned dictionary are used.
            For Each share In dic.Values.OrderBy(Function(d) d.Name)
                ' For computer "SRV01" and share "Data" this gives "\\SRV01\Data".
                Dim path = System.IO.Path.Combine("\\" & Me._computername, share.Name)

                Dim dirInfo As New DirectoryInfo(path)
                Children.Add(New DirectoryTreeViewItemModel(dirInfo, Me) With {.DoLoadFiles = DoLoadFiles, .IsEditable = Me.IsEditable, .FileFilter = FileFilter})
            Next

        Catch ex As Exception
            ' Share nodes added before the failure stay in the list ahead of the error node.
            Children.Add(New ErrorMessageTreeViewItemModel(ex, Me))
        End Try
    End Sub

#End Region

End Class
End Namespace
