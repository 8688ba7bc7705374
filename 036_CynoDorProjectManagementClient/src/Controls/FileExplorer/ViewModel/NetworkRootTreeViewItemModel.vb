' Root of the network part of the file explorer, shown as "Netzwerk" and created without a parent,
' so upward expansion stops here. When there is more than one domain, its children are domain
' nodes. Otherwise its children are computer nodes read directly. Errors become an error node.
Imports System.Collections.ObjectModel
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Client.Windows.ViewModel

Namespace Controls.FileExplorer.ViewModel
Public Class NetworkRootTreeViewItemModel : inherits FileExplorerTreeViewItemModelBase

#Region "Constructors"

    Public Sub New()
        Me.New(False, True, String.Empty)
    End Sub

    Public Sub New(loadFiles As Boolean, isEditable As Boolean, filter As String)
        ' Passing Nothing as the parent makes this node a tree root.
        MyBase.New(Nothing, False, loadFiles, isEditable, filter)
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property ImageSource() As String
        Get
            Return "..\..\Images\network.png"
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Netzwerk"
        End Get
    End Property

#End Region

#Region "Methods"

    Protected Overrides Sub LoadFilesAndDirectories()

        Me.Children = New ObservableCollection(Of TreeViewItemViewModel)()

        Try
            Dim domains = Controls.FileExplorer.BL.NetworkHelper.GetDomainsInNetwork()

            Dim domainList = domains.OrderBy(Function(d) d.Name)

            ' Count and the following loop each enumerate the sorted sequence, so the domain list
            ' is read and sorted twice.
            If domainList.Count > 1 Then
                For Each domain In domainList
                    Me.Children.Add(New NetworkDomainTreeViewItemModel(domain.Name, Me, DoLoadFiles, IsEditable, FileFilter))
                Next
            Else

                ' With zero or one domain the domain level is skipped and computers are listed as
                ' returned, without sorting.
                Dim computers = Controls.FileExplorer.BL.NetworkHelper.GetComputersInNetwork()

                For Each computer In computers
                    Me.Children.Add(New NetworkComputerTreeViewItemModel(Me, computer.Name, computer.Description, DoLoadFiles, IsEditable, FileFilter))
                Next


            End If
        Catch ex As Exception
            Children.Add(New ErrorMessageTreeViewItemModel(ex, Me))
        End Try

    End Sub

#End Region

End Class
End Namespace
